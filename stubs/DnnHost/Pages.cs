// Stand-in for the DNN host: the code of the site's two pages. Default.aspx plays DNN's page (CDefault):
// the modules placed on a tab, or one module's control by key; Login.aspx is a plain sign-in page.
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Framework;
using DotNetNuke.Host;

namespace DnnHost
{
    /// <summary>?tabid=N (Home tab 1 by default) shows the tab's modules; ?tabid=&amp;mid=&amp;ctl=Key shows one module's control.</summary>
    public class DefaultPage : CDefault
    {
        protected PlaceHolder dnnSEARCH, ContentPane;
        protected HyperLink loginLink;

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            int tabId, moduleId;
            if (!int.TryParse(Request.QueryString["tabid"], out tabId)) tabId = 1;
            var alias = PortalAliasController.GetPortalAliasInfo(Request.Url.Authority)
                        ?? ((PortalAliasInfo[])new PortalAliasController().GetPortalAliasArrayByPortalID(0)).FirstOrDefault();
            var settings = new PortalSettings(tabId, alias);
            Context.Items["PortalSettings"] = settings;
            if (settings.ActiveTab != null) Title = settings.ActiveTab.Title;
            InstallModules();
            Control search = LoadControl("~/DesktopModules/psSiteSearch/SearchObject.ascx");
            search.ID = "SEARCH";
            dnnSEARCH.Controls.Add(search);

            loginLink.Text = Request.IsAuthenticated ? "Logout " + User.Identity.Name : "Login";
            loginLink.NavigateUrl = Request.IsAuthenticated ? "~/Login.aspx?logoff=1" : "~/Login.aspx?ReturnUrl=" + HttpUtility.UrlEncode(Request.RawUrl);

            string key = Request.QueryString["ctl"];
            if (!string.IsNullOrEmpty(key) && int.TryParse(Request.QueryString["mid"], out moduleId))
                AddModule(moduleId, tabId, key);
            else
                foreach (var r in HostDb.Query("SELECT tm.ModuleID FROM TabModules tm JOIN Modules m ON m.ModuleID = tm.ModuleID " +
                                               "WHERE tm.TabID = @0 AND tm.IsDeleted = 0 AND m.IsDeleted = 0 ORDER BY tm.ModuleOrder, tm.TabModuleID", tabId))
                    AddModule(Convert.ToInt32(r["ModuleID"]), tabId, "");
        }

        /// <summary>No indentation: Mono's writer indents inside a text area, which would add to its value on each round trip.</summary>
        protected override HtmlTextWriter CreateHtmlTextWriter(System.IO.TextWriter tw)
        {
            return new HtmlTextWriter(tw, "");
        }

        /// <summary>Loads the module's control for the key into the content pane; a control that fails to load shows its error.</summary>
        void AddModule(int moduleId, int tabId, string key)
        {
            ModuleInfo module = new ModuleController().GetModule(moduleId, tabId, true);
            if (module == null) return;
            var control = HostDb.Query("SELECT ControlSrc, ControlTitle, ControlType FROM ModuleControls WHERE ModuleDefID = @0 AND ControlKey = @1",
                                       module.ModuleDefID, key).FirstOrDefault();
            var box = new Panel { CssClass = "DnnModule" };
            ContentPane.Controls.Add(box);
            string title = control != null && key != "" && Convert.ToString(control["ControlTitle"]) != "" ? Convert.ToString(control["ControlTitle"]) : module.ModuleTitle;
            box.Controls.Add(new LiteralControl("<h2>" + HttpUtility.HtmlEncode(title) + "</h2>\n"));
            if (control == null)
            {
                box.Controls.Add(new LiteralControl("<p class=\"error\">No control '" + HttpUtility.HtmlEncode(key) + "' for this module.</p>"));
                return;
            }
            // DNN opens a screen that needs edit rights (ControlType 1) only to those who may edit the module.
            if (Convert.ToInt32(control["ControlType"]) > 0 &&
                !DotNetNuke.Security.Permissions.ModulePermissionController.HasModuleAccess(DotNetNuke.Security.SecurityAccessLevel.Edit, "", module))
            {
                if (!Request.IsAuthenticated) Response.Redirect(FormsAuthentication.LoginUrl + "?ReturnUrl=" + HttpUtility.UrlEncode(Request.RawUrl));
                box.Controls.Add(new LiteralControl("<p class=\"error\">Access denied.</p>"));
                return;
            }
            string src = Convert.ToString(control["ControlSrc"]);
            try
            {
                Control c = LoadControl("~/" + src);
                c.ID = "ctr" + module.ModuleID + "_" + System.IO.Path.GetFileNameWithoutExtension(src);
                var pmb = c as PortalModuleBase;
                if (pmb != null) pmb.ModuleConfiguration = module;
                box.Controls.Add(c);
                var settings = c as ModuleSettingsBase;
                if (settings != null) AddSettingsButtons(box, settings);
            }
            catch (Exception ex)
            {
                box.Controls.Add(new LiteralControl("<p class=\"error\">Error loading " + HttpUtility.HtmlEncode(src) + ": " + HttpUtility.HtmlEncode(ex.Message) + "</p>"));
            }
        }

        /// <summary>DNN's settings page: the control's settings loaded on the first request, saved by Update.</summary>
        void AddSettingsButtons(Panel box, ModuleSettingsBase settings)
        {
            if (!IsPostBack) settings.Load += (s, e) => settings.LoadSettings();
            var update = new LinkButton { ID = "cmdUpdate", Text = "Update" };
            var saved = new Label { ID = "lblSaved" };
            update.Click += (s, e) => { settings.UpdateSettings(); saved.Text = " Settings saved."; };
            box.Controls.Add(update);
            box.Controls.Add(saved);
        }

        /// <summary>The host's install step: each module's IUpgradeable.UpgradeModule runs once on a new database.</summary>
        static void InstallModules()
        {
            foreach (var r in HostDb.Query("SELECT DesktopModuleID, BusinessControllerClass FROM DesktopModules WHERE Version = '' AND BusinessControllerClass <> ''"))
            {
                HostDb.Execute("UPDATE DesktopModules SET Version = '01.00.00' WHERE DesktopModuleID = @0", r["DesktopModuleID"]);
                var type = Type.GetType(Convert.ToString(r["BusinessControllerClass"]), false);
                var upgradeable = type == null ? null : Activator.CreateInstance(type) as IUpgradeable;
                if (upgradeable != null) upgradeable.UpgradeModule("01.00.00");
            }
        }
    }

    /// <summary>Signs in a user of the Users table (forms authentication, name = Username); ?logoff=1 signs out.</summary>
    public class LoginPage : Page
    {
        protected TextBox txtUsername, txtPassword;
        protected Label lblMessage;

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (Request.QueryString["logoff"] != "1") return;
            FormsAuthentication.SignOut();
            Response.Redirect("~/Default.aspx");
        }

        protected void cmdLogin_Click(object sender, EventArgs e)
        {
            if (HostDb.Scalar("SELECT UserID FROM Users WHERE Username = @0 AND Password = @1", txtUsername.Text, txtPassword.Text) == null)
            {
                lblMessage.Text = "Login failed.";
                return;
            }
            FormsAuthentication.SetAuthCookie(txtUsername.Text, false);
            Response.Redirect(FormsAuthentication.GetRedirectUrl(txtUsername.Text, false));
        }
    }
}
