namespace GaldeNo.Modules.ContentPro
{
    public partial class ModerateComments
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepOne;
        protected global::System.Web.UI.WebControls.Label ModerateCommentslbl;
        protected global::System.Web.UI.WebControls.Label FieldSetCommentslbl;
        protected global::System.Web.UI.WebControls.DropDownList DDFieldSetComments;
        protected global::System.Web.UI.WebControls.Label TitleCommentslbl;
        protected global::System.Web.UI.WebControls.DropDownList DDTitleComments;
        protected global::System.Web.UI.WebControls.HiddenField H_FSet;
        protected global::System.Web.UI.WebControls.TextBox Commentstxt;
        protected global::System.Web.UI.WebControls.Button BSearchComment;
        protected global::System.Web.UI.WebControls.HiddenField H_ID;
        protected global::System.Web.UI.WebControls.GridView DGModerateComment;
        protected global::System.Web.UI.WebControls.LinkButton btnExit;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepEdit;
        protected global::System.Web.UI.WebControls.Label EditModerateCommentslbl;
        protected global::System.Web.UI.WebControls.Label Editlbl;
        protected global::System.Web.UI.HtmlControls.HtmlTextArea CommentArea;
        protected global::System.Web.UI.WebControls.Label EmailEdit;
        protected global::System.Web.UI.WebControls.Label EmailEditlbl;
        protected global::System.Web.UI.WebControls.Label WebsiteEdit;
        protected global::System.Web.UI.WebControls.Label WebsiteEditlbl;
        protected global::System.Web.UI.WebControls.Label IPEdit;
        protected global::System.Web.UI.WebControls.Label IPEditlbl;
        protected global::System.Web.UI.WebControls.LinkButton BEdit;
        protected global::System.Web.UI.WebControls.LinkButton BREdit;
    }
}
