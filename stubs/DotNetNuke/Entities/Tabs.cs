// Stand-in for DNN: DotNetNuke.Entities.Tabs, only what the modules call, over the host table Tabs.
using System.Collections.Generic;
using System.Linq;
using DotNetNuke.Host;
using DotNetNuke.Security.Permissions;

namespace DotNetNuke.Entities.Tabs
{
    public partial class TabInfo
    {
        public TabInfo() { TabID = -1; ParentId = -1; TabPermissions = new TabPermissionCollection(); }

        public int TabID { get; set; }
        public int PortalID { get; set; }
        public int ParentId { get; set; }
        public string TabName { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        public string KeyWords { get; set; }
        public string TabPath { get; set; }
        public string Url { get; set; }
        public string IconFile { get; set; }
        public bool IsVisible { get; set; }
        public bool DisableLink { get; set; }
        public bool IsSuperTab { get; set; }
        public bool IsDeleted { get; set; }
        public TabPermissionCollection TabPermissions { get; private set; }
    }

    public partial class TabController
    {
        private static List<TabInfo> Tabs(string where, params object[] args)
        {
            return HostDb.Query("SELECT * FROM Tabs WHERE " + where + " ORDER BY TabOrder, TabID", args).Select(r => new TabInfo
            {
                TabID = r.Int("TabID"), PortalID = r.Int("PortalID"), ParentId = r.Int("ParentId"), TabName = r.Str("TabName"),
                Title = r.Str("Title"), Description = r.Str("Description"), KeyWords = r.Str("KeyWords"), TabPath = r.Str("TabPath"),
                Url = r.Str("Url"), IconFile = r.Str("IconFile"), IsVisible = r.Bool("IsVisible"), DisableLink = r.Bool("DisableLink"),
                IsSuperTab = r.Bool("IsSuperTab"), IsDeleted = r.Bool("IsDeleted")
            }).ToList();
        }

        public TabInfo GetTab(int tabId, int portalId, bool ignoreCache) { return Tabs("TabID = @0", tabId).FirstOrDefault(); }

        public TabInfo GetTabByName(string tabName, int portalId)
        {
            return Tabs("TabName = @0 AND PortalID = @1 AND IsDeleted = 0", tabName, portalId).FirstOrDefault();
        }

        /// <summary>Adds the page under its parent (TabPath "//Parent//Name"); returns the new TabID.</summary>
        public int AddTab(TabInfo tab)
        {
            // Tab permissions are not saved and no TabOrder is written. DNN's AddTab also stores
            // the page's permissions and gives it a place in the tab order.
            TabInfo parent = tab.ParentId > 0 ? GetTab(tab.ParentId, tab.PortalID, false) : null;
            tab.TabPath = (parent != null ? parent.TabPath : "") + "//" + tab.TabName.Replace(" ", "");
            tab.TabID = (int)HostDb.Execute(
                "INSERT INTO Tabs (PortalID, TabName, ParentId, Title, Description, KeyWords, TabPath, Url, IconFile, IsVisible, DisableLink, IsSuperTab, IsDeleted) " +
                "VALUES (@0, @1, @2, @3, @4, @5, @6, @7, @8, @9, @10, @11, @12)",
                tab.PortalID, tab.TabName, tab.ParentId, tab.Title ?? "", tab.Description ?? "", tab.KeyWords ?? "", tab.TabPath, tab.Url ?? "",
                tab.IconFile ?? "", tab.IsVisible, tab.DisableLink, tab.IsSuperTab, tab.IsDeleted);
            return tab.TabID;
        }

        public static List<TabInfo> GetTabsByParent(int parentId, int portalId)
        {
            return Tabs("ParentId = @0 AND PortalID = @1", parentId, portalId);
        }

        /// <summary>The portal's pages (host pages for portal -1), without excludeTabId; with
        /// includeNoneSpecified a first entry "&lt;None Specified&gt;" with TabID -1.</summary>
        public static List<TabInfo> GetPortalTabs(int portalId, int excludeTabId, bool includeNoneSpecified, bool includeHidden)
        {
            List<TabInfo> tabs = Tabs("PortalID = @0 AND TabID <> @1 AND IsDeleted = 0 AND (IsVisible = 1 OR @2)", portalId, excludeTabId, includeHidden);
            if (includeNoneSpecified) tabs.Insert(0, new TabInfo { TabName = "<None Specified>", PortalID = portalId });
            return tabs;
        }

        public static int GetTabByTabPath(int portalId, string tabPath, string cultureCode)
        {
            // cultureCode is ignored, so a page with that path matches whatever its culture. DNN
            // uses the culture to pick the localized page.
            TabInfo tab = Tabs("PortalID = @0 AND LOWER(TabPath) = LOWER(@1) AND IsDeleted = 0", portalId, tabPath).FirstOrDefault();
            return tab != null ? tab.TabID : -1;
        }
    }
}
