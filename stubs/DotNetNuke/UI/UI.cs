// Stand-in for DNN: DotNetNuke.UI.* (skins, module messages, client API, module context, the user
// controls the modules load) and the HTML editor provider, only what the modules call.
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Modules.HTMLEditorProvider;
using DotNetNuke.UI.Skins.Controls;

namespace DotNetNuke.UI.Skins
{
    public partial class Skin
    {
        /// <summary>Shows the message at the top of the control (before it, when its controls are fixed by code blocks).</summary>
        public static void AddModuleMessage(Control control, string message, ModuleMessage.ModuleMessageType moduleMessageType)
        {
            ModuleMessage msg = new ModuleMessage { Text = message, MessageType = moduleMessageType };
            try
            {
                control.Controls.AddAt(0, msg);
            }
            catch (HttpException)
            {
                control.Parent.Controls.AddAt(control.Parent.Controls.IndexOf(control), msg);
            }
        }
    }

    public partial class SkinObjectBase : UserControl
    {
        public PortalSettings PortalSettings { get { return PortalSettings.Current; } }
    }
}

namespace DotNetNuke.UI.Skins.Controls
{
    /// <summary>A message box: a div with the message's class and text.</summary>
    public partial class ModuleMessage : Control
    {
        public enum ModuleMessageType { YellowWarning, RedError }

        public string Text { get; set; }
        public ModuleMessageType MessageType { get; set; }

        protected override void Render(HtmlTextWriter writer)
        {
            string css = MessageType == ModuleMessageType.RedError ? "dnnFormValidationSummary" : "dnnFormWarning";
            writer.Write("<div class=\"dnnFormMessage " + css + "\">" + Text + "</div>");
        }
    }
}

namespace DotNetNuke.UI.Utilities
{
    public partial class ClientAPI
    {
        public static void RegisterClientScriptBlock(Page objPage, string key, string strScript)
        {
            objPage.ClientScript.RegisterClientScriptBlock(typeof(Page), key, strScript, false);
        }

        /// <summary>Pressing the key in the text control clicks the target control.</summary>
        public static void RegisterKeyCapture(Control objControl, Control objPostbackControl, int intKeyAscii)
        {
            WebControl control = objControl as WebControl;
            if (control == null) return;
            control.Attributes["onkeydown"] = "if(event.keyCode==" + intKeyAscii + "){document.getElementById('" +
                objPostbackControl.ClientID + "').click();return false;}";
        }
    }
}

namespace DotNetNuke.UI.Modules
{
    /// <summary>The module a template is rendered for; only handed on to RazorEngine.</summary>
    public partial class ModuleInstanceContext { }
}

namespace DotNetNuke.UI.UserControls
{
    /// <summary>A link box: the URL typed into a text box.</summary>
    public partial class UrlControl : UserControl
    {
        private readonly TextBox url = new TextBox { ID = "txtUrl" };

        public string Url { get { return url.Text; } set { url.Text = value; } }
        /// <summary>In DNN a required link offers no "none" choice; the stand-in's text box has none to drop.</summary>
        public bool Required { get; set; }
        public bool ShowFiles { get; set; }
        public bool ShowImages { get; set; }
        public bool ShowLog { get; set; }
        public bool ShowNewWindow { get; set; }
        public bool ShowNone { get; set; }
        public bool ShowTabs { get; set; }
        public bool ShowTrack { get; set; }
        public bool ShowUpLoad { get; set; }
        public bool ShowUrls { get; set; }

        protected override void OnInit(EventArgs e) { Controls.Add(url); base.OnInit(e); }
    }

    /// <summary>The rich text editor: the provider's text area.</summary>
    [ValidationProperty("Text")]
    public partial class TextEditor : UserControl
    {
        public TextEditor() { RichText = new HtmlEditorProvider(); }

        public HtmlEditorProvider RichText { get; private set; }
        public Unit Width { get { return RichText.Box.Width; } set { RichText.Box.Width = value; } }
        public Unit Height { get { return RichText.Box.Height; } set { RichText.Box.Height = value; } }
        public string Text { get { return RichText.Text; } set { RichText.Text = value; } }

        protected override void OnInit(EventArgs e) { Controls.Add(RichText.Box); base.OnInit(e); }
    }

    /// <summary>Shows who created the record.</summary>
    public partial class ModuleAuditControl : UserControl
    {
        public string CreatedByUser { get; set; }
        public string CreatedDate { get; set; }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.Write("<span class=\"audit\">Created by " + HttpUtility.HtmlEncode(CreatedByUser) + " " + HttpUtility.HtmlEncode(CreatedDate) + "</span>");
        }
    }
}

namespace DotNetNuke.Modules.HTMLEditorProvider
{
    /// <summary>The editor behind TextEditor: a multi-line text box.</summary>
    public partial class HtmlEditorProvider
    {
        internal readonly TextBox Box = new TextBox { ID = "Text", TextMode = TextBoxMode.MultiLine };

        public string Text { get { return Box.Text; } set { Box.Text = value; } }
    }
}


namespace DotNetNuke.UI.WebControls { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
