namespace galdeno.Modules.ContentPro
{
    public partial class Template
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepOne;
        protected global::System.Web.UI.WebControls.Label TemplateHeadlbl;
        protected global::System.Web.UI.WebControls.Label FilterFSetlbl;
        protected global::System.Web.UI.WebControls.DropDownList DDFilterFSet;
        protected global::System.Web.UI.WebControls.HiddenField H_ID;
        protected global::System.Web.UI.WebControls.GridView DGTemplates;
        protected global::System.Web.UI.WebControls.LinkButton BAddTemplate;
        protected global::System.Web.UI.WebControls.LinkButton BReturnAddTemplate;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepAddTemplate;
        protected global::System.Web.UI.WebControls.Label AddTemplatesHeadlbl;
        protected global::System.Web.UI.WebControls.Label AddTName;
        protected global::System.Web.UI.WebControls.TextBox txtAddTName;
        protected global::System.Web.UI.WebControls.Label lblTemplateType;
        protected global::System.Web.UI.WebControls.DropDownList ddlTemplateType;
        protected global::System.Web.UI.WebControls.Label AddTFieldSet;
        protected global::System.Web.UI.WebControls.DropDownList DDAddTFieldSet;
        protected global::System.Web.UI.WebControls.LinkButton BAddTemplates;
        protected global::System.Web.UI.WebControls.LinkButton BRAddTemplate;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepDesignTemplate;
        protected global::System.Web.UI.WebControls.Label DesignTemplatesHeadlbl;
        protected global::System.Web.UI.WebControls.TextBox textarea;
        protected global::System.Web.UI.WebControls.LinkButton BEditTemplate;
        protected global::System.Web.UI.WebControls.LinkButton BREditTemplate;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl HelpTemplateh2;
        protected global::System.Web.UI.WebControls.Label HelpTemplatesHeadlbl;
        protected global::System.Web.UI.WebControls.Label HelpTemplateNamelbl;
        protected global::System.Web.UI.WebControls.Label HelpCTemplatelbl;
        protected global::System.Web.UI.WebControls.Label HelpTemplateLocationlbl;
        protected global::System.Web.UI.WebControls.Label HelpCTemplateLocationlbl;
        protected global::System.Web.UI.WebControls.Label Modellbl;
        protected global::System.Web.UI.WebControls.GridView DGContent;
        protected global::System.Web.UI.WebControls.Label Itemlbl;
        protected global::System.Web.UI.WebControls.GridView DGItemRazor;
        protected global::System.Web.UI.WebControls.Label Helplbl;
        protected global::System.Web.UI.WebControls.Label Urllbl;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.Label UrlExplain;
        protected global::System.Web.UI.WebControls.Label TemplateDefault2;
    }
}
