/*
 * Thin static wrapper that passes a message, its target control and a message type straight to the
 * DNN skin's module message display.
 */
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace GaldeNo.Modules.UI
{
    public class PureUI
    {
        public static void ShowModuleMessage(string message, Control control, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType messageType)
        {
            DotNetNuke.UI.Skins.Skin.AddModuleMessage(control, message, messageType);
        }
    }
}
