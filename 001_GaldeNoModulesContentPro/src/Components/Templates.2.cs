/*
 * Maps a ContentPro_Templates row: a template file tied to a field set and a template type, with
 * an auto-increment TemplateID. FieldSetName is not stored and TemplatesController fills it from
 * the set. StringID is not stored either.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components
{

    [TableName("ContentPro_Templates")]
    //setup the primary key for table
    [PrimaryKey("TemplateID", AutoIncrement = true)]
    [Cacheable("ContentPro_Templates", CacheItemPriority.Normal, 20)]
    public class Templates
    {

        #region [Properties]

        public int TemplateID { get; set; }

        public string TemplateName { get; set; }

        public int TemplateTypeID { get; set; }

        public int FieldSetID { get; set; }

        public string TemplateFile { get; set; }

        public bool DefaultTemplate { get; set; }

        [IgnoreColumn]
        public string StringID { get; set; }

        [IgnoreColumn]
        public string FieldSetName { get; set; }

        #endregion

    }
}
