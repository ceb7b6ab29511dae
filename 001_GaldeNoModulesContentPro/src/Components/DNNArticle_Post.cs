/*
 * Maps rows of the ZLDNN_DNNArticle table, which GetDNNArticlePosts reads for import. ItemID is
 * the database-generated key, and results are cached under DNNArticle_ItemID with a 20-minute
 * timeout.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("ZLDNN_DNNArticle")]
    [PrimaryKey("ItemID", AutoIncrement = true)]
    [Cacheable("DNNArticle_ItemID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class DNNArticle_Post
    {
        public int ItemID { get; set; }
        public string Content { get; set; }
        public int CreatedByUser { get; set; }
        public DateTime CreatedDate { get; set; }
        public string URL { get; set; }
        public string Description { get; set; }
        public bool IsApproved { get; set; }
        public string SEOTitle { get; set; }
        /// <summary>
        /// The column attributes rename two properties: MetaDescription reads the SEODescription
        /// column and MetaKeywords reads SEOTags, so SQL conditions must use the column names.
        /// </summary>
        [PetaPoco.Column("SEODescription")]
        public string MetaDescription { get; set; }
        [PetaPoco.Column("SEOTags")]
        public string MetaKeywords { get; set; }
        public string ReleatedURL { get; set; }
        /// <summary>
        /// Nullable, so unlike CreatedDate and UpdateDate it can hold a database NULL.
        /// </summary>
        public DateTime? PublishDate { get; set; }
        public DateTime UpdateDate { get; set; }
        public bool IsPublished { get; set; }
        public int PortalId { get; set; }
        public string CreatedByUserName { get; set; }
        public string URLTitle { get; set; }
        public string Title { get; set; }
    }
}
