// Stand-in for DNN: DotNetNuke.Security (+ .Permissions, .Roles, .Roles.Internal), only what the modules
// call. Roles and tab permissions live in the host tables Roles, UserRoles and TabPermission.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Users;
using DotNetNuke.Framework;
using DotNetNuke.Host;

namespace DotNetNuke.Security
{
    public enum SecurityAccessLevel { View, Edit, Host }
}

namespace DotNetNuke.Security.Permissions
{
    public partial class ModulePermissionController
    {
        /// <summary>View is open to all; editing and above need a super user or an administrator.</summary>
        public static bool HasModuleAccess(SecurityAccessLevel accessLevel, string permissionKey, ModuleInfo moduleConfiguration)
        {
            // permissionKey and moduleConfiguration are ignored in this stub, whereas DNN checks
            // them against the module's own stored permissions.
            if (accessLevel == SecurityAccessLevel.View) return true;
            UserInfo user = UserController.GetCurrentUserInfo();
            return user.IsSuperUser || (accessLevel != SecurityAccessLevel.Host && user.Roles.Contains("Administrators"));
        }
    }

    public partial class TabPermissionInfo
    {
        public int TabID { get; set; }
        public int PermissionID { get; set; }
        public int RoleID { get; set; }
        public bool AllowAccess { get; set; }
    }

    public partial class TabPermissionCollection : List<TabPermissionInfo>
    {
        public new int Add(TabPermissionInfo permission) { base.Add(permission); return Count - 1; }
    }

    public partial class PermissionProvider
    {
        public static PermissionProvider Instance() { return new PermissionProvider(); }

        /// <summary>Replaces the tab's stored permissions with its TabPermissions.</summary>
        public void SaveTabPermissions(TabInfo tab)
        {
            HostDb.Execute("DELETE FROM TabPermission WHERE TabID = @0", tab.TabID);
            foreach (TabPermissionInfo p in tab.TabPermissions)
                HostDb.Execute("INSERT INTO TabPermission (TabID, PermissionID, RoleID, AllowAccess) VALUES (@0, @1, @2, @3)",
                    tab.TabID, p.PermissionID, p.RoleID, p.AllowAccess);
        }
    }
}

namespace DotNetNuke.Security.Roles
{
    public enum SecurityMode { SecurityRole = 0, SocialGroup = 1 }

    public partial class RoleInfo
    {
        public int RoleID { get; set; }
        public string RoleName { get; set; }
        public SecurityMode SecurityMode { get; set; }
    }

    public partial class RoleController
    {
        internal static List<RoleInfo> Roles(string where, params object[] args)
        {
            return HostDb.Query("SELECT * FROM Roles WHERE " + where + " ORDER BY RoleID", args).Select(r => new RoleInfo
            {
                RoleID = r.Int("RoleID"), RoleName = r.Str("RoleName"), SecurityMode = (SecurityMode)r.Int("SecurityMode")
            }).ToList();
        }

        public RoleInfo GetRoleByName(int portalId, string roleName) { return Roles("PortalID = @0 AND RoleName = @1", portalId, roleName).FirstOrDefault(); }

        /// <summary>
        /// portalId is ignored in this stub, so the role is found by ID in any portal.
        /// </summary>
        public RoleInfo GetRole(int roleId, int portalId) { return Roles("RoleID = @0", roleId).FirstOrDefault(); }

        public ArrayList GetRoles() { return new ArrayList(Roles("1 = 1")); }
    }
}

namespace DotNetNuke.Security.Roles.Internal
{
    public partial interface IRoleController
    {
        IList<RoleInfo> GetRoles(int portalId, Func<RoleInfo, bool> predicate);
    }

    public partial class TestableRoleController : ServiceLocator<IRoleController, TestableRoleController>, IRoleController
    {
        public IList<RoleInfo> GetRoles(int portalId, Func<RoleInfo, bool> predicate)
        {
            return RoleController.Roles("PortalID = @0", portalId).Where(predicate).ToList();
        }
    }
}

namespace DotNetNuke.Security.Membership { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
