/*
 * Maps one row of the ContentPro_Template table, with TemplateID as the auto-incremented key and
 * repository results cached under the table's name. Each template belongs to one field set.
 * FieldSetName is excluded from database mapping, so repository loads leave it unset.
 * Helper.GetListOfArticles reads TemplateName and FieldSetID from this type.
 */
using System;
using System.Xml.Schema;
using System.Xml.Serialization;

using DotNetNuke;
using DotNetNuke.Data;
using DotNetNuke.Framework;

using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("ContentPro_Template")]
    [PrimaryKey("TemplateID", AutoIncrement = true)]
    [Cacheable("ContentPro_Template", System.Web.Caching.CacheItemPriority.Default, 20)]
    public class Templates
    {
        #region Properties

        public int TemplateID { get; set; }
        public int FieldSetID { get; set; }
        public string TemplateName { get; set; }
        public int CreatedByUser { get; set; }
        public int LastModifiedByUser { get; set; }
        public DateTime CreatedDT { get; set; }
        public DateTime LastModifiedDT { get; set; }
        public string TemplateContent { get; set; }
        public int TemplateTypeID { get; set; }
        [IgnoreColumn()]
        public string FieldSetName { get; set; }

        #endregion
    }
}
