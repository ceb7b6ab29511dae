/*
 * Maps rows of the ZLDNN_DNNArticleCategory table through DotNetNuke's data attributes. TableName
 * names the table, PrimaryKey marks ItemID as generated by the database on insert, and Cacheable
 * caches fetched rows under the given key with normal priority and a timeout of 20. Each property
 * simply wraps its own private field, with no checks or defaults beyond those of C#.
 */
using System;
using DotNetNuke.Common.Utilities;
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("ZLDNN_DNNArticleCategory")]
    [PrimaryKey("ItemID", AutoIncrement = true)]
    [Cacheable("DNNArticleCategory_ItemID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class DNNArticle_Category
    {
        #region Private Members

        private Int32 _itemid;
        private String _imagepath;
        private String _title;
        private String _description;
        private Int32 _vieworder;
        private Int32 _createdbyuser;
        private DateTime _createddate;
        private Int32 _parentid;
        private Int32 _level;

        #endregion

        #region Public Properties

        /// <summary>
        /// Because AutoIncrement is set, the database supplies this value on insert, so it stays 0
        /// on a new object.
        /// </summary>
        public Int32 ItemID
        {
            get { return _itemid; }
            set { _itemid = value; }
        }

        public String ImagePath
        {
            get { return _imagepath; }
            set { _imagepath = value; }
        }

        public String Title
        {
            get { return _title; }
            set { _title = value; }
        }

        public String Description
        {
            get { return _description; }
            set { _description = value; }
        }

        public Int32 ViewOrder
        {
            get { return _vieworder; }
            set { _vieworder = value; }
        }

        public Int32 CreatedByUser
        {
            get { return _createdbyuser; }
            set { _createdbyuser = value; }
        }

        public DateTime CreatedDate
        {
            get { return _createddate; }
            set { _createddate = value; }
        }

        public Int32 ParentID
        {
            get { return _parentid; }
            set { _parentid = value; }
        }

        public Int32 Level
        {
            get { return _level; }
            set { _level = value; }
        }

        #endregion
    }
}
