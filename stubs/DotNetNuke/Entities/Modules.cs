// Stand-in for DNN: DotNetNuke.Entities.Modules (+ .Actions, .Definitions), only what the modules call.
// Modules, their placement and settings live in the host tables (stubs/DnnHost/host.sql).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.UI;
using DotNetNuke.Common;
using DotNetNuke.Entities.Content;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;
using DotNetNuke.Framework;
using DotNetNuke.Host;
using DotNetNuke.Services.Search.Entities;
using DotNetNuke.UI.Modules;

namespace DotNetNuke.Entities.Modules
{
    /// <summary>
    /// A module's control. The host sets ModuleConfiguration before adding it to the page; the other
    /// properties derive from it.
    /// </summary>
    public partial class PortalModuleBase : UserControl
    {
        private int lastActionId;

        public ModuleInfo ModuleConfiguration { get; set; }

        public int ModuleId { get { return ModuleConfiguration != null ? ModuleConfiguration.ModuleID : -1; } }
        public int TabId { get { return ModuleConfiguration != null ? ModuleConfiguration.TabID : -1; } }
        public int TabModuleId { get { return ModuleConfiguration != null ? ModuleConfiguration.TabModuleID : -1; } }
        public int PortalId { get { return ModuleConfiguration != null ? ModuleConfiguration.PortalID : PortalSettings.PortalId; } }
        public UserInfo UserInfo { get { return UserController.GetCurrentUserInfo(); } }
        public int UserId { get { return UserInfo.UserID; } }
        public PortalSettings PortalSettings { get { return PortalSettings.Current; } }
        public PortalAliasInfo PortalAlias { get { return PortalSettings.PortalAlias; } }
        /// <summary>
        /// This returns a new context on every get, built without this module's configuration. DNN
        /// keeps one context per control, and its Configuration is this control's module.
        /// </summary>
        public ModuleInstanceContext ModuleContext { get { return new ModuleInstanceContext(); } }

        /// <summary>Module settings, overridden by the tab-module settings of the same name.</summary>
        public Hashtable Settings
        {
            get
            {
                Hashtable h = new Hashtable();
                if (ModuleConfiguration == null) return h;
                foreach (DictionaryEntry e in ModuleConfiguration.ModuleSettings) h[e.Key] = e.Value;
                foreach (DictionaryEntry e in ModuleConfiguration.TabModuleSettings) h[e.Key] = e.Value;
                return h;
            }
        }

        /// <summary>The folder of the control's .ascx, e.g. "/DesktopModules/ContentPro/".</summary>
        public string ControlPath
        {
            get { return VirtualPathUtility.ToAbsolute(VirtualPathUtility.GetDirectory(AppRelativeVirtualPath)); }
        }

        public string LocalResourceFile
        {
            get { return ControlPath + "App_LocalResources/" + Path.GetFileName(AppRelativeVirtualPath); }
        }

        public string EditUrl(string controlKey) { return EditUrl("", "", controlKey); }

        public string EditUrl(string keyName, string keyValue, string controlKey, params string[] additionalParameters)
        {
            List<string> parameters = new List<string> { "mid=" + ModuleId };
            if (!string.IsNullOrEmpty(keyName) && !string.IsNullOrEmpty(keyValue)) parameters.Add(keyName + "=" + keyValue);
            parameters.AddRange(additionalParameters);
            return Globals.NavigateURL(TabId, PortalSettings, controlKey, parameters.ToArray());
        }

        public int GetNextActionID() { return ++lastActionId; }
    }

    public partial class ModuleSettingsBase : PortalModuleBase
    {
        public Hashtable TabModuleSettings
        {
            get { return ModuleConfiguration != null ? ModuleConfiguration.TabModuleSettings : new Hashtable(); }
        }

        public virtual void LoadSettings() { }
        public virtual void UpdateSettings() { }
    }

    /// <summary>
    /// Only Maximized is defined. DNN's VisibilityState also has Minimized and None.
    /// </summary>
    public enum VisibilityState { Maximized }

    public partial class DesktopModuleInfo
    {
        public int DesktopModuleID { get; set; }
        public string ModuleName { get; set; }
    }

    public partial class DesktopModuleController
    {
        public static DesktopModuleInfo GetDesktopModuleByModuleName(string moduleName, int portalId)
        {
            // portalId is ignored, so a desktop module of that name is found whatever the portal.
            // DNN looks only among the desktop modules of the given portal.
            var r = HostDb.Query("SELECT * FROM DesktopModules WHERE ModuleName = @0", moduleName).FirstOrDefault();
            return r == null ? null : new DesktopModuleInfo { DesktopModuleID = r.Int("DesktopModuleID"), ModuleName = r.Str("ModuleName") };
        }
    }

    public partial class ModuleInfo : ContentItem
    {
        private Hashtable moduleSettings, tabModuleSettings;

        public int PortalID { get; set; }
        public int TabID { get; set; }
        public int TabModuleID { get; set; }
        public int ModuleDefID { get; set; }
        public int ModuleOrder { get; set; }
        public string PaneName { get; set; }
        public string ModuleTitle { get; set; }
        public bool AllTabs { get; set; }
        public bool IsDeleted { get; set; }
        public DesktopModuleInfo DesktopModule { get; set; }

        public int CacheTime { get; set; }
        public string CacheMethod { get; set; }
        public string Alignment { get; set; }
        public string Color { get; set; }
        public string Border { get; set; }
        public string IconFile { get; set; }
        public VisibilityState Visibility { get; set; }
        public string Header { get; set; }
        public string Footer { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public bool DisplayTitle { get; set; }
        public bool DisplayPrint { get; set; }
        public bool DisplaySyndicate { get; set; }
        public bool IsWebSlice { get; set; }
        public string WebSliceTitle { get; set; }
        public DateTime WebSliceExpiryDate { get; set; }
        public int WebSliceTTL { get; set; }
        public bool InheritViewPermissions { get; set; }
        public string ContainerSrc { get; set; }
        public int DesktopModuleID { get; set; }
        public int ModuleControlId { get; set; }
        public string ContainerPath { get; set; }
        public int PaneModuleIndex { get; set; }
        public int PaneModuleCount { get; set; }
        public bool IsDefaultModule { get; set; }
        public bool AllModules { get; set; }

        /// <summary>Read from the ModuleSettings table on first use.</summary>
        public Hashtable ModuleSettings
        {
            get { return moduleSettings ?? (moduleSettings = Rows.Settings("ModuleSettings", "ModuleID", ModuleID)); }
            set { moduleSettings = value; }
        }

        public Hashtable TabModuleSettings
        {
            get { return tabModuleSettings ?? (tabModuleSettings = Rows.Settings("TabModuleSettings", "TabModuleID", TabModuleID)); }
            set { tabModuleSettings = value; }
        }
    }

    public partial interface IModuleController
    {
        ModuleInfo GetModule(int moduleId, int tabId, bool ignoreCache);
    }

    public partial class ModuleController : ServiceLocator<IModuleController, ModuleController>, IModuleController
    {
        private const string ModuleSql =
            "SELECT m.ModuleID, m.PortalID, m.ModuleDefID, m.AllTabs, m.IsDeleted, tm.TabModuleID, tm.TabID, tm.ModuleTitle, " +
            "tm.PaneName, tm.ModuleOrder, dm.DesktopModuleID, dm.ModuleName FROM Modules m " +
            "JOIN ModuleDefinitions md ON md.ModuleDefID = m.ModuleDefID JOIN DesktopModules dm ON dm.DesktopModuleID = md.DesktopModuleID " +
            "LEFT JOIN TabModules tm ON tm.ModuleID = m.ModuleID AND tm.IsDeleted = 0 ";

        private static ModuleInfo FirstModule(string where, params object[] args)
        {
            var r = HostDb.Query(ModuleSql + where + " ORDER BY tm.TabModuleID", args).FirstOrDefault();
            if (r == null) return null;
            // Only the listed columns are filled. CacheTime, Header, Footer, StartDate, EndDate
            // and the container and display properties keep their defaults, while DNN's GetModule
            // loads them from the module and tab-module records.
            return new ModuleInfo
            {
                ModuleID = r.Int("ModuleID"), PortalID = r.Int("PortalID"), ModuleDefID = r.Int("ModuleDefID"), AllTabs = r.Bool("AllTabs"),
                IsDeleted = r.Bool("IsDeleted"), TabModuleID = r.Int("TabModuleID"), TabID = r.Int("TabID"), ModuleTitle = r.Str("ModuleTitle"),
                PaneName = r.Str("PaneName"), ModuleOrder = r.Int("ModuleOrder"), DesktopModuleID = r.Int("DesktopModuleID"),
                DesktopModule = new DesktopModuleInfo { DesktopModuleID = r.Int("DesktopModuleID"), ModuleName = r.Str("ModuleName") }
            };
        }

        public ModuleInfo GetModule(int moduleId) { return FirstModule("WHERE m.ModuleID = @0", moduleId); }

        public ModuleInfo GetModule(int moduleId, int tabId, bool ignoreCache)
        {
            return FirstModule("WHERE m.ModuleID = @0 AND (tm.TabID = @1 OR @1 = -1)", moduleId, tabId);
        }

        /// <summary>The portal's first module of the definition with that friendly name.</summary>
        public ModuleInfo GetModuleByDefinition(int portalId, string friendlyName)
        {
            return FirstModule("WHERE m.PortalID = @0 AND md.FriendlyName = @1 AND m.IsDeleted = 0", portalId, friendlyName);
        }

        public Hashtable GetModuleSettings(int moduleId) { return Rows.Settings("ModuleSettings", "ModuleID", moduleId); }

        public void UpdateModuleSetting(int moduleId, string settingName, string settingValue)
        {
            Rows.SaveSetting("ModuleSettings", "ModuleID", moduleId, settingName, settingValue);
        }

        public void UpdateTabModuleSetting(int tabModuleId, string settingName, string settingValue)
        {
            Rows.SaveSetting("TabModuleSettings", "TabModuleID", tabModuleId, settingName, settingValue);
        }

        /// <summary>Adds the module and places it on its tab; returns the new ModuleID.</summary>
        public int AddModule(ModuleInfo module)
        {
            // Only the Modules and TabModules rows are written. DNN's AddModule also creates the
            // module's permissions and content item.
            module.ModuleID = (int)HostDb.Execute("INSERT INTO Modules (PortalID, ModuleDefID, AllTabs, IsDeleted) VALUES (@0, @1, @2, 0)",
                module.PortalID, module.ModuleDefID, module.AllTabs);
            module.TabModuleID = (int)HostDb.Execute("INSERT INTO TabModules (TabID, ModuleID, ModuleTitle, PaneName, ModuleOrder) VALUES (@0, @1, @2, @3, @4)",
                module.TabID, module.ModuleID, module.ModuleTitle ?? "", string.IsNullOrEmpty(module.PaneName) ? "ContentPane" : module.PaneName, module.ModuleOrder);
            return module.ModuleID;
        }
    }

    public partial interface IActionable
    {
        ModuleActionCollection ModuleActions { get; }
    }

    public partial interface IPortable
    {
        string ExportModule(int moduleId);
        void ImportModule(int moduleId, string content, string version, int userId);
    }

    public partial interface IUpgradeable
    {
        string UpgradeModule(string version);
    }

    public abstract partial class ModuleSearchBase
    {
        public abstract IList<SearchDocument> GetModifiedSearchDocuments(ModuleInfo moduleInfo, DateTime beginDateUtc);
    }
}

namespace DotNetNuke.Entities.Modules.Actions
{
    public partial class ModuleAction
    {
        public string Title { get; set; }
        public string Url { get; set; }
    }

    public partial class ModuleActionCollection : List<ModuleAction>
    {
        public ModuleAction Add(int id, string title, string cmdName, string cmdArg, string icon, string url, bool useActionEvent,
                                DotNetNuke.Security.SecurityAccessLevel secure, bool visible, bool newWindow)
        {
            // Only title and url are kept; the id, command name and argument, icon, security
            // level, visible and new-window arguments are dropped. DNN's Add stores all of them on
            // the new ModuleAction.
            ModuleAction action = new ModuleAction { Title = title, Url = url };
            Add(action);
            return action;
        }
    }
}

namespace DotNetNuke.Entities.Modules.Definitions
{
    public partial class ModuleDefinitionInfo
    {
        public int ModuleDefID { get; set; }
        public string FriendlyName { get; set; }
    }

    public partial class ModuleDefinitionController
    {
        /// <summary>The desktop module's definitions, keyed by friendly name.</summary>
        public static Dictionary<string, ModuleDefinitionInfo> GetModuleDefinitionsByDesktopModuleID(int desktopModuleId)
        {
            return HostDb.Query("SELECT ModuleDefID, FriendlyName FROM ModuleDefinitions WHERE DesktopModuleID = @0", desktopModuleId)
                .ToDictionary(r => r.Str("FriendlyName"), r => new ModuleDefinitionInfo { ModuleDefID = r.Int("ModuleDefID"), FriendlyName = r.Str("FriendlyName") });
        }
    }
}
