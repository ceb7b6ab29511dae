/*
 * Maps one ContentPro_Field row, a field definition inside a field set, with an auto-increment
 * FieldID. Properties marked IgnoreColumn are not stored. FieldsController fills TypeName,
 * CreatedDT and ContentXML after loading.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components
{

    [TableName("ContentPro_Field")]
    //setup the primary key for table
    [PrimaryKey("FieldID", AutoIncrement = true)]
    [Cacheable("ContentPro_Field", CacheItemPriority.Normal, 20)]
    public class Field
    {

        #region [Properties]

        public int FieldID { get; set; }

        public string FieldName { get; set; }

        /// <summary>
        /// Refers to a FieldType row; its name is looked up into TypeName.
        /// </summary>
        public int TypeID { get; set; }

        public int FieldSetID { get; set; }

        public int Sort { get; set; }
        public bool Required { get; set; }

        [IgnoreColumn]
        public int ContentID { get; set; }
        [IgnoreColumn]
        public string TypeName { get; set; }

        [IgnoreColumn]
        public string FieldSetName { get; set; }

        [IgnoreColumn]
        public DateTime CreatedDT { get; set; }

        [IgnoreColumn]
        public string ContentXML { get; set; }
        #endregion

    }
}
