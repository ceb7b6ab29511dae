/*
 * Maps a row of ContentPro_FieldSetTypes: an auto-incremented FieldSetTypeID and its name,
 * cacheable for 20 minutes under the table's key.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("ContentPro_FieldSetTypes")]
    [PrimaryKey("FieldSetTypeID", AutoIncrement = true)]
    [Cacheable("ContentPro_FieldSetTypes", CacheItemPriority.Normal, 20)]
    public class FieldSetType
    {
        public int FieldSetTypeID { get; set; }

        public string FieldSetTypeName { get; set; }

    }
}
