/*
 * Maps blog, content and view-configuration tables to plain classes for the DotNetNuke data layer
 * and PetaPoco, and provides two controllers that read and write the view tables. Each entity
 * class names its table, key column and cache entry through attributes, and where a property name
 * differs from its column, a PetaPoco Column attribute gives the column. Apart from
 * DeleteViewSetting(int), which chains two of them, each controller method opens its own
 * DataContext in a using block, takes a typed repository from it and runs one insert, update,
 * delete or query. No connection or state is shared between calls. GetViewSettingByViewName and
 * GetCategoriesByView finish their work in memory after the context is closed.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using DotNetNuke.ComponentModel.DataAnnotations;
using PetaPoco;
using System.Collections;
using DotNetNuke.Data;
using DotNetNuke.Common.Utilities;
using System.ComponentModel;
using System.Dynamic;
using System.Data;

namespace galdeno.Modules.ContentPro.Components
{
    #region SunBlog_CategoryEntry
    /// <summary>
    /// Rows pair a category with an entry. The Cacheable attribute gives the cache key, Normal
    /// priority and a timeout of 20 for this type in the DotNetNuke data layer, and the other
    /// entity classes follow the same pattern with their own keys.
    /// </summary>
    [TableName("SunBlog_CategoryEntry")]
    [PrimaryKey("ID", "PostCategoryID", AutoIncrement = true)]
    [Cacheable("SunBlog_SettingPostCategoryID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class SunBlog_PostCategory
    {
        /// <summary>
        /// The key property is PostCategoryID but the column is ID; the PrimaryKey attribute names
        /// both.
        /// </summary>
        [PetaPoco.Column("ID")]
        public int PostCategoryID { get; set; }

        [PetaPoco.Column("CategoryID")]
        public int CategoryID { get; set; }

        /// <summary>
        /// The property is PostID but the table column is EntryID, so SQL filters passed to Find
        /// for this type must use EntryID.
        /// </summary>
        [PetaPoco.Column("EntryID")]
        public int PostID { get; set; }
    }
    #endregion

    #region SunBlog_Category
    [TableName("SunBlog_Categories")]
    [PrimaryKey("CategoryID", AutoIncrement = true)]
    [Cacheable("SunBlog_BlogCategoryID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class SunBlog_Category
    {
        [PetaPoco.Column("CategoryID")]
        public int CategoryID { get; set; }

        /// <summary>
        /// Name is read from and written to the Title column, so SQL for this table must use Title.
        /// </summary>
        [PetaPoco.Column("Title")]
        public string Name { get; set; }

    }
    #endregion

    #region LiveBlog_Post
    /// <summary>
    /// LiveBlog classes carry no Column attributes, so each property maps to a column of the same
    /// name, and renaming a property changes the column it binds to.
    /// </summary>
    [TableName("LiveBlog_Post")]
    [PrimaryKey("PostID", AutoIncrement = true)]
    [Cacheable("LiveBlog_SettingPostID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class LiveBlog_Post
    {
        public int PostID { get; set; }
        public string Description { get; set; }
        public string Content { get; set; }
        public bool IsPublished { get; set; }
        public DateTime PublishedOn { get; set; }
        public int PortalID { get; set; }
        public DateTime CreatedOn { get; set; }
        public int CreatedBy { get; set; }
        public int ModuleID { get; set; }
        public string Title { get; set; }
        public string Slug { get; set; }
        public string Thumbnail { get; set; }
        public bool IsDeleted { get; set; }
        public DateTime UpdatedOn { get; set; }
    }
    #endregion

    #region LiveBlog_Category
    [TableName("LiveBlog_Category")]
    [PrimaryKey("CategoryID", AutoIncrement = true)]
    [Cacheable("LiveBlog_SettingCategoryID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class LiveBlog_Category
    {
        public int CategoryID { get; set; }
        public string Name { get; set; }
        public int ParentID { get; set; }
    }
    #endregion

    #region LiveBlog_PostCategory
    /// <summary>
    /// Each row links one post to one category and is keyed by its own auto-increment
    /// PostCategoryID rather than by the pair.
    /// </summary>
    [TableName("LiveBlog_PostCategory")]
    [PrimaryKey("PostCategoryID", AutoIncrement = true)]
    [Cacheable("LiveBlog_SettingPostCategoryID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class LiveBlog_PostCategory
    {
        public int PostCategoryID { get; set; }
        public int PostID { get; set; }
        public int CategoryID { get; set; }
    }
    #endregion

    #region LiveBlog_Setting
    /// <summary>
    /// AutoIncrement is false, so the caller must set ModuleID before inserting, and the module ID
    /// itself serves as the key.
    /// </summary>
    [TableName("LiveBlog_Setting")]
    [PrimaryKey("ModuleID", AutoIncrement = false)]
    [Cacheable("LiveBlog_SettingModuleID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class LiveBlog_Setting
    {
        public int ModuleID { get; set; }
        public string BlogName { get; set; }
        public string BlogDescription { get; set; }
    }
    #endregion

    #region ContentPro_Content
    /// <summary>
    /// The class is ContentData but the table is ContentPro_Content, and its properties map by
    /// name.
    /// </summary>
    [TableName("ContentPro_Content")]
    [PrimaryKey("ContentID", AutoIncrement = true)]
    [Cacheable("ContentPro_ContentId", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class ContentData
    {
        public int ContentID { get; set; }
        public string ContentXML { get; set; }
        public int Active { get; set; }
        /// <summary>
        /// StartDT and EndDT are nullable, so a content row may carry no start or no end date,
        /// while CreatedDT and LastModifiedDT always hold a value.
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
        public string RedirectURL { get; set; }
        public string CanonicalURL { get; set; }
    }
    #endregion

    #region SunBlog_Tags
    [TableName("SunBlog_Tags")]
    [PrimaryKey("ID", AutoIncrement = true)]
    [Cacheable("SunBlog_SettingTagID", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class SunBlog_Tag
    {
        /// <summary>
        /// ID has no Column attribute and maps by its name, while EntryID and Tag name their
        /// columns explicitly.
        /// </summary>
        public int ID { get; set; }

        [PetaPoco.Column("EntryID")]
        public int EntryID { get; set; }

        [PetaPoco.Column("Tag")]
        public string Tag { get; set; }


    }
    #endregion

    #region ViewSettingController

    /// <summary>
    /// Each method opens and disposes its own DataContext, so calls are independent and none holds
    /// a connection between calls.
    /// </summary>
    public class ViewSettingController
    {

        public void CreateViewSetting(ViewSetting t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewSetting>();
                rep.Insert(t);
            }
        }	

        public void DeleteViewSetting(int ViewSettingID)
        {
            // Loads the row first because the Delete overload below takes an entity, not a key.
            // The lookup and the delete run in two separate contexts.
            ViewSetting t = this.GetViewSettingdel(ViewSettingID);
            this.DeleteViewSetting(t);
        }

        public void DeleteViewSetting(ViewSetting t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewSetting>();
                rep.Delete(t);
            }
        }

        public ViewSetting GetViewSettingdel(int ViewSettingID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewSetting>();
                // Looks the row up by its primary key, ViewSettingID.
                return rep.GetById<int>(ViewSettingID);
            }
        }

        public IEnumerable<ViewSetting> GetViewSetting(int ViewSettingID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewSetting>();
                // Filters on the primary key column, so the sequence holds at most one row.
                return rep.Find("WHERE ViewSettingID = @0",  ViewSettingID );
            }

        }

        public IEnumerable<ViewSetting> GetViewSettingByView(int ViewID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewSetting>();
                // Returns every setting row of one view, for callers that read all of its Setting
                // and Value pairs at once.
                return rep.Find("WHERE ViewID = @0", ViewID);
            }

        }

        public ViewSetting GetViewSettingByViewName(int ViewID, string Setting)
        {
            IEnumerable<ViewSetting> matches;
            // Starting from a new ViewSetting means a missing setting yields an object with
            // ViewSettingID 0 and null Setting and Value rather than null.
            ViewSetting viewSetting = new ViewSetting();
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewSetting>();
                matches = rep.Find("WHERE ViewID = @0 AND Setting = @1", ViewID, Setting);
            }
            
            // The loop keeps the last match. If rows with IDs 4 and 9 both match the ViewID and
            // Setting, whichever the query yields last is returned. The enumeration runs after the
            // context has been disposed.
            foreach(ViewSetting n in matches)
            {
                viewSetting = n;
            }
            return viewSetting;

        }
		
		public IEnumerable<ViewSetting> GetViewSetting()
		{
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewSetting>();
                return rep.Find("");
            }
		}

        public IEnumerable<Views> GetView()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                // Reads through the repository for Views rather than ViewSetting.
                var rep = ctx.GetRepository<Views>();
                return rep.Get();
            }
        }

        public void UpdateViewSetting(ViewSetting t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewSetting>();
                // Update writes all mapped columns of t to the row with its ViewSettingID, so t
                // should be fully populated, for example by loading it first.
                rep.Update(t);
            }
        }
    }
    #endregion

    #region ContentPro_ViewSettings
    [TableName("ContentPro_ViewSettings")]
    [PrimaryKey("ViewSettingID", AutoIncrement = true)]
    [Cacheable("ContentPro_ViewSettings", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class ViewSetting
    {
        /// <summary>
        /// Each row holds one named Setting with its Value under a ViewID, and
        /// GetViewSettingByViewName looks rows up by that pair.
        /// </summary>
        public int ViewSettingID { get; set; }
        public string Setting { get; set; }
        public string Value { get; set; }
        public int ViewID { get; set; }
    }
    #endregion

    #region ContentPro_ViewCategories Controller
    /// <summary>
    /// Manages the rows linking a view to categories, with one DataContext per call as in
    /// ViewSettingController.
    /// </summary>
    public class ViewCategoriesController
    {

        public void CreateViewCategory(ViewCategories t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewCategories>();
                rep.Insert(t);
            }
        }	

        public void DeleteViewCategory(ViewCategories t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewCategories>();
                rep.Delete(t);
            }
        }

        public void DeleteViewCategories(int ViewID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewCategories>();
                // Removes every category row of the view in one delete, whereas DeleteViewCategory
                // removes a single entity.
                rep.Delete("WHERE ViewID = @0", ViewID);
            }
        }

        public IEnumerable<ViewCategories> GetViewCategories(int ViewID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewCategories>();
                return rep.Find("WHERE ViewID = @0", ViewID);
            }

        }

        public IEnumerable<ViewCategories> GetViewCategoriesByCategoryID(int CatID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewCategories>();
                // Filters on CatID, the reverse lookup that returns every view row that includes a
                // given category.
                return rep.Find("WHERE CatID = @0", CatID);
            }

        }
		
		public IEnumerable<ViewCategories> GetViewCategory()
		{
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewCategories>();
                return rep.Get();
            }
		}

        /// <summary>
        /// Copies the view's category IDs into a one-column DataTable named ContentProCategoryList.
        /// For example, rows with CatID 3, 3 and 8 give three table rows, with duplicates kept. A
        /// view with no rows gives a table that has the CatID column and no rows.
        /// </summary>
        public DataTable GetCategoriesByView(int ViewID)
        {
            IEnumerable<ViewCategories> linq;

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ViewCategories>();
                // Rows are queried inside the context and copied into the table after the context
                // is disposed.
                linq = rep.Find("WHERE ViewID = @0", ViewID);
            }

            DataTable dt = new DataTable("ContentProCategoryList");
            dt.Columns.Add("CatID", typeof(int));
            foreach(ViewCategories r in linq) {
                dt.Rows.Add(r.CatID);
            }
            return dt;
        }
    }
    #endregion

    #region ContentPro_ViewCategories

    [TableName("ContentPro_ViewCategories")]
    [PrimaryKey("ID", AutoIncrement = true)]
    [Cacheable("ContentPro_ViewCategories", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class ViewCategories
    {
        public int ID { get; set; }
        public int ViewID { get; set; }
        public int CatID { get; set; }
        public bool IsAll { get; set; }
    }
    #endregion

}
