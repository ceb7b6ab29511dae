/*
 * Maps rows of ZLDNN_DNNArticleExtraFieldValue with DotNetNuke data attributes, keyed by a
 * database-generated ID and cached per row. Each row pairs a DNNArticleID and an ExtraFieldID with
 * a FieldValue string.
 */
using System;
using DotNetNuke.Common.Utilities;
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("ZLDNN_DNNArticleExtraFieldValue")]
    [PrimaryKey("ID", AutoIncrement = true)]
    [Cacheable("DNNArticleExtraValue_ItemID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class DNNArticle_CustomValue
    {
        #region Private Members

        private Int32 _id;
        private Int32 _dnnarticleid;
        private Int32 _extrafieldid;
        private String _fieldvalue;

        #endregion

        #region Public Properties

        /// <summary>
        /// Supplied by the database on insert.
        /// </summary>
        public Int32 ID
        {
            get { return _id; }
            set { _id = value; }
        }

        public Int32 DNNArticleID
        {
            get { return _dnnarticleid; }
            set { _dnnarticleid = value; }
        }

        public Int32 ExtraFieldID
        {
            get { return _extrafieldid; }
            set { _extrafieldid = value; }
        }

        /// <summary>
        /// Stored as a string whatever it holds; no conversion happens here.
        /// </summary>
        public String FieldValue
        {
            get { return _fieldvalue; }
            set { _fieldvalue = value; }
        }

        #endregion
    }
}
