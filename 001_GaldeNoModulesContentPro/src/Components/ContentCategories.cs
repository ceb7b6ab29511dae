/*
 * Maps rows of the ContentPro_ContentCategories table, where each row links one content item to
 * one category or tag. The controller's methods each open a DNN data context, make one repository
 * call on that table, and dispose the context before returning. Lookups filter by ContentID or
 * CatID, or fetch a row by its primary key. GetCategoriesByContent copies the CatID values of one
 * content item into a one-column DataTable. The delete-by-ID overload first loads the row by key
 * and then hands it to the entity overload.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Xml.Schema;
using System.Xml.Serialization;

using DotNetNuke;
using DotNetNuke.Data;
using DotNetNuke.Framework;

using DotNetNuke.ComponentModel.DataAnnotations;
namespace galdeno.Modules.ContentPro.Components
{
    /// <summary>
    /// The attributes bind the entity to its table and mark ContentCategoriesID as the
    /// auto-incremented key. They also let the repository cache results under the table's name with
    /// a cache timeout of 20.
    /// </summary>
    [TableName("ContentPro_ContentCategories")]
    [PrimaryKey("ContentCategoriesID", AutoIncrement = true)]
    [Cacheable("ContentPro_ContentCategories", System.Web.Caching.CacheItemPriority.Default, 20)]
    public class ContentCategories
    {
        #region Db

        public int ContentCategoriesID { get; set; }
        public int ContentID { get; set; }
        /// <summary>
        /// CatID may name either a tag or a category; Helper.GetTagsList tries the tag lookup first
        /// and falls back to the category lookup.
        /// </summary>
        public int CatID { get; set; }
        #endregion
    }

    public class ContentCategoriesController
    {
        #region Database CRUD

        public void CreateContentCategory(ContentCategories t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentCategories>();
                rep.Insert(t);
            }
        }
        /// <summary>
        /// Deletes the associate tag by TagID.
        /// </summary>
        /// <param name="TagID">The tag ID.</param>
        public void DeleteContentCategory(int TagID)
        {
            // GetTagsdel is a primary-key lookup on ContentCategoriesID, so TagID here is the link
            // row's own key, not a CatID.
            ContentCategories x = GetTagsdel(TagID);
            DeleteContentCategory(x);
        }
        /// <summary>
        /// Deletes the associate tag.
        /// </summary>
        /// <param name="t">The t.</param>
        public void DeleteContentCategory(ContentCategories t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentCategories>();
                rep.Delete(t);
            }
        }
        /// <summary>
        /// Gets the content category.
        /// </summary>
        /// <param name="ContentID">The content ID.</param>
        /// <returns></returns>
        public IEnumerable<ContentCategories> GetContentCategory(int ContentID)
        {
            IEnumerable<ContentCategories> x;
            using (IDataContext ctx = DataContext.Instance())
            {
                IRepository<ContentCategories> rep = ctx.GetRepository<ContentCategories>();
                // Find appends the WHERE fragment and binds @0 to ContentID as a parameter. It
                // returns every link row for that content item, or an empty sequence when there
                // are none.
                x = rep.Find("WHERE ContentID = @0", ContentID);
            }
            return x;
        }

        /// <summary>
        /// Counts the specified art ID.
        /// </summary>
        /// <param name="ArtID">The art ID.</param>
        /// <returns></returns>
        public int Count(int ArtID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                // Runs the same ContentID query as GetContentCategory(int) and returns the number
                // of link rows for that content item.
                return ((IList<ContentCategories>)ctx.GetRepository<ContentCategories>().Find("WHERE ContentID = @0", ArtID)).Count;
            }
        }
        /// <summary>
        /// Gets the content category del.
        /// </summary>
        /// <param name="ArtID">The art ID.</param>
        /// <returns></returns>
        public IEnumerable<ContentCategories> GetContentCategoryDel(int ArtID)
        {
            IEnumerable<ContentCategories> x;
            using (IDataContext ctx = DataContext.Instance())
            {
                // Same query as GetContentCategory(int): all link rows for the given ContentID.
                x = ctx.GetRepository<ContentCategories>().Find("WHERE ContentID = @0", ArtID);
            }
            return x;
        }
        /// <summary>
        /// Gets the content category ID.
        /// </summary>
        /// <param name="CatID">The cat ID.</param>
        /// <returns></returns>
        public IEnumerable<ContentCategories> GetContentCategoryID(int CatID)
        {
            IEnumerable<ContentCategories> x;
            using (IDataContext ctx = DataContext.Instance())
            {
                // Reverse lookup that returns every link row, and so every content item, attached
                // to the given CatID.
                x = ctx.GetRepository<ContentCategories>().Find("WHERE CatID = @0", CatID);
            }
            return x;
        }
        /// <summary>
        /// Gets the content category.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<ContentCategories> GetContentCategory()
        {
            IEnumerable<ContentCategories> x;
            using (IDataContext ctx = DataContext.Instance())
            {
                // Get with no filter returns every row in the table.
                x = ctx.GetRepository<ContentCategories>().Get();
            }
            return x;
        }
        /// <summary>
        /// Gets the contentcategoryd.
        /// </summary>
        /// <param name="ArtID">The art ID.</param>
        /// <returns></returns>
        public ContentCategories GetContentCategoryd(int ArtID)
        {
            ContentCategories x;
            using (IDataContext ctx = DataContext.Instance())
            {
                // GetById matches ContentCategoriesID, so ArtID must be a link row key, not a
                // ContentID.
                x = ctx.GetRepository<ContentCategories>().GetById(ArtID);
            }
            return x;
        }
        /// <summary>
        /// Gets the tags delete.
        /// </summary>
        /// <param name="TagID">The tag ID.</param>
        /// <returns></returns>
        public ContentCategories GetTagsdel(int TagID)
        {
            ContentCategories x;
            using (IDataContext ctx = DataContext.Instance())
            {
                x = ctx.GetRepository<ContentCategories>().GetById(TagID);
            }
            return x;
        }
        /// <summary>
        /// Gets the categories by content.
        /// </summary>
        /// <param name="ContentID">The content ID.</param>
        /// <returns></returns>
        public DataTable GetCategoriesByContent(int ContentID)
        {
            IEnumerable<ContentCategories> contentlist;
            DataTable dt;
            using (IDataContext ctx = DataContext.Instance())
            {
                contentlist = ctx.GetRepository<ContentCategories>().Find("WHERE ContentID = @0", ContentID);
                // The result has one Int32 column named CatID with one row per link. For example,
                // content linked to categories 4 and 9 gives two rows, 4 and 9.
                // Helper.GetListOfArticles builds a table of the same shape to pass a category to
                // GetContentByCategorySortSP.
                dt = new DataTable("ContentProCategoryList");
                dt.Columns.Add("CatID", typeof(Int32));
                foreach (ContentCategories a in contentlist)
                    dt.Rows.Add(a.CatID);
            }
            return dt;
        }
        #endregion

    }
}
