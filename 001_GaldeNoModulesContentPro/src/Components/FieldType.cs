/*
 * Maps a ContentPro_Types row that names a field type. TypeID is not auto-increment, so the caller
 * must set it.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components
{

    [TableName("ContentPro_Types")]
    //setup the primary key for table
    [PrimaryKey("TypeID", AutoIncrement = false)]
    [Cacheable("ContentPro_Types", CacheItemPriority.Normal, 20)]
    public class FieldType
    {
        #region [Properties]

        public int TypeID { get; set; }

        public string TypeName { get; set; }

        #endregion

    }
}
