/*
 * Maps one article-to-category link row. ArticleID is declared as the key but is not generated, so
 * inserts must supply it, and one article can still have several rows.
 */
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("DnnForge_NewsArticles_ArticleCategories")]
    [PrimaryKey("ArticleID", AutoIncrement = false)]
    [Cacheable("DnnForge_NewsArticles_ArticleCategoryID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class Ventrian_ArticleCategory
    {
        public int CategoryID { get; set; }
        public int ArticleID { get; set; }
    }
}
