#pragma warning disable 1591

namespace galdeno.Modules.ContentPro.Components
{
    using System;
    using System.Web.Caching;
    using DotNetNuke.Entities.Content;
    using DotNetNuke.Entities.Content.Common;
    using DotNetNuke.Security.Roles;
    using DotNetNuke.ComponentModel.DataAnnotations;
    using System.Dynamic;

    /// <summary>
    /// Represents a module entity item.
    /// </summary>
    [TableName("SunBlog_Comments")]
    [PrimaryKey("CommentID", AutoIncrement = true)]
    [Cacheable("SunBlog_BlogCommentID", CacheItemPriority.Normal, 20)]
    public class SunBlog_Comments
	{
		/// <summary>
		/// Gets or sets the Item ID.
		/// </summary>
		public int CommentID { get; set; }
        public int EntryID { get; set; }
        public int CreatedByUserID { get; set; }
        public string Comment { get; set; }
        public DateTime CreatedOnDate { get; set; }

        public string Title { get; set; }
		public string Email { get; set; }
		public string Website { get; set; }
		public bool Approved { get; set; }
		public string Author { get; set; }
        public int ParentID { get; set; }
        public string IP { get; set; }

        public int LastModifiedByUserID { get; set; }
		public DateTime LastModifiedOnDate { get; set; }
	}

    [TableName("SunBlog_Blogs")]
    [PrimaryKey("ModuleID", AutoIncrement = true)]
    [Cacheable("SunBlog_SettingModuleID", CacheItemPriority.Normal, 20)]
    public class SunBlog_Setting
    {
        public int BlogID { get; set; }
        /// <summary>
        /// BlogName and BlogDescription read the table's Title and Description columns under the
        /// names used in this code.
        /// </summary>
        [PetaPoco.Column("Title")]
        public String BlogName { get; set; }

		[PetaPoco.Column("Description")]
        public String BlogDescription { get; set; }
    }

    /// <summary>
    /// The primary key is EntryID; BlogID is the column behind PostID.
    /// </summary>
    [TableName("SunBlog_Entries")]
    [PrimaryKey("EntryID", AutoIncrement = true)]
    [Cacheable("SunBlog_SettingPostID", CacheItemPriority.Normal, 20)]
    public class SunBlog_Post
    {
        /// <summary>
        /// The property and column names match here, so this attribute only restates the default
        /// mapping.
        /// </summary>
        [PetaPoco.Column("EntryID")]
        public int  EntryID { get; set; }
        [PetaPoco.Column("BlogID")]
        public int PostID{ get; set; }
        [PetaPoco.Column("Title")]
        public string Title { get; set; }
        [PetaPoco.Column("Description")]
        public string Description { get; set; }
        /// <summary>
        /// The post body is stored in the Entry column and surfaces as Content.
        /// </summary>
        [PetaPoco.Column("Entry")]
        public string Content { get; set; }
        [PetaPoco.Column("Published")]
        public bool IsPublished { get; set; }
        
        /// <summary>
        /// The audit fields drop the Date and UserID endings of their column names; for example,
        /// CreatedOnDate is read as CreatedOn and CreatedByUserID as CreatedBy.
        /// </summary>
        [PetaPoco.Column("CreatedOnDate")]
        public DateTime CreatedOn { get; set; }


        [PetaPoco.Column("CreatedByUserID")]
        public int CreatedBy { get; set; }
        [PetaPoco.Column("LastModifiedOnDate")]
        public DateTime LastModifiedOn { get; set; }
        [PetaPoco.Column("LastModifiedByUserID")]
        public int LastModifiedBy { get; set; }
        [PetaPoco.Column("Slug")]
        public string Slug { get; set; }
        [PetaPoco.Column("Thumbnail")]
        public string Thumbnail { get; set; }

        [PetaPoco.Column("PublishedOnDate")]
        public DateTime PublishedOn { get; set; }
        /// <summary>
        /// These three properties carry no Column attribute, so they map to columns named exactly
        /// PermaLink, MetaDescription and MetaKeywords.
        /// </summary>
        public string PermaLink { get; set; }
        public string MetaDescription { get; set; }
        public string MetaKeywords { get; set; }
    }
}

#pragma warning restore 1591
