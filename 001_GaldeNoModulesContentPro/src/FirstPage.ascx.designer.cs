namespace galdeno.Modules.ContentPro
{
    public partial class FirstPage
    {
        protected global::System.Web.UI.WebControls.HiddenField hdnFieldSetId;
        protected global::System.Web.UI.WebControls.HiddenField hdnType;
        protected global::System.Web.UI.WebControls.HiddenField hdnPass;
        protected global::System.Web.UI.WebControls.HiddenField hdnFieldSetName;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepOne;
        protected global::System.Web.UI.UserControl FixEditor;
        protected global::System.Web.UI.WebControls.LinkButton BBlog;
        protected global::System.Web.UI.WebControls.LinkButton BArticle;
        protected global::System.Web.UI.WebControls.LinkButton btnGallery;
        protected global::System.Web.UI.WebControls.LinkButton btnSimpleSlider;
        protected global::System.Web.UI.WebControls.Label Newslbl;
        protected global::System.Web.UI.WebControls.LinkButton BNews;
        protected global::System.Web.UI.WebControls.Label Eventlbl;
        protected global::System.Web.UI.WebControls.LinkButton BEvent;
        protected global::System.Web.UI.WebControls.Label FPImportlbl;
        protected global::System.Web.UI.WebControls.LinkButton FPImport;
        protected global::System.Web.UI.WebControls.LinkButton BDisplaySetttings;
        protected global::System.Web.UI.WebControls.LinkButton btnCancel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepFieldSet;
        protected global::System.Web.UI.WebControls.Label CreatinFSlbl;
        protected global::System.Web.UI.WebControls.HiddenField H_Type;
        protected global::System.Web.UI.WebControls.Label NameFSlbl;
        protected global::System.Web.UI.WebControls.TextBox txtFieldSetName;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator valFieldSetName;
        protected global::System.Web.UI.WebControls.LinkButton BNextFieldSet;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepCategories;
        protected global::System.Web.UI.WebControls.Label CatFSlbl;
        protected global::System.Web.UI.WebControls.RadioButtonList RBCat;
        protected global::System.Web.UI.WebControls.Label FirstCatNamelbl;
        protected global::System.Web.UI.WebControls.TextBox txtCategoryName;
        protected global::System.Web.UI.WebControls.HiddenField H_FSet;
        protected global::System.Web.UI.WebControls.Label FirstParentlbl;
        protected global::System.Web.UI.WebControls.DropDownList DDAddCategory;
        protected global::System.Web.UI.WebControls.LinkButton BAddCategory;
        protected global::System.Web.UI.WebControls.LinkButton BNextCategories;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepAddArt;
        protected global::System.Web.UI.WebControls.HiddenField HiddenField1;
        protected global::System.Web.UI.WebControls.HiddenField H_ModuleID;
        protected global::System.Web.UI.WebControls.LinkButton BNextShow;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepShow;
        protected global::System.Web.UI.WebControls.Label Modelbl;
        protected global::System.Web.UI.WebControls.RadioButtonList RBListArt;
        protected global::System.Web.UI.WebControls.HiddenField H_Name;
        protected global::System.Web.UI.WebControls.Label selectTemplatelbl;
        protected global::System.Web.UI.WebControls.DropDownList DDTemplate;
        protected global::System.Web.UI.WebControls.LinkButton BSelectTemplate;
        protected global::System.Web.UI.WebControls.Label SelectTempListlbl;
        protected global::System.Web.UI.WebControls.DropDownList DDTemplateList;
        protected global::System.Web.UI.WebControls.Label TreeOnelbl;
        protected global::System.Web.UI.WebControls.Label TreeAlllbl;
        protected global::System.Web.UI.WebControls.Label SelectSamePage;
        protected global::System.Web.UI.WebControls.CheckBox SamePage;
        protected global::System.Web.UI.WebControls.CheckBox OtherPage;
        protected global::System.Web.UI.WebControls.Label SelectTabID;
        protected global::System.Web.UI.WebControls.HiddenField H_TabID;
        protected global::System.Web.UI.WebControls.DropDownList TabID;
        protected global::System.Web.UI.WebControls.Label SelectArticlelbl;
        protected global::System.Web.UI.WebControls.DropDownList DDSelectArticle;
        protected global::System.Web.UI.WebControls.LinkButton BFinish;
    }
}
