/*
 * Maps one ContentPro_FieldSet row, a named group of fields, with an auto-increment FieldSetID.
 * FieldSetController fills the unstored CreatedDT and FieldName when it lists a set for an
 * article.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components
{

    [TableName("ContentPro_FieldSet")]
    //setup the primary key for table
    [PrimaryKey("FieldSetID", AutoIncrement = true)]
    [Cacheable("ContentPro_FieldSet", CacheItemPriority.Normal, 20)]
    public class FieldSet
    {

        #region [Properties]

        public int FieldSetID { get; set; }

        public string FieldSetName { get; set; }

        public string FieldSetDescription { get; set; }

        /// <summary>
        /// Many finders in FieldSetController return only sets of type 1.
        /// </summary>
        public int FSetTypeID { get; set; }

        public int? Version { get; set; }

        [IgnoreColumn]
        public DateTime CreatedDT { get; set; }

        [IgnoreColumn]
        public string FieldName { get; set; }

        #endregion

    }
}
