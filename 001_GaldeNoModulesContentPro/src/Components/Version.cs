/*
 * Maps rows of the ContentPro_Versions table with DotNetNuke data attributes: VersionID is
 * generated on insert and fetched rows are cached under a version key. Each record carries content
 * as XML text plus page metadata, ownership and audit fields.
 */
#region

using System;
using DotNetNuke.Common.Utilities;
using DotNetNuke.ComponentModel.DataAnnotations;
using DotNetNuke.Data;
using DotNetNuke.Security.Membership;
using DotNetNuke.Services.Mail;

#endregion

namespace galdeno.Modules.ContentPro.Components
{
    /// -----------------------------------------------------------------------------
    /// <summary>
    /// The Version is use to interface Version to the app
    /// </summary>
    [TableName("ContentPro_Versions")]
    [PrimaryKey("VersionID", AutoIncrement = true)]
    [Cacheable("ContentPro_VersionId", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class Version
    {
        #region properties

        public int VersionID { get; set; }

        public int ContentID { get; set; }

        public string ContentXML { get; set; }

        /// <summary>
        /// Active is an int rather than a bool, and this class gives its values no meaning.
        /// </summary>
        public int Active { get; set; }

        /// <summary>
        /// StartDT and EndDT are nullable, so a row may leave either bound empty, unlike the
        /// non-nullable created and modified dates.
        /// </summary>
        public DateTime? StartDT { get; set; }

        public DateTime? EndDT { get; set; }

        public int PortalID { get; set; }

        public DateTime CreatedDT { get; set; }

        public int CreatedBy { get; set; }

        public int LastModifiedBy { get; set; }

        public DateTime LastModifiedDT { get; set; }

        public int FieldSetID { get; set; }

        public string Url { get; set; }

        public int ModuleID { get; set; }

        public int Sort { get; set; }

        public string Title { get; set; }

        public string MetaTitle { get; set; }

        public string MetaDescription { get; set; }

        public string MetaKeywords { get; set; }

        public int VersionNum { get; set; }

        #endregion
    }
}
