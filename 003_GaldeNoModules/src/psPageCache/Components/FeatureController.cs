/*
 * Runs as the module's upgrade step: it finds the portal whose alias appears in the current
 * request URL, adds a visible "psPageCache Admin" page under that portal's "Admin" page, grants
 * the Administrators role a permission on it, and places one instance of each psPageCache module
 * definition in the page's ContentPane. GetCurrentPortalID supplies the portal id that every later
 * step uses. InitializeModuleInfo supplies default module fields, which the loop then fills in.
 * Any exception is logged and swallowed, and the version passed in is returned unchanged either
 * way.
 */
using System;

using DotNetNuke.Entities.Content;
using DotNetNuke.Entities.Users;
using DotNetNuke.Services.Mail;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Common.Utilities;
using DotNetNuke.UI.Skins;
using DotNetNuke.Framework;
using DotNetNuke.Instrumentation;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Portals;
using System.Web;
using DotNetNuke.Services.Tokens;
using DotNetNuke.Common;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Security.Roles;
using DotNetNuke.Security.Permissions;
using DotNetNuke.Security;
using System.Collections;
using DotNetNuke.Data;

using DotNetNuke.Entities.Modules.Definitions;


using System.Data.SqlClient;
namespace GaldeNo.Modules.psPageCache.Components
{
    public class FeatureController : IUpgradeable
    {
        public string UpgradeModule(string Version)
        {
            try
            {
                // If no alias matches the request URL, this is -1, and the lookups below run with
                // that id.
                int PortalId = GetCurrentPortalID();
                TabController tabController = new TabController();

                // Internal Admin Pages
                TabInfo AdminTab = tabController.GetTabByName("Admin", PortalId);
                TabInfo MenuTab = new TabInfo()
                {
                    PortalID = PortalId,
                    TabName = "psPageCache Admin",
                    Title = "psPageCache Admin",
                    Description = "",
                    KeyWords = "",
                    IsDeleted = false,
                    IsSuperTab = false,
                    IsVisible = true,
                    DisableLink = false,
                    IconFile = "",
                    Url = "",
                    ParentId = AdminTab.TabID
                };



                TabPermissionCollection permissions = MenuTab.TabPermissions;
                PermissionProvider permissionProvider = PermissionProvider.Instance();

                // AddTab returns the new page id. It is written back to MenuTab because the
                // permission and every module added below refer to it. Nothing checks for an
                // existing page first, so each call adds another page.
                MenuTab.TabID = tabController.AddTab(MenuTab);

                // The role is looked up by name within the same portal the page was created in.
                RoleInfo roleInfo = new RoleController().GetRoleByName(PortalId, "Administrators");
                // AllowAccess true grants the Administrators role the view permission.
                TabPermissionInfo viewPermission = new TabPermissionInfo()
                {
                    AllowAccess = true,
                    RoleID = roleInfo.RoleID,
                    TabID = MenuTab.TabID,
                    PermissionID = 3
                };

                permissions.Add(viewPermission);
                // The permission is saved only after it was added to the collection taken from
                // MenuTab, so this order must be kept.
                permissionProvider.SaveTabPermissions(MenuTab);

                // install the module
                foreach (ModuleDefinitionInfo moduleDefinition in ModuleDefinitionController.GetModuleDefinitionsByDesktopModuleID(DesktopModuleController.GetDesktopModuleByModuleName("psPageCache", PortalId).DesktopModuleID).Values)
                {
                    // Starts from the defaults built below. The lines that follow override the
                    // portal, page, pane, title and definition.
                    ModuleInfo module = InitializeModuleInfo(PortalId);
                    module.PortalID = PortalId;
                    module.TabID = MenuTab.TabID;
                    module.ModuleTitle = moduleDefinition.FriendlyName;
                    module.PaneName = "ContentPane";
                    module.ModuleDefID = moduleDefinition.ModuleDefID;
                    // With this set, the module follows the page's permissions, including the view
                    // grant saved above.
                    module.InheritViewPermissions = true;
                    // With this false, the module appears only on this page, not on every page.
                    module.AllTabs = false;
                    new ModuleController().AddModule(module);
                }

            }
            catch (Exception ex)
            {
                // The exception is not rethrown, so the caller receives the version even when the
                // page or modules were not created.
                Exceptions.LogException(ex);
            }

            return Version;
        }


        #region Helper Methods
        /// <summary>
        /// Builds a ModuleInfo with most fields set to DotNetNuke Null markers. The exceptions are
        /// CacheTime and the web-slice and pane counters at 0, Maximized visibility, title shown,
        /// print hidden, and an empty web-slice title. Callers must set the page, pane, title and
        /// definition before adding it.
        /// </summary>
        private ModuleInfo InitializeModuleInfo(int portalId)
        {
            return new ModuleInfo
            {
                PortalID = portalId,
                ModuleDefID = Null.NullInteger,
                ModuleOrder = Null.NullInteger,
                PaneName = Null.NullString,
                ModuleTitle = Null.NullString,
                CacheTime = 0,
                CacheMethod = Null.NullString,
                Alignment = Null.NullString,
                Color = Null.NullString,
                Border = Null.NullString,
                IconFile = Null.NullString,
                AllTabs = Null.NullBoolean,
                Visibility = VisibilityState.Maximized,
                IsDeleted = Null.NullBoolean,
                Header = Null.NullString,
                Footer = Null.NullString,
                StartDate = Null.NullDate,
                EndDate = Null.NullDate,
                DisplayTitle = true,
                DisplayPrint = false,
                DisplaySyndicate = Null.NullBoolean,
                IsWebSlice = Null.NullBoolean,
                WebSliceTitle = "",
                WebSliceExpiryDate = Null.NullDate,
                WebSliceTTL = 0,
                InheritViewPermissions = Null.NullBoolean,
                ContainerSrc = Null.NullString,
                DesktopModuleID = Null.NullInteger,
                ModuleControlId = Null.NullInteger,
                ContainerPath = Null.NullString,
                PaneModuleIndex = 0,
                PaneModuleCount = 0,
                IsDefaultModule = Null.NullBoolean,
                AllModules = Null.NullBoolean
            };
        }


        /// <summary>
        /// Walks every portal and each of its aliases. It returns the first portal whose alias
        /// occurs anywhere in the request URL, compared case-insensitively through ToLower. Because
        /// this is a substring test, an alias contained in a longer host name also matches.
        /// </summary>
        private int GetCurrentPortalID()
        {
            int intPortalID = -1;
            DotNetNuke.Entities.Portals.PortalController portalController = new DotNetNuke.Entities.Portals.PortalController();
            DotNetNuke.Entities.Portals.PortalAliasController portalAliasController = new DotNetNuke.Entities.Portals.PortalAliasController();

            ArrayList allPortals = portalController.GetPortals();

            foreach (DotNetNuke.Entities.Portals.PortalInfo portalInfo in allPortals)
            {
                DotNetNuke.Entities.Portals.PortalAliasInfo[] portalAliases = portalAliasController.GetPortalAliasArrayByPortalID(portalInfo.PortalID);
                foreach (DotNetNuke.Entities.Portals.PortalAliasInfo portalAlias in portalAliases)
                {

                    // Reads HttpContext.Current, so it only works during a web request. Without
                    // one, this throws, and the error reaches the catch in UpgradeModule.
                    if (HttpContext.Current.Request.Url.AbsoluteUri.ToLower().Contains(portalAlias.HTTPAlias.ToLower()))
                    {
                        return portalAlias.PortalID;
                    }
                }
            }

            // -1 means no alias matched.
            return intPortalID;

        }

        #endregion

    }
}
