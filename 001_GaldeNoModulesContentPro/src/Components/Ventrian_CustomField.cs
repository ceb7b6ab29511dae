using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    /// <summary>
    /// Maps a custom field of the older add-on for import. FieldType is 0 to 6 and FieldElements
    /// holds the options, separated by '|'.
    /// </summary>
    [TableName("DnnForge_NewsArticles_CustomField")]
    [PrimaryKey("CustomFieldID", AutoIncrement = true)]
    [Cacheable("DnnForge_NewsArticles_CustomFieldID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class Ventrian_CustomField
    {
        public int CustomFieldID { get; set; }
        public string Name { get; set; }
        public int FieldType { get; set; }
        public bool IsRequired { get; set; }
        public string FieldElements { get; set; }
    }
}
