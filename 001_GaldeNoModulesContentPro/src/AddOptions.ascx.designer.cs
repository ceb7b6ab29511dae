namespace galdeno.Modules.ContentPro
{
    public partial class AddOptions
    {
        protected global::System.Web.UI.WebControls.Label FieldOptionslbl;
        protected global::System.Web.UI.WebControls.LinkButton AddFieldOption;
        protected global::System.Web.UI.WebControls.Label NoResultslbl;
        protected global::System.Web.UI.HtmlControls.HtmlInputHidden H_FieldID;
        protected global::System.Web.UI.WebControls.GridView DGFieldOptions;
        protected global::System.Web.UI.WebControls.LinkButton BExitTabID;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepAdd;
        protected global::System.Web.UI.WebControls.Label Headlbl;
        protected global::System.Web.UI.WebControls.Label FOTextlbl;
        protected global::System.Web.UI.WebControls.TextBox FOText;
        protected global::System.Web.UI.WebControls.Label FOValuelbl;
        protected global::System.Web.UI.WebControls.TextBox FOValue;
        protected global::System.Web.UI.WebControls.LinkButton BAddFO;
        protected global::System.Web.UI.WebControls.LinkButton BCancel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl SuccessAlert;
    }
}
