namespace galdeno.Modules.ContentPro
{
    public partial class AddContent
    {
        protected global::System.Web.UI.WebControls.HiddenField hdnType;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepOne;
        protected global::System.Web.UI.WebControls.HiddenField H_FSet;
        protected global::System.Web.UI.WebControls.HiddenField H_ModuleID;
        protected global::System.Web.UI.WebControls.HiddenField hdnSortOrder;
        protected global::System.Web.UI.WebControls.HiddenField ContentId;
        protected global::System.Web.UI.WebControls.HiddenField DateCreated;
        protected global::System.Web.UI.WebControls.HiddenField CreatedBy;
        protected global::System.Web.UI.WebControls.Label AddArtHeadlbl;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl CategoriesListCon;
        protected global::System.Web.UI.WebControls.Label Catlbl;
        protected global::System.Web.UI.WebControls.TreeView TreeView1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl SocialDiv;
        protected global::System.Web.UI.WebControls.Label SocialGlbl;
        protected global::System.Web.UI.WebControls.TreeView TreeSocialRoles;
        protected global::System.Web.UI.WebControls.Label Titlelbl;
        protected global::System.Web.UI.WebControls.TextBox Titletxt;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator reqTitle;
        protected global::System.Web.UI.WebControls.Label startdtlbl;
        protected global::System.Web.UI.WebControls.TextBox txtDateStart;
        protected global::System.Web.UI.WebControls.Label enddtlbl;
        protected global::System.Web.UI.WebControls.TextBox txtDateEnd;
        protected global::System.Web.UI.WebControls.PlaceHolder PHArticle;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ActiveDiv;
        protected global::System.Web.UI.HtmlControls.HtmlInputCheckBox CActiveAdd;
        protected global::System.Web.UI.WebControls.Literal CActiveLabel;
        protected global::System.Web.UI.WebControls.Label urllbl;
        protected global::System.Web.UI.WebControls.TextBox txtUrlName;
        protected global::System.Web.UI.WebControls.Label taglbl;
        protected global::System.Web.UI.WebControls.ListBox DDtags;
        protected global::System.Web.UI.WebControls.Label lblMetadataTitle;
        protected global::System.Web.UI.WebControls.TextBox txtMetadataTitle;
        protected global::System.Web.UI.WebControls.Label lblMetadataDescription;
        protected global::System.Web.UI.WebControls.TextBox txtMetadataDescription;
        protected global::System.Web.UI.WebControls.Label lblMetadataKeywords;
        protected global::System.Web.UI.WebControls.TextBox txtMetadataKeywords;
        protected global::System.Web.UI.WebControls.Label lblRedirectURL;
        protected global::System.Web.UI.WebControls.TextBox txtRedirectURL;
        protected global::System.Web.UI.WebControls.Label lblCanonicalURL;
        protected global::System.Web.UI.WebControls.TextBox txtCanonicalURL;
        protected global::System.Web.UI.WebControls.LinkButton BAddArt;
        protected global::System.Web.UI.WebControls.LinkButton BRAddArticle;
        protected global::System.Web.UI.WebControls.HiddenField AddEdit;
        protected global::System.Web.UI.WebControls.HiddenField DateTimeFormat;
    }
}
