/*
 * Maps rows of ZLDNN_DNNArticleTagInArticle with DotNetNuke data attributes; ItemID is
 * database-generated and fetched rows are cached under their own key.
 */
using System;
using DotNetNuke.Common.Utilities;
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    /// <summary>
    /// Join row linking a tag to an article.
    /// </summary>
    [TableName("ZLDNN_DNNArticleTagInArticle")]
    [PrimaryKey("ItemID", AutoIncrement = true)]
    [Cacheable("DNNArticleTagPost_ItemID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class DNNArticle_TagPost
    {
        #region Private Members

        private Int32 _itemid;
        private Int32 _tagid;
        private Int32 _articleid;

        #endregion

        #region Public Properties

        /// <summary>
        /// Supplied by the database on insert.
        /// </summary>
        public Int32 ItemID
        {
            get { return _itemid; }
            set { _itemid = value; }
        }

        /// <summary>
        /// TagID and ArticleID are plain integers; nothing here checks that they name existing
        /// rows.
        /// </summary>
        public Int32 TagID
        {
            get { return _tagid; }
            set { _tagid = value; }
        }

        public Int32 ArticleID
        {
            get { return _articleid; }
            set { _articleid = value; }
        }

        #endregion
    }
}
