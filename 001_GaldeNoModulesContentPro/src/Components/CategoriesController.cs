/*
 * Reads and writes rows of the Categories table through the DotNetNuke DAL2 data layer. Rows with
 * IsTag 0 are categories and rows with IsTag 1 are tags. The class holds no state: each method
 * opens its own DataContext, gets a repository or runs a stored procedure, and disposes the
 * context before returning. Lookups are filtered by id, name, URL, parent, field set or IsPublic,
 * and they differ mainly in whether they limit the IsTag value. GetTotal is plain decimal
 * arithmetic and does not touch the database.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Collections.Generic;
using System.Linq;
using System.Web.Http;
using DotNetNuke.Data;


namespace galdeno.Modules.ContentPro.Components
{
	public class CategoriesController
	{
       /// <summary>
       /// Adds parts and service, then subtracts discount; for example 100 + 50 - 20 gives 130.
       /// Decimal arithmetic throws OverflowException if the result goes out of range.
       /// </summary>
       public decimal GetTotal(decimal parts, decimal service , decimal discount)
        {
            return parts + service - discount;
        }

       /// <summary>
       /// The repository's Insert writes the row; no duplicate check on CatName or CatUrl is made
       /// here.
       /// </summary>
       public void CreateCategory(Categories t)
       {
           using (IDataContext ctx = DataContext.Instance())
           {
               var rep = ctx.GetRepository<Categories>();
               rep.Insert(t);
           }
       }
       /// <summary>
       /// Loads the full row by primary key first, so the overload below can hand an entity object
       /// to the repository's Delete.
       /// </summary>
       public void DeleteCategories(int CatID)
       {
           Categories c = GetCategoriesd(CatID);
           DeleteCategories(c);
       }
       public void DeleteCategories(Categories t)
       {

           using (IDataContext ctx = DataContext.Instance())
           {
               var rep = ctx.GetRepository<Categories>();
               rep.Delete(t);
           }
       }
        /// <summary>
        /// Returns every row with IsTag 0, whatever its IsPublic value, in no set order.
        /// </summary>
        public IEnumerable<Categories> GetAllCategories()
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE IsTag = 0");
            }
        }

	 /// <summary>
	 /// GetById looks up the primary key with no IsTag filter, so it can return a tag as well as a
	 /// category.
	 /// </summary>
	 public Categories GetCategoriesd(int CatID)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.GetById(CatID);
            }
        }
	 public int Count()
	    {
	        using (IDataContext ctx = DataContext.Instance())
            {
                // Get() loads every row before counting in memory.
                return ctx.GetRepository<Categories>().Get().Count();
            }   
	    }
	 /// <summary>
	 /// Name match limited to IsTag 0; returns a sequence, so duplicate names all come back.
	 /// </summary>
	 public IEnumerable<Categories> GetCategoriesIDName(string CatName)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatName = @0 AND IsTag = 0", CatName);
            }
        }
        /// <summary>
        /// Same query as GetCategoriesName and GetCategories(int); the id is the key, so at most
        /// one row is expected.
        /// </summary>
        public IEnumerable<Categories> GetCategoriesID(int CatID)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatID = @0 AND IsTag = 0", CatID);
            }
        }
        /// <summary>
        /// Same filter as GetTagByName, but returns every match instead of a single row.
        /// </summary>
        public IEnumerable<Categories> GetTagIDName(string TagName)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatName = @0 AND IsTag = 1", TagName);
            }
        }
		/// <summary>
		/// No IsTag filter, so tags and categories that share the name both come back;
		/// GetCategoriestagIDName runs the same query.
		/// </summary>
		public IEnumerable<Categories> GetTagCategoriesIDName(string CatName)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatName = @0", CatName);
            }
        }
			/// <summary>
			/// CatOrTag is bound to the IsTag column, so true selects tags and false selects
			/// categories with the given CatUrl.
			/// </summary>
			public IEnumerable<Categories> GetTagsOrCategoriesByCatUrl(string CatName, bool CatOrTag)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatUrl = @0 AND IsTag = @1", CatName, CatOrTag);
            }
        }
	/// <summary>
	/// SingleOrDefault returns the default when nothing matches and throws
	/// InvalidOperationException if two tags share the name.
	/// </summary>
	public Categories GetCategoryByTagName(string CatName)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatName = @0 AND IsTag = 1", CatName).SingleOrDefault();
            }
        }
	/// <summary>
	/// Matches CatUrl across both categories and tags, so the URL must be unique over the whole
	/// table; a second match makes SingleOrDefault throw. GetTagCategoryByName runs the same query.
	/// </summary>
	public Categories GetCategoryTagByName(string CatUrl)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatUrl = @0", CatUrl).SingleOrDefault();
            }
        }	
		     /// <summary>
		     /// FirstOrDefault, unlike the tag lookups, tolerates duplicate category names and
		     /// returns whichever row the database yields first.
		     /// </summary>
		     public Categories GetCategoryByName(string CatName)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatName = @0 AND IsTag = 0", CatName).FirstOrDefault();
            }
        }
	        public IEnumerable<Categories> GetCategoriestagIDName(string CatName)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatName = @0", CatName);
            }
        }
		public Categories GetTagCategoryByName(string CatName)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatUrl = @0", CatName).SingleOrDefault();
            }
        }
		 public Categories GetTagByName(string CatName)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatName = @0 AND IsTag = 1", CatName).SingleOrDefault();
            }
        }
public IEnumerable<Categories> GetCategoriesName(int CatID)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatID = @0 AND IsTag = 0", CatID);
            }
        }
/// <summary>
/// Categories bound to one field set, at any parent level.
/// </summary>
public IEnumerable<Categories> GetCategoriesFSet(int FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE FieldSetID = @0 AND IsTag = 0", FieldSetID);
            }
        }
        /// <summary>
        /// Identical query to GetCategoriesChildFSet: direct children of ParentID within one field
        /// set.
        /// </summary>
        public IEnumerable<Categories> GetCategoriesParentFSet(int ParentID , int FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE ParentID = @0 AND FieldSetID = @1 AND IsTag = 0", ParentID , FieldSetID);
            }
        }
		
		 /// <summary>
		 /// The only child lookup ordered by CatName; GetCategoriesParentDist and
		 /// GetCategoriesChild use the same filter with no ordering.
		 /// </summary>
		 public IEnumerable<Categories> GetCategoriesParent(int ParentID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE ParentID = @0 AND IsTag = 0 ORDER BY CatName", ParentID);
            }
        }
		
		 /// <summary>
		 /// All tags sorted by CatName, including non-public ones.
		 /// </summary>
		 public IEnumerable<Categories> GetTags()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE IsTag = 1 ORDER BY CatName");
            }
        }
		public IEnumerable<Categories> GetCategoriesParentDist(int ParentID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE ParentID = @0 AND IsTag = 0", ParentID);
            }
        }
		public IEnumerable<Categories> GetCategoriesChildFSet(int ParentID, int FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE ParentID = @0 AND FieldSetID = @1 AND IsTag = 0", ParentID,FieldSetID);
            }
        }
        public IEnumerable<Categories> GetCategoriesChild(int ParentID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE ParentID = @0 AND IsTag = 0", ParentID);
            }
        }

		public IEnumerable<Categories> GetCategories(int CatID)
		{
			using(IDataContext ctx = DataContext.Instance())
			{
				var rep = ctx.GetRepository<Categories>();
				return rep.Find("WHERE CatID = @0 AND IsTag = 0", CatID);
			}
		}
		/// <summary>
		/// Returns every row, both tags and categories, with no filter.
		/// </summary>
		public IEnumerable<Categories> GetCategories()
		{
		    using (IDataContext ctx = DataContext.Instance())
		    {
		        var rep = ctx.GetRepository<Categories>();
		        return rep.Get();
		    }
		}
        /// <summary>
        /// Adds IsPublic = 1 to the category filter, so hidden categories are left out.
        /// </summary>
        public IEnumerable<Categories> GetOnlyCategories()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE IsTag = 0 AND IsPublic = 1");
            }
        }
        /// <summary>
        /// Public categories whose ParentID is 0; compare GetCategoriesParent(0), which also
        /// returns non-public ones and sorts them.
        /// </summary>
        public IEnumerable<Categories> GetOnlyParentCategories()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE IsTag = 0 AND ParentID = 0 AND IsPublic = 1");
            }
        }
/// <summary>
/// Unlike GetCategoriesd, this one checks IsTag 1, so a category id yields the default value
/// instead of a row.
/// </summary>
public Categories GetTagByID(int CatID)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatID = @0 AND IsTag = 1", CatID).FirstOrDefault();
            }
        }
/// <summary>
/// Category-only counterpart of GetTagByID; a tag id yields the default value.
/// </summary>
public Categories GetCategoryByID(int CatID)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.Find("WHERE CatID = @0 AND IsTag = 0", CatID).FirstOrDefault();
            }
        }

		/// <summary>
		/// Same primary-key lookup as GetCategoriesd, with no IsTag filter.
		/// </summary>
		public Categories GetCategoriesN(int CatID)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Categories>();
                return rep.GetById(CatID);
            }
        }

		/// <summary>
		/// The repository's Update writes the whole object, so t should be a loaded row with its
		/// CatID set.
		/// </summary>
		public void UpdateCategories(Categories t)
		{

			using (IDataContext ctx = DataContext.Instance())
			{
				var rep = ctx.GetRepository<Categories>();
				rep.Update(t);
			}
		}

/// <summary>
/// Calls the ContentPro_CategoryTree stored procedure, without parameters, and maps the rows onto
/// Categories. The name gets the DNN database owner and object qualifier as a prefix; with owner
/// "dbo." and qualifier "dnn_" it becomes "dbo.dnn_ContentPro_CategoryTree".
/// </summary>
public IEnumerable<Categories> CategoryTree()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                return ctx.ExecuteQuery<Categories>(System.Data.CommandType.StoredProcedure, DotNetNuke.Data.DataProvider.Instance().DatabaseOwner + DotNetNuke.Data.DataProvider.Instance().ObjectQualifier + "ContentPro_CategoryTree");

            }
        }

    public IEnumerable<CategoriesTree> CategoryTreeDash(int IsPublic)
        {
           
            using (IDataContext ctx = DataContext.Instance())
            {
                

        // A SqlClient parameter is built by hand with its name and SqlDbType, so the stored
        // procedure receives a named @IsPublic argument and not a positional @0 value.
        System.Data.SqlClient.SqlParameter IsPublicParam = new System.Data.SqlClient.SqlParameter();
        IsPublicParam.SqlDbType = System.Data.SqlDbType.Int;
        IsPublicParam.SqlValue = IsPublic;
        IsPublicParam.ParameterName = "@IsPublic";
            

                return ctx.ExecuteQuery<CategoriesTree>(System.Data.CommandType.StoredProcedure, DotNetNuke.Data.DataProvider.Instance().DatabaseOwner + DotNetNuke.Data.DataProvider.Instance().ObjectQualifier + "ContentPro_CategoryTree", IsPublicParam);

            }
        }

	}
}
