/*
 * Maps rows of the ZLDNN_DNNArticleAssignedCategories table with DotNetNuke data attributes.
 * ItemID is the database-generated key, and fetched rows are cached under their own cache key.
 */
using System;
using DotNetNuke.Common.Utilities;
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    /// <summary>
    /// Join row assigning a category to an article.
    /// </summary>
    [TableName("ZLDNN_DNNArticleAssignedCategories")]
    [PrimaryKey("ItemID", AutoIncrement = true)]
    [Cacheable("DNNArticleCategoryPost_ItemID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class DNNArticle_CategoryPost
    {
        #region Private Members

        private Int32 _itemid;
        private Int32 _categoryid;
        private Int32 _articleid;

        #endregion

        #region Public Properties

        /// <summary>
        /// Supplied by the database on insert because AutoIncrement is set, so it stays 0 on a new
        /// object.
        /// </summary>
        public Int32 ItemID
        {
            get { return _itemid; }
            set { _itemid = value; }
        }

        public Int32 CategoryID
        {
            get { return _categoryid; }
            set { _categoryid = value; }
        }

        public Int32 ArticleID
        {
            get { return _articleid; }
            set { _articleid = value; }
        }

        #endregion
    }
}
