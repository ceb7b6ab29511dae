/*
 * Pairs stored identity fields with a lazily loaded DNN UserInfo, used to read profile properties.
 * GetUserProperty loads the DNN user from PortalID and UserID the first time it is needed and
 * keeps it in dnnUser. It then resolves the property value, falling back to the definition's
 * default.
 */
using System;

using System.Xml.Serialization;
using DotNetNuke.Entities.Users;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Profile;
using DotNetNuke.Entities.Users.Membership;

namespace galdeno.Modules.ContentPro.Components
{
    public class ContentProUser 
    {
       
        public int UserID { get; set; }

        public string Username { get; set; }

        public string FirstName { get; set; }

        public string LastName { get; set; }

        
        public string Bio { get; set; }

        public string Thumbnail { get; set; }

        
        public int PortalID { get; set; }

        public UserInfo dnnUser { get; set; }

        /// <summary>
        /// Returns "" when the profile lacks the property or has neither a value nor a default.
        /// Returns null only when no DNN user is found for PortalID and UserID.
        /// </summary>
        public string GetUserProperty(string propertyName)
        {
            string value = null;
            if (dnnUser != null)
            {
                ProfilePropertyDefinition property = dnnUser.Profile.GetProperty(propertyName);
                if (property == null)
                {
                    value = "";
                }
                else
                {
                    value = property.PropertyValue;
                    if (value == null)
                    {
                        if (String.IsNullOrEmpty(property.DefaultValue))
                        {
                            value = string.Empty;
                        }
                        else
                        {
                            value = property.DefaultValue;
                        }
                    }
                }
            }
            else
            {
                // Caches the loaded user, so the recursive call takes the first branch and
                // recursion happens at most once.
                dnnUser = UserController.GetUserById(PortalID, UserID);
                if (dnnUser != null)
                {
                    value = GetUserProperty(propertyName);
                }
            }
            return value;
        }

        
    } 
}
