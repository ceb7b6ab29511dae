/*
 * Same link shape for tags: each row pairs an ArticleID, declared as the non-generated key, with
 * one TagID.
 */
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("DnnForge_NewsArticles_ArticleTag")]
    [PrimaryKey("ArticleID", AutoIncrement = false)]
    [Cacheable("DnnForge_NewsArticles_ArticleTagID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class Ventrian_ArticleTag
    {
        public int TagID { get; set; }
        public int ArticleID { get; set; }
    }
}
