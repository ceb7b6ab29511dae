/*
 * Maps rows of the ZLDNN_DNNArticleTag table through DotNetNuke data attributes: ItemID is
 * generated on insert, fetched rows are cached, and Tag holds the text.
 */
using System;
using DotNetNuke.Common.Utilities;
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("ZLDNN_DNNArticleTag")]
    [PrimaryKey("ItemID", AutoIncrement = true)]
    [Cacheable("DNNArticleTag_ItemID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class DNNArticle_Tag
    {
        #region Private Members

        private Int32 _itemid;
        private String _tag;

        #endregion

        #region Public Properties

        public Int32 ItemID
        {
            get { return _itemid; }
            set { _itemid = value; }
        }

        /// <summary>
        /// No trimming or case handling is applied to the text.
        /// </summary>
        public String Tag
        {
            get { return _tag; }
            set { _tag = value; }
        }

        #endregion
    }
}
