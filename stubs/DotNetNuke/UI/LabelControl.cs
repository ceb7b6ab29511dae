// Stand-in for DNN's field label (dnn:label): it shows the text kept under its ID in the module's resource file.
using System.Web;
using System.Web.UI;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Services.Localization;

namespace DotNetNuke.UI.UserControls
{
    public partial class LabelControl : UserControl
    {
        protected override void Render(HtmlTextWriter writer)
        {
            Control module = Parent;
            while (module != null && !(module is PortalModuleBase)) module = module.Parent;
            if (module != null)
                writer.Write("<label>" + HttpUtility.HtmlEncode(Localization.GetString(ID, ((PortalModuleBase)module).LocalResourceFile)) + "</label>");
        }
    }
}
