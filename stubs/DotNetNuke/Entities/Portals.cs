// Stand-in for DNN: DotNetNuke.Entities.Portals, only what the modules call, over the host tables
// Portals, PortalAlias and PortalSettings.
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Web;
using DotNetNuke.Common;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Users;
using DotNetNuke.Framework;
using DotNetNuke.Host;

namespace DotNetNuke.Entities.Portals
{
    public partial class PortalSettings
    {
        public PortalSettings(int tabId, PortalAliasInfo portalAlias)
        {
            // Only the portal id, administrator, home directory, alias and active tab are filled.
            // DNN's constructor also loads the portal's other properties and settings, such as its
            // name, special pages and culture.
            PortalInfo portal = new PortalController().GetPortal(portalAlias != null ? portalAlias.PortalID : 0);
            PortalAlias = portalAlias;
            PortalId = portal.PortalID;
            AdministratorId = portal.AdministratorId;
            HomeDirectory = Globals.ApplicationPath + "/" + portal.HomeDirectory + "/";
            HomeDirectoryMapPath = portal.HomeDirectoryMapPath;
            ActiveTab = tabId > 0 ? new TabController().GetTab(tabId, PortalId, false) : null;
        }

        /// <summary>The host's settings for this request, else portal 0's.</summary>
        public static PortalSettings Current
        {
            get
            {
                HttpContext ctx = HttpContext.Current;
                PortalSettings ps = ctx != null ? ctx.Items["PortalSettings"] as PortalSettings : null;
                if (ps != null) return ps;
                // When the request holds no settings, or there is no request, the stub builds
                // settings for portal 0's first alias with no active tab and stores them in the
                // request. DNN's Current gives null in that case.
                ps = new PortalSettings(-1, ((PortalAliasInfo[])new PortalAliasController().GetPortalAliasArrayByPortalID(0)).FirstOrDefault());
                if (ctx != null) ctx.Items["PortalSettings"] = ps;
                return ps;
            }
        }

        public int PortalId { get; private set; }
        public int AdministratorId { get; private set; }
        public string HomeDirectory { get; private set; }
        public string HomeDirectoryMapPath { get; private set; }
        public PortalAliasInfo PortalAlias { get; private set; }
        public TabInfo ActiveTab { get; set; }
        public UserInfo UserInfo { get { return UserController.GetCurrentUserInfo(); } }
        public int UserId { get { return UserInfo.UserID; } }
        /// <summary>The user making the change: the current user.</summary>
        public int LastModifiedByUserID { get { return UserId; } }
    }

    public partial class PortalInfo
    {
        public int PortalID { get; set; }
        /// <summary>Relative to the site root, e.g. "Portals/0".</summary>
        public string HomeDirectory { get; set; }
        public int AdministratorId { get; set; }
        public int LoginTabId { get; set; }
        public Guid GUID { get; set; }

        public string HomeDirectoryMapPath
        {
            get { return Path.Combine(Globals.ApplicationMapPath, HomeDirectory) + Path.DirectorySeparatorChar; }
        }
    }

    public partial interface IPortalController
    {
        PortalSettings GetCurrentPortalSettings();
    }

    public partial class PortalController : ServiceLocator<IPortalController, PortalController>, IPortalController
    {
        public static PortalSettings GetCurrentPortalSettings() { return PortalSettings.Current; }
        PortalSettings IPortalController.GetCurrentPortalSettings() { return PortalSettings.Current; }

        private static PortalInfo ToPortal(System.Collections.Generic.Dictionary<string, object> r)
        {
            return new PortalInfo
            {
                PortalID = r.Int("PortalID"), HomeDirectory = r.Str("HomeDirectory").TrimEnd('/'), AdministratorId = r.Int("AdministratorId"),
                LoginTabId = r.Int("LoginTabId"), GUID = new Guid(r.Str("GUID"))
            };
        }

        public PortalInfo GetPortal(int portalId)
        {
            var r = HostDb.Query("SELECT * FROM Portals WHERE PortalID = @0", portalId).FirstOrDefault();
            return r == null ? null : ToPortal(r);
        }

        public ArrayList GetPortals()
        {
            return new ArrayList(HostDb.Query("SELECT * FROM Portals ORDER BY PortalID").Select(ToPortal).ToList());
        }

        public static string GetPortalSetting(string settingName, int portalId, string defaultValue)
        {
            object v = HostDb.Scalar("SELECT SettingValue FROM PortalSettings WHERE PortalID = @0 AND SettingName = @1", portalId, settingName);
            return v != null ? (string)v : defaultValue;
        }

        public static void UpdatePortalSetting(int portalId, string settingName, string settingValue)
        {
            Rows.SaveSetting("PortalSettings", "PortalID", portalId, settingName, settingValue);
        }
    }

    public partial class PortalAliasInfo
    {
        public int PortalID { get; set; }
        public string HTTPAlias { get; set; }
    }

    /// <summary>DNN's list of aliases (an ArrayList); callers also take it as an array.</summary>
    public partial class PortalAliasList : ArrayList
    {
        public PortalAliasList(ICollection items) : base(items) { }

        public static implicit operator PortalAliasInfo[](PortalAliasList list)
        {
            return (PortalAliasInfo[])list.ToArray(typeof(PortalAliasInfo));
        }
    }

    public partial interface IPortalAliasController
    {
        PortalAliasInfo GetPortalAlias(string alias);
    }

    public partial class PortalAliasController : ServiceLocator<IPortalAliasController, PortalAliasController>, IPortalAliasController
    {
        private static PortalAliasInfo[] Aliases(string where, object arg)
        {
            return HostDb.Query("SELECT PortalID, HTTPAlias FROM PortalAlias WHERE " + where + " ORDER BY PortalAliasID", arg)
                .Select(r => new PortalAliasInfo { PortalID = r.Int("PortalID"), HTTPAlias = r.Str("HTTPAlias") }).ToArray();
        }

        public static PortalAliasInfo GetPortalAliasInfo(string httpAlias) { return Aliases("HTTPAlias = @0", httpAlias).FirstOrDefault(); }

        public PortalAliasInfo GetPortalAlias(string alias) { return GetPortalAliasInfo(alias); }

        public PortalAliasList GetPortalAliasArrayByPortalID(int portalId) { return new PortalAliasList(Aliases("PortalID = @0", portalId)); }
    }
}
