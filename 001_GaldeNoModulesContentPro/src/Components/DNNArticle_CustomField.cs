/*
 * Maps rows of the ZLDNN_ExtraField table with DotNetNuke data attributes; ItemID is generated on
 * insert and fetched rows are cached. Content and Type are free strings with no checks.
 */
using System;
using DotNetNuke.Common.Utilities;
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("ZLDNN_ExtraField")]
    [PrimaryKey("ItemID", AutoIncrement = true)]
    [Cacheable("DNNArticleExtraField_ItemID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class DNNArticle_CustomField
    {
        #region Private Members

        private Int32 _itemid;
        private String _content;
        private String _type;

        #endregion

        #region Public Properties

        /// <summary>
        /// Stays 0 on a new object; the database supplies it on insert.
        /// </summary>
        public Int32 ItemID
        {
            get { return _itemid; }
            set { _itemid = value; }
        }

        public String Content
        {
            get { return _content; }
            set { _content = value; }
        }

        public String Type
        {
            get { return _type; }
            set { _type = value; }
        }

        #endregion
    }
}
