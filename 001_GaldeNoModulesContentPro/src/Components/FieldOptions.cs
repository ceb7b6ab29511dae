/*
 * Maps one option row of a field in ContentPro_FieldOptions, linked to its field by FieldID, with
 * a database-generated FieldOptionsID. FieldOptionsController looks options up by FieldID and
 * Value.
 */
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
     [TableName("ContentPro_FieldOptions")]
     [PrimaryKey("FieldOptionsID", AutoIncrement = true)]
     [Cacheable("ContentPro_FieldOptions", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class FieldOptions
    {
        public int FieldOptionsID { get; set; }
        public int FieldID { get; set; }
        public string Value { get; set; }
        public string Text { get; set; }
    }
}
