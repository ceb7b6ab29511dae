/*
 * Maps one comment row of the ZLDNN_DNNArticleComment table through DotNetNuke data attributes,
 * with CommentID as the database-generated key and fetched rows cached under their own key. Each
 * property is a plain get/set over its own private field, so no value is checked or defaulted
 * beyond C#'s defaults: 0 for numbers, false for flags, null for strings and DateTime.MinValue for
 * the two dates.
 */
using System;
using DotNetNuke.Common.Utilities;
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("ZLDNN_DNNArticleComment")]
    [PrimaryKey("CommentID", AutoIncrement = true)]
    [Cacheable("DNNArticleComment_ItemID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class DNNArticle_Comment
    {
        #region Private Members

        /// <summary>
        /// Supplied by the database on insert because AutoIncrement is set, so it stays 0 on a new
        /// comment.
        /// </summary>
        private Int32 _commentid;
        private Int32 _dnnarticleid;
        private Int32 _createdbyuserid;
        private DateTime _createddate;
        private String _createdbyuser;
        private String _createduserip;
        private String _title;
        private String _comment;
        private String _email;
        private String _website;
        private Int32 _parentcommentid;
        private Int32 _level;
        private Boolean _isdelete;
        private Boolean _islocked;
        private DateTime _updatedate;

        #endregion

        #region Public Properties

        public Int32 CommentID
        {
            get { return _commentid; }
            set { _commentid = value; }
        }

        public Int32 DNNArticleID
        {
            get { return _dnnarticleid; }
            set { _dnnarticleid = value; }
        }

        public Int32 CreatedByUserID
        {
            get { return _createdbyuserid; }
            set { _createdbyuserid = value; }
        }

        /// <summary>
        /// Non-nullable, so an unset created date reads as DateTime.MinValue rather than null.
        /// </summary>
        public DateTime CreatedDate
        {
            get { return _createddate; }
            set { _createddate = value; }
        }

        public String CreatedByUser
        {
            get { return _createdbyuser; }
            set { _createdbyuser = value; }
        }

        public String CreatedUserIP
        {
            get { return _createduserip; }
            set { _createduserip = value; }
        }

        public String Title
        {
            get { return _title; }
            set { _title = value; }
        }

        public String Comment
        {
            get { return _comment; }
            set { _comment = value; }
        }

        public String Email
        {
            get { return _email; }
            set { _email = value; }
        }

        public String Website
        {
            get { return _website; }
            set { _website = value; }
        }

        /// <summary>
        /// Stored exactly as given; nothing in this class links it to another comment or checks it
        /// against Level.
        /// </summary>
        public Int32 ParentCommentID
        {
            get { return _parentcommentid; }
            set { _parentcommentid = value; }
        }

        public Int32 Level
        {
            get { return _level; }
            set { _level = value; }
        }

        /// <summary>
        /// IsDelete and IsLocked are plain flags; nothing in this class acts on them.
        /// </summary>
        public Boolean IsDelete
        {
            get { return _isdelete; }
            set { _isdelete = value; }
        }

        public Boolean IsLocked
        {
            get { return _islocked; }
            set { _islocked = value; }
        }

        /// <summary>
        /// Non-nullable like CreatedDate, so an unset update date also reads as DateTime.MinValue.
        /// </summary>
        public DateTime UpdateDate
        {
            get { return _updatedate; }
            set { _updatedate = value; }
        }

        #endregion
    }
}
