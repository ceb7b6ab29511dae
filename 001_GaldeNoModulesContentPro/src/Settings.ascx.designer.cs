namespace galdeno.Modules.ContentPro
{
    public partial class Settings
    {
        protected global::System.Web.UI.UserControl lblBootstrap;

        protected global::System.Web.UI.WebControls.CheckBox BYes;

        protected global::System.Web.UI.UserControl Advlbl;

        protected global::System.Web.UI.WebControls.CheckBox CAdv;

        protected global::System.Web.UI.UserControl lblNumberOfArticles;

        protected global::System.Web.UI.WebControls.TextBox NumArttxt;

        protected global::System.Web.UI.UserControl ModuleUrllbl;

        protected global::System.Web.UI.WebControls.CheckBox ModuleUrlcheck;

        protected global::System.Web.UI.UserControl lblSerial;

        protected global::System.Web.UI.WebControls.TextBox txtSerial;

        protected global::System.Web.UI.WebControls.RequiredFieldValidator valSerialNumber;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl EvaluationButton;

        protected global::System.Web.UI.UserControl Label1;

        protected global::System.Web.UI.WebControls.LinkButton btnGetEval;

        protected global::System.Web.UI.UserControl lblKey;

        protected global::System.Web.UI.WebControls.TextBox txtKey;

        protected global::System.Web.UI.WebControls.Literal litLicensingSummary;

        protected global::System.Web.UI.WebControls.LinkButton lbValidate;

        protected global::System.Web.UI.WebControls.LinkButton btnDeactivate;
    }
}
