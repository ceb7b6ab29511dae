namespace GaldeNo.Modules.ContentPro
{
    public partial class Versions
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepViewVersions;
        protected global::System.Web.UI.WebControls.Label VersionsHeadlbl;
        protected global::System.Web.UI.WebControls.HiddenField H_ID;
        protected global::System.Web.UI.WebControls.HiddenField H_FSet;
        protected global::System.Web.UI.WebControls.Label TitleNumVersionslbl;
        protected global::System.Web.UI.WebControls.Label NumVersionslbl;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl SuccessAlert;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DeleteAlert;
        protected global::System.Web.UI.WebControls.GridView DGVersions;
        protected global::System.Web.UI.WebControls.LinkButton BRExit;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepPreview;
        protected global::System.Web.UI.WebControls.Label PreviewHeadlbl;
        protected global::System.Web.UI.WebControls.PlaceHolder PHPreview;
        protected global::System.Web.UI.WebControls.LinkButton BRPreview;
    }
}
