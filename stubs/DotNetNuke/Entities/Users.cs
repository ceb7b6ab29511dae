// Stand-in for DNN: DotNetNuke.Entities.Users and .Profile, only what the modules call, over the host
// tables Users, UserRoles and Roles. The current user is the forms-authentication name.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using DotNetNuke.Entities.Profile;
using DotNetNuke.Host;

namespace DotNetNuke.Entities.Users
{
    public partial class UserMembership
    {
        public bool Approved { get; set; }
        public bool LockedOut { get; set; }
        public string Password { get; set; }
    }

    public partial class UserInfo
    {
        public UserInfo()
        {
            UserID = -1; Username = FirstName = LastName = DisplayName = Email = LastIPAddress = "";
            Roles = new string[0];
            Membership = new UserMembership { Approved = true };
            Profile = new UserProfile();
        }

        public int UserID { get; set; }
        public int PortalID { get; set; }
        public string Username { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string DisplayName { get; set; }
        public string Email { get; set; }
        public bool IsSuperUser { get; set; }
        public string LastIPAddress { get; set; }
        public string[] Roles { get; set; }
        public UserMembership Membership { get; set; }
        public UserProfile Profile { get; set; }
    }

    public enum UserCreateStatus { Success, DuplicateUserName, InvalidUserName }

    public partial class UserController
    {
        private static List<UserInfo> Users(string where, params object[] args)
        {
            return HostDb.Query("SELECT * FROM Users WHERE " + where + " ORDER BY UserID", args).Select(r =>
            {
                UserInfo u = new UserInfo
                {
                    UserID = r.Int("UserID"), PortalID = r.Int("PortalID"), Username = r.Str("Username"), FirstName = r.Str("FirstName"),
                    LastName = r.Str("LastName"), DisplayName = r.Str("DisplayName"), Email = r.Str("Email"), IsSuperUser = r.Bool("IsSuperUser"),
                    LastIPAddress = r.Str("LastIPAddress"),
                    Membership = new UserMembership { Approved = r.Bool("Approved"), LockedOut = r.Bool("LockedOut"), Password = r.Str("Password") }
                };
                u.Profile.Properties["FirstName"] = u.FirstName;
                u.Profile.Properties["LastName"] = u.LastName;
                u.Profile.Properties["Biography"] = r.Str("Biography");
                u.Roles = HostDb.Query("SELECT r.RoleName FROM UserRoles ur JOIN Roles r ON r.RoleID = ur.RoleID WHERE ur.UserID = @0", u.UserID)
                    .Select(x => x.Str("RoleName")).ToArray();
                return u;
            }).ToList();
        }

        /// <summary>The signed-in user of this request (UserID -1 when anonymous).</summary>
        public static UserInfo GetCurrentUserInfo()
        {
            HttpContext ctx = HttpContext.Current;
            if (ctx == null || ctx.User == null || !ctx.User.Identity.IsAuthenticated) return new UserInfo();
            UserInfo user = ctx.Items["UserInfo"] as UserInfo;
            if (user == null)
            {
                user = Users("Username = @0", ctx.User.Identity.Name).FirstOrDefault() ?? new UserInfo();
                ctx.Items["UserInfo"] = user;
            }
            return user;
        }

        /// <summary>
        /// portalId is ignored in this stub, so the user is found by ID across every portal,
        /// whereas DNN looks the user up within the given portal.
        /// </summary>
        public static UserInfo GetUserById(int portalId, int userId) { return Users("UserID = @0", userId).FirstOrDefault(); }

        /// <summary>
        /// portalId is ignored here too, so the first user of that name in any portal is returned,
        /// unlike DNN, which searches the given portal.
        /// </summary>
        public static UserInfo GetUserByName(int portalId, string username) { return Users("Username = @0", username).FirstOrDefault(); }

        public static ArrayList GetUsers(int portalId) { return new ArrayList(Users("PortalID = @0", portalId)); }

        public static UserCreateStatus CreateUser(ref UserInfo user)
        {
            if (string.IsNullOrEmpty(user.Username)) return UserCreateStatus.InvalidUserName;
            // GetUserByName ignores the portal here, so a name already taken in any portal counts
            // as a duplicate.
            if (GetUserByName(user.PortalID, user.Username) != null) return UserCreateStatus.DuplicateUserName;
            user.UserID = (int)HostDb.Execute(
                "INSERT INTO Users (PortalID, Username, Password, FirstName, LastName, DisplayName, Email, Approved) VALUES (@0, @1, @2, @3, @4, @5, @6, @7)",
                user.PortalID, user.Username, user.Membership.Password ?? "", user.FirstName ?? "", user.LastName ?? "", user.DisplayName ?? "",
                user.Email ?? "", user.Membership.Approved);
            return UserCreateStatus.Success;
        }
    }
}

namespace DotNetNuke.Entities.Users.Membership
{
    /// <summary>Only imported by the modules; nothing in it is used.</summary>
    public partial class StandInNamespace { }
}

namespace DotNetNuke.Entities.Roles
{
    /// <summary>Only imported by the modules; nothing in it is used.</summary>
    public partial class StandInNamespace { }
}

namespace DotNetNuke.Entities.Profile
{
    public partial class ProfilePropertyDefinition
    {
        public string PropertyValue { get; set; }
        public string DefaultValue { get; set; }
    }

    /// <summary>The profile properties the host keeps: FirstName, LastName, Biography.</summary>
    public partial class UserProfile
    {
        internal readonly Dictionary<string, string> Properties = new Dictionary<string, string>(System.StringComparer.OrdinalIgnoreCase);

        public string Biography { get { string v; return Properties.TryGetValue("Biography", out v) ? v : ""; } }

        /// <summary>
        /// The body is empty in this stub, so no property definitions are loaded, whereas DNN fills
        /// the profile with the portal's property definitions.
        /// </summary>
        public void InitialiseProfile(int portalId) { }

        public ProfilePropertyDefinition GetProperty(string propertyName)
        {
            string v;
            return Properties.TryGetValue(propertyName, out v)
                ? new ProfilePropertyDefinition { PropertyValue = v, DefaultValue = "" } : null;
        }
    }
}
