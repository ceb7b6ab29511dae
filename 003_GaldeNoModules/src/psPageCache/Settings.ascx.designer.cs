namespace GaldeNo.Modules.psPageCache
{
    public partial class Settings
    {
        protected DotNetNuke.UI.UserControls.LabelControl lblSerial;
        protected System.Web.UI.WebControls.TextBox txtSerial;
        protected System.Web.UI.WebControls.RequiredFieldValidator valSerialNumber;
        protected System.Web.UI.HtmlControls.HtmlGenericControl EvaluationButton;
        protected DotNetNuke.UI.UserControls.LabelControl Label1;
        protected System.Web.UI.WebControls.LinkButton btnGetEval;
        protected DotNetNuke.UI.UserControls.LabelControl lblKey;
        protected System.Web.UI.WebControls.TextBox txtKey;
        protected System.Web.UI.WebControls.Literal litLicensingSummary;
        protected System.Web.UI.WebControls.LinkButton lbValidate;
        protected System.Web.UI.WebControls.LinkButton btnDeactivate;
    }
}
