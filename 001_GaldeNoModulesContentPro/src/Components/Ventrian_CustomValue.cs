/*
 * Holds one custom field value of an article as text, tied to the article by ArticleID and to the
 * field by CustomFieldID; the database generates CustomValueID.
 */
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("DnnForge_NewsArticles_CustomValue")]
    [PrimaryKey("CustomValueID", AutoIncrement = true)]
    [Cacheable("DnnForge_NewsArticles_CustomValueID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class Ventrian_CustomValue
    {
        public int CustomValueID { get; set; }
        public int ArticleID { get; set; }
        public int CustomFieldID { get; set; }
        public string CustomValue { get; set; }
    }
}
