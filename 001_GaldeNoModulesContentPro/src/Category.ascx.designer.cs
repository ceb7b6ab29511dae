namespace galdeno.Modules.ContentPro
{
    public partial class Category
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlStepOne;

        protected global::System.Web.UI.WebControls.Label AdminCatHeadlbl;

        protected global::System.Web.UI.WebControls.HiddenField hndCatID;

        protected global::System.Web.UI.WebControls.HiddenField H_ParentCatID;

        protected global::System.Web.UI.WebControls.DropDownList DDTagCat;

        protected global::System.Web.UI.WebControls.Label Label2;

        protected global::System.Web.UI.WebControls.TreeView TreeView1;

        protected global::System.Web.UI.WebControls.PlaceHolder Categoryprogress;

        protected global::System.Web.UI.WebControls.Label AddNewCatlbl;

        protected global::System.Web.UI.WebControls.Label AddCatNamelbl;

        protected global::System.Web.UI.WebControls.TextBox txtAdd;

        protected global::System.Web.UI.WebControls.RequiredFieldValidator txtAddRV;

        protected global::System.Web.UI.WebControls.Label lblCatDescription;

        protected global::System.Web.UI.WebControls.TextBox txtCatDescription;

        protected global::System.Web.UI.WebControls.Label AddCatParentlbl;

        protected global::System.Web.UI.WebControls.DropDownList ParentDDL;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl IsTag;

        protected global::System.Web.UI.WebControls.Label IsTaglbl;

        protected global::System.Web.UI.WebControls.CheckBox IsTagchck;

        protected global::System.Web.UI.WebControls.Label PublicCatTaglbl;

        protected global::System.Web.UI.WebControls.CheckBox PublicCatTagChck;

        protected global::System.Web.UI.WebControls.Label CatUrllbl;

        protected global::System.Web.UI.WebControls.TextBox CatUrltxt;

        protected global::System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;

        protected global::System.Web.UI.WebControls.LinkButton BAddNew;

        protected global::System.Web.UI.WebControls.LinkButton CancelCat;

        protected global::System.Web.UI.WebControls.LinkButton DeleteCat;

        protected global::System.Web.UI.WebControls.LinkButton Exitbtn;
    }
}
