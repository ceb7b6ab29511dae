/*
 * Reads and writes comments through the DNN data layer. Each method opens its own IDataContext in
 * a using block, so no connection or state is shared between calls. Simple reads and writes use
 * the typed Comments repository, and filtered lookups pass SQL conditions with @0-style positional
 * arguments. The filter and per-content listings call stored procedures whose names get the
 * install's database owner and object qualifier prepended. The int-based DeleteComments loads the
 * row first and then hands it to the entity overload.
 */
using System.Collections.Generic;
using System.Linq;
using System.Data;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Data;
using System.Data.SqlClient;
namespace galdeno.Modules.ContentPro.Components
{
    public class CommentsController
    {


        /// <summary>
        /// Inserts the comment; the primary key attribute marks CommentID as auto-increment, so the
        /// database assigns its value.
        /// </summary>
        public void CreateComments(Comments t)
        {

            using (IDataContext ctx = DataContext.Instance())
            {

                var rep= ctx.GetRepository<Comments>();
                rep.Insert(t);
            }
        }

        /// <summary>
        /// Two steps: GetCommentsd fetches the row by primary key, then the entity overload deletes
        /// whatever that lookup returned.
        /// </summary>
        public void DeleteComments(int CommentsID) {

            var c = GetCommentsd(CommentsID);
            DeleteComments(c);
        }

      
        /// <summary>
        /// Removes the row itself, unlike the IsDeleted flag, which only an UpdateComments call
        /// would persist.
        /// </summary>
        public void DeleteComments(Comments t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Comments>();
                rep.Delete(t);
            }

        }



        public IEnumerable<Comments> GetAllComments()
        {
           
            using (IDataContext ctx = DataContext.Instance())
            {
          
                var rep = ctx.GetRepository<Comments>();

                return rep.Get()  ;
            }
        }


        public IEnumerable<Comments> GetFilterComments(int FSetID, int SearchFilter, string Text)
        {

            using (IDataContext ctx = DataContext.Instance())
            {
                SqlParameter p1 = new SqlParameter();
                p1.SqlDbType = SqlDbType.Int;
                p1.SqlValue = FSetID;
                p1.ParameterName = "@FieldSetID";

                SqlParameter p2 = new SqlParameter();
                p2.SqlDbType = SqlDbType.Int;
                p2.SqlValue = SearchFilter;
                p2.ParameterName = "@Filter";

                SqlParameter p3 = new SqlParameter();
                p3.SqlDbType = SqlDbType.NVarChar;
                p3.SqlValue = Text;
                p3.ParameterName = "@Text";

                IEnumerable<Comments> comments = ctx.ExecuteQuery<Comments>(CommandType.StoredProcedure,
                              DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_GetFilterComments",
                              p1, p2, p3);
                return comments;
            }


        }

        public IEnumerable<Comments> GetAllCommentsOrderedByDate()
        {
           

            using (IDataContext ctx = DataContext.Instance())
            {

                var rep = ctx.GetRepository<Comments>();

                // An empty condition selects every row. Sorting then happens in memory, oldest
                // LastModifiedOnDate first. ToList materialises the sorted result before the
                // context is disposed.
                return rep.Find("").OrderBy(x => x.LastModifiedOnDate).ToList();
            }

        }

        public IEnumerable<Comments> GetAllCommentsOrderedByDateNotDeleted()
        {
     
            using (IDataContext ctx = DataContext.Instance())
            {

                var rep = ctx.GetRepository<Comments>();

                // IsDeleted = 0 keeps only rows that are not soft-deleted; ordering is ascending
                // by last modification and is done in memory after the query.
                return rep.Find("WHERE IsDeleted = 0").OrderBy(x => x.LastModifiedOnDate).ToList();
            }

        }

        /// <summary>
        /// Primary key lookup; the int overload of DeleteComments relies on it.
        /// </summary>
        public Comments GetCommentsd(int CommentsID)
        {
           
            using (IDataContext ctx = DataContext.Instance())
            {
          
                var rep = ctx.GetRepository<Comments>();

                return rep.GetById(CommentsID);
            }
        }

        /// <summary>
        /// Counts rows of the ContentData repository by loading every row and counting them in
        /// memory.
        /// </summary>
        public int Count()
        {

            using (IDataContext ctx = DataContext.Instance())
            {

                var rep = ctx.GetRepository<ContentData>();

                return rep.Get().Count();
            }
        }



      

        public IEnumerable<Comments> GetCommentsName(int CommentsID)
        {
           
            using (IDataContext ctx = DataContext.Instance())
            {
          
                var rep = ctx.GetRepository<Comments>();

                return rep.Find("WHERE CommentsID = @0",CommentsID);
            }
        }


        /// <summary>
        /// Returns every comment for one content item, top-level comments and replies alike, with
        /// no ORDER BY applied.
        /// </summary>
        public IEnumerable<Comments> GetCommentsByContent(int ContentID)
        {

            using (IDataContext ctx = DataContext.Instance())
            {

                var rep = ctx.GetRepository<Comments>();

                return rep.Find("WHERE ContentID = @0", ContentID);
            }

        }

        /// <summary>
        /// Returns only direct replies: rows of the given content whose ParentID equals the given
        /// parent. A nested thread therefore takes one call per level.
        /// </summary>
        public IEnumerable<Comments> GetRepliesByParent(int ContentID, int ParentID)
        {

            using (IDataContext ctx = DataContext.Instance())
            {

                var rep = ctx.GetRepository<Comments>();

                return rep.Find("WHERE ContentID = @0 AND ParentID = @1", ContentID,ParentID);
            }

        }

        public int CountCommentsForContent(int ContentID) {
            using (IDataContext ctx = DataContext.Instance())
            {

               // Builds the table name from the owner and qualifier prefixes and counts matching
               // rows with ExecuteScalar; for a content item with no comments, COUNT yields 0.
               int count =  ctx.ExecuteScalar<int>(CommandType.Text, "select count(Contentid) from " + DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_Comments WHERE ContentID = @0",ContentID, null);
               return count;
            }
        }


        public IEnumerable<Comments> GetCommentsParent(int ContentID)
        {

            using (IDataContext ctx = DataContext.Instance())
            {

                // Calls the per-content comments procedure with ContentID as its only positional
                // argument; the procedure's columns must match the Comments properties to be
                // mapped.
                var rep = ctx.ExecuteQuery<Comments>(CommandType.StoredProcedure ,
                    DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_GetCommentsForContent",ContentID);

                return rep;
            }

        }






        public IEnumerable<Comments> GetCommentsID(int CommentsID)
        {
           
            using (IDataContext ctx = DataContext.Instance())
            {
          
                var rep = ctx.GetRepository<Comments>();

                return rep.Find("WHERE CatID = @0",CommentsID);
            }
        }


        /// <summary>
        /// Performs the same primary key lookup as GetCommentsd.
        /// </summary>
        public Comments GetCommentsN(int CommentsID)
        {
           
            using (IDataContext ctx = DataContext.Instance())
            {
          
                var rep = ctx.GetRepository<Comments>();

                return rep.GetById(CommentsID);
            }
        }


      

        /// <summary>
        /// Writes every mapped column of t to the row with the same CommentID, so t should be
        /// loaded first to avoid overwriting fields with defaults.
        /// </summary>
        public void UpdateComments(Comments t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Comments>();
                rep.Update(t);
            }
        }

    }
}
