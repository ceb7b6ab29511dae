/*
 * Maps one row of ContentPro_ContentSocialGroup, which links a content item to a role. The
 * database assigns ContentSocialGroupID on insert, and reads are cached for 20 minutes.
 */
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("ContentPro_ContentSocialGroup")]
    [PrimaryKey("ContentSocialGroupID", AutoIncrement = true)]
    [Cacheable("ContentPro_ContentSocialGroupId", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class SocialGroup
    {
        public int ContentSocialGroupID { get; set; } 
        public int RoleID { get; set; }
        public int ContentID { get; set; }
       
    }
}
