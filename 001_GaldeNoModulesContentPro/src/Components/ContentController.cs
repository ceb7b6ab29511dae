/*
 * Reads and writes article rows (ContentData) and their versions (Version) through the DNN DAL2
 * data context. Each method opens its own IDataContext, gets a repository or runs a stored
 * procedure, and disposes the context when it returns, so no state is shared between calls and
 * they can run in any order. Simple lookups pass a WHERE clause with @0-style parameters to the
 * repository. Sorted, grouped, category and date listings hand off to stored procedures, most
 * named with the provider's database owner and object qualifier as a prefix, and map sort codes -1
 * to -4 onto built-in columns. Field-schema changes go through stored procedures too and return
 * null when anything throws.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.Caching;

using DotNetNuke.Common.Utilities;
using DotNetNuke.ComponentModel.DataAnnotations;
using DotNetNuke.Data;
using DotNetNuke.Services.Authentication;

namespace galdeno.Modules.ContentPro.Components
{
    /// <summary>
    /// Has no fields, so any instance behaves like any other and one can be created per call.
    /// </summary>
    public class ContentController
    {
        /// <summary>
        /// Inserts the entity as a new ContentData row in a context that is disposed straight
        /// after.
        /// </summary>
        public void CreateArticles(ContentData t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                rep.Insert(t);
            }
        }
        /// <summary>
        /// Loads the row by primary key with GetArticlesd and passes the result to the entity
        /// overload; when no row has this key, that result is passed on unchecked.
        /// </summary>
        public void DeleteArticles(int ArtID)
        {
            var t = GetArticlesd(ArtID);
            DeleteArticles(t);
        }

        /// <summary>
        /// Deletes the row that matches the entity's primary key; other property values are not
        /// used to find it.
        /// </summary>
        public void DeleteArticles(ContentData t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                rep.Delete(t);
            }
        }

        /// <summary>
        /// Inserts one Version row in its own short-lived context.
        /// </summary>
        public void CreateVersion(Version t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Version>();
                rep.Insert(t);
            }
        }

        /// <summary>
        /// Deletes the Version row matching the entity's primary key.
        /// </summary>
        public void DeleteVersion(Version t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Version>();
                rep.Delete(t);
            }
        }

        /// <summary>
        /// Primary-key lookup through GetById.
        /// </summary>
        public ContentData GetArticlesd(int ArtID)
        {
            ContentData ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.GetById(ArtID);
            }
            return ItemRem;
        }
        /// <summary>
        /// Matches on the VersionID column; FirstOrDefault yields null when nothing matches.
        /// </summary>
        public Version GetVersionsByID(int VersionID)
        {
            Version version;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Version>();
                version = rep.Find("WHERE VersionID = @0", VersionID).FirstOrDefault();
            }
            return version;
        }
        /// <summary>
        /// Exact match on Title with no ORDER BY, so when several rows share a title the one
        /// returned depends on the database; null when none match.
        /// </summary>
        public ContentData GetArticlesTitle(string Title)
        {
            ContentData itemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                itemRem = rep.Find("WHERE Title = @0", Title).FirstOrDefault();
            }
            return itemRem;
        }

        /// <summary>
        /// The only static member: returns active rows of one portal without needing a controller
        /// instance.
        /// </summary>
        internal static IEnumerable<ContentData> ListAllEntriesByPortal(int portalId)
        {
            IEnumerable<ContentData> contentData;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                contentData = rep.Find("WHERE Active = 1 AND PortalID = @0", portalId);
            }
            return contentData;
        }

        /// <summary>
        /// Get() yields every ContentData row, active or not, and LINQ Count() counts that sequence
        /// in memory.
        /// </summary>
        public int Count()
        {
            int ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.Get().Count();
            }
            return ItemRem;
        }
        /// <summary>
        /// Only the exact string "DESC" sorts newest first; "desc", null or any other value falls
        /// through to ascending CreatedDT. Inactive rows are excluded by Active = 1.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesActiveSort(int FieldSetID, string Sort)
        {
            IEnumerable<ContentData> contentData;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                contentData = Sort == "DESC" ? 
                    rep.Find("WHERE FieldSetID = @0 AND Active = @1 ORDER BY CreatedDT DESC", FieldSetID, 1) : 
                    rep.Find("WHERE FieldSetID = @0 AND Active = @1 ORDER BY CreatedDT ASC", FieldSetID, 1);
            }
            return contentData;
        }

        /// <summary>
        /// Highest VersionNum first, so the first element is the newest version of the content.
        /// </summary>
        public IEnumerable<Version> GetVersionsByContentID(int ContentID)
        {
            IEnumerable<Version> versionList;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Version>();
                versionList = rep.Find("WHERE ContentID = @0 ORDER BY VersionNum DESC", ContentID);
            }
            return versionList;
        }

        /// <summary>
        /// Active rows of the field set ordered by the Sort column, ascending by SQL default.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesActive(int FieldSetID)
        {
            IEnumerable<ContentData> contentData;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                contentData = rep.Find("WHERE FieldSetID = @0 AND Active = @1 ORDER BY Sort", FieldSetID, 1);
            }
            return contentData;
        }

        /// <summary>
        /// Every row of the field set, active or not, with no ORDER BY.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesFSet(int FieldSetID)
        {
            IEnumerable<ContentData> contentData;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                contentData = rep.Find("WHERE FieldSetID = @0 ", FieldSetID);
            }
            return contentData;
        }

        /// <summary>
        /// Both Url and CreatedDT must match exactly, so the date passed in has to equal the stored
        /// value to its full precision.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesByUrl(string Url, DateTime date)
        {
            Convert.ToDateTime(date);
            IEnumerable<ContentData> ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.Find("WHERE Url = @0 and CreatedDT = @1", Url, date);
            }
            return ItemRem;
        }

        /// <summary>
        /// All rows sharing this Url, with no active or date filtering.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesByUrl(string Url)
        {
            IEnumerable<ContentData> ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.Find("WHERE Url = @0", Url);
            }
            return ItemRem;
        }

        /// <summary>
        /// Builds the IN list by joining the IDs, for example {3, 7, 9} becomes "WHERE ContentID in
        /// (3, 7, 9)"; callers must pass at least one ID, since an empty array produces "in ()".
        /// </summary>
        public IEnumerable<ContentData> GetArticlesByOne(int[] arts)
        {
            IEnumerable<ContentData> ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.Find(String.Format("WHERE ContentID in ({0})", String.Join(", ", arts)));
            }
            return ItemRem;
        }

        /// <summary>
        /// Includes inactive rows; only the exact string "DESC" reverses the Sort-column order,
        /// anything else is ascending.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesNonActiveSort(int FieldSetID, string Sort)
        {
            IEnumerable<ContentData> ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                if (Sort == "DESC")
                    ItemRem = rep.Find("WHERE FieldSetID = @0 ORder BY Sort DESC", FieldSetID);
                else
                    ItemRem = rep.Find("WHERE FieldSetID = @0 ORder BY Sort ASC", FieldSetID);
            }
            return ItemRem;
        }

        /// <summary>
        /// Every row of the field set regardless of Active, ordered by Sort ascending.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesNonActive(int FieldSetID)
        {
            IEnumerable<ContentData> ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.Find("WHERE FieldSetID = @0 ORder BY Sort", FieldSetID);
            }
            return ItemRem;
        }
        /// <summary>
        /// Active rows from every field set whose date window contains the database server's
        /// GETDATE(). For example StartDT yesterday with EndDT null is included, while StartDT
        /// tomorrow is excluded whatever EndDT holds.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesActiveCurrentDates()
        {
            IEnumerable<ContentData> ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.Find("WHERE Active = 1 AND ((StartDT<=GETDATE() AND EndDT >= GETDATE()) OR (StartDT IS NULL AND EndDT IS NULL) OR (StartDT IS NULL AND EndDT >= GETDATE()) OR (StartDT <= GETDATE() AND EndDT IS NULL))");
            }
            return ItemRem;
        }

        /// <summary>
        /// Returns the matches for this ContentID as a sequence rather than a single entity.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesName(int ArtID)
        {
            IEnumerable<ContentData> ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.Find("WHERE ContentID = @0", ArtID);
            }
            return ItemRem;
        }

        /// <summary>
        /// Primary-key lookup; no Active or date check is applied despite returning one article.
        /// </summary>
        public ContentData GetArticlesAct(int ArtID)
        {
            ContentData ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.GetById(ArtID);
            }
            return ItemRem;
        }

        /// <summary>
        /// Sequence form of the ContentID lookup, for callers that bind to lists.
        /// </summary>
        public IEnumerable<ContentData> GetArticles(int ArtID)
        {
            IEnumerable<ContentData> contentData;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                contentData = rep.Find("WHERE ContentID = @0", ArtID);
            }
            return contentData;
        }

        /// <summary>
        /// Every ContentData row across all portals and modules, unfiltered and unordered.
        /// </summary>
        public IEnumerable<ContentData> GetArticles()
        {
            IEnumerable<ContentData> contentData;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                contentData = rep.Get();
            }
            return contentData;
        }

        /// <summary>
        /// Rows whose ModuleID column equals the given module.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesForModule(int ModuleId)
        {
            IEnumerable<ContentData> contentData;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                contentData = rep.Find("WHERE ModuleID = @0", ModuleId);
            }
            return contentData;
        }
        /// <summary>
        /// The row is found by its primary key ArtID alone.
        /// </summary>
        public ContentData GetArticlesDG(int FieldSetID, int ArtID)
        {
            ContentData ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.GetById(ArtID);

            }
            return ItemRem;
        }

        /// <summary>
        /// All rows of the field set with no Active, date or ordering clause.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesDel(int FieldSetID)
        {
            IEnumerable<ContentData> ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.Find("WHERE FieldSetID = @0", FieldSetID);
            }
            return ItemRem;
        }

        /// <summary>
        /// Lists the currently active articles of a field set. OrderField 0 means unordered, -1 to
        /// -4 pick a built-in column and a positive value is a custom field; OrderFilter 0 sorts
        /// ascending and anything else descending. The group restriction applies only when
        /// IgnoreSocialGroups is false and GroupID is non-zero.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesDelSort(Boolean IgnoreSocialGroups, int GroupID, int FieldSetID, int OrderField, int OrderFilter)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();

                // Filled below and joined into the ORDER BY text, so they must hold only column
                // names and asc/desc, never user input.
                var OrderFieldName = "";
                var FilterOrder = "";
                var lstOrder = "";

                // Any non-zero OrderFilter counts as descending, so 1, 2 and -1 all give "desc".
                if (OrderFilter == 0)
                    FilterOrder = "asc";
                else
                    FilterOrder = "desc";

                // Zero means no explicit order. A custom field (OrderField > 0) or a group
                // restriction is sorted by the stored procedures.
                if (OrderField != 0)
                {
                    // Custom fields and group-restricted listings go to GetContentByFieldSortSP,
                    // with the TypeID taken from Helper.GetSortFieldType. For example OrderField
                    // 12 always takes this path, while OrderField -3 with IgnoreSocialGroups true
                    // stays on the inline query.
                    if (OrderField > 0 || (!IgnoreSocialGroups && GroupID != 0))
                        return GetContentByFieldSortSP(IgnoreSocialGroups, GroupID, Helper.GetSortFieldType(OrderField), FieldSetID, OrderField, OrderFilter);
                    // Only -1 to -4 name a column here, so callers must keep negative codes in
                    // that range for the ORDER BY to be complete.
                    switch (OrderField)
                    {
                        case -1:
                            OrderFieldName = "StartDT";
                            break;
                        case -2:
                            OrderFieldName = "EndDT";
                            break;
                        case -3:
                            OrderFieldName = "Title";
                            break;
                        case -4:
                            OrderFieldName = "Sort";
                            break;
                    }

                    // For example OrderField -1 with OrderFilter 1 gives "StartDT desc".
                    lstOrder = OrderFieldName + " " + FilterOrder;

                    // A row is current when each date bound is either null or satisfied
                    // by GETDATE(), so an open start or end counts as unbounded.
                    return rep.Find("WHERE FieldSetID = @0 and Active = 1 AND ((StartDT<=GETDATE() AND EndDT >= GETDATE()) OR (StartDT IS NULL AND EndDT IS NULL) OR (StartDT IS NULL AND EndDT >= GETDATE()) OR (StartDT <= GETDATE() AND EndDT IS NULL)) ORDER BY " + lstOrder, FieldSetID);
                }
                else
                {
                    // No sort requested but a group restriction applies, so the stored procedure
                    // takes the role and field set. This procedure name is passed without the
                    // owner and qualifier prefix used by the other procedure calls, and it runs in
                    // a second context opened while the outer one is still open.
                    if (!IgnoreSocialGroups && GroupID != 0)
                    {
                        using (IDataContext ctx2 = DataContext.Instance())
                        {
                            // Built as typed SqlParameter objects so the stored procedure receives
                            // @RoleID and @FieldSetID by name as integers.
                            SqlParameter rid = new SqlParameter();
                            rid.SqlDbType = SqlDbType.Int;
                            rid.SqlValue = GroupID;
                            rid.ParameterName = "@RoleID";

                            SqlParameter fid = new SqlParameter();
                            fid.SqlDbType = SqlDbType.Int;
                            fid.SqlValue = FieldSetID;
                            fid.ParameterName = "@FieldSetID";

                            return (IEnumerable<ContentData>)ctx2.ExecuteQuery<ContentData>(CommandType.StoredProcedure, "ContentPro_GetArticlesDelSort", rid, fid);
                        }
                    }
                    else
                    {
                        // No sort and no group: the same current-date filter as above, in whatever
                        // order the database returns the rows.
                        return (IEnumerable<ContentData>)rep.Find("WHERE FieldSetID = @0 and Active = 1 AND ((StartDT<=GETDATE() AND EndDT >= GETDATE()) OR (StartDT IS NULL AND EndDT IS NULL) OR (StartDT IS NULL AND EndDT >= GETDATE()) OR (StartDT <= GETDATE() AND EndDT IS NULL))", FieldSetID);
                    }
                }
            }
        }

        /// <summary>
        /// SingleOrDefault returns null when no row matches and throws InvalidOperationException
        /// when more than one row has this ContentID.
        /// </summary>
        public ContentData GetArticlesID(int ArtID)
        {
            ContentData ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.Find("WHERE ContentID = @0", ArtID).SingleOrDefault();
            }
            return ItemRem;
        }

        /// <summary>
        /// Sequence form of the ContentID lookup.
        /// </summary>
        public IEnumerable<ContentData> GetArticleAsList(int ArtID)
        {
            IEnumerable<ContentData> ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = (IEnumerable<ContentData>)rep.Find("WHERE ContentID = @0", ArtID);
            }
            return ItemRem;
        }

        /// <summary>
        /// All rows whose Url equals the argument, as a sequence.
        /// </summary>
        public IEnumerable<ContentData> GetArticlesNameArt(string Url)
        {
            IEnumerable<ContentData> ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = (IEnumerable<ContentData>)rep.Find("WHERE Url = @0", Url);
            }
            return ItemRem;
        }

        /// <summary>
        /// Primary-key lookup through GetById.
        /// </summary>
        public ContentData GetArticlesN(int ArtID)
        {
            ContentData ItemRem;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                ItemRem = rep.GetById(ArtID);
            }
            return ItemRem;
        }

        /// <summary>
        /// Writes the entity back to the row matching its primary key in a fresh context.
        /// </summary>
        public void UpdateArticles(ContentData t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<ContentData>();
                rep.Update(t);
            }
        }

        /// <summary>
        /// Lists content limited to a set of categories, optionally restricted to a group, sorted
        /// by a built-in or custom field and capped at numberOfArticles. Only sortDirection 1 means
        /// descending; note that GetArticlesDelSort treats any non-zero value as descending, so a
        /// value of 2 sorts ascending here but descending there.
        /// </summary>
        public IEnumerable<ContentData> GetContentByCategorySortSP(Boolean IgnoreSocialGroups, int GroupID, DataTable categories, int TypeID, int FieldSetID, int sortField, int sortDirection, int numberOfArticles)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var strSortDirection = "asc";
                if (sortDirection == 1)
                    strSortDirection = "desc";

                SqlParameter rid = new SqlParameter();
                rid.SqlDbType = SqlDbType.Int;
                rid.SqlValue = GroupID;
                rid.ParameterName = "@RoleID";

                // Sends the categories DataTable as a table-valued parameter, so its columns must
                // match the database type named in TypeName.
                SqlParameter cat = new SqlParameter();
                cat.SqlDbType = SqlDbType.Structured;
                cat.SqlValue = categories;
                cat.ParameterName = "@CatIDs";
                // The type name carries the owner and qualifier so it resolves in the installed
                // schema; for example owner "dbo." with an empty qualifier gives
                // "dbo.ContentProCategoryList".
                cat.TypeName = DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentProCategoryList";

                SqlParameter fid = new SqlParameter();
                fid.SqlDbType = SqlDbType.Int;
                fid.SqlValue = FieldSetID;
                fid.ParameterName = "@FieldSetID";
                 
                // Stays empty for any sortField outside -1 to -4, such as a positive custom field
                // ID; both this name and the raw sortField are sent, as @BuiltInField and
                // @FieldID.
                var BuiltInField = "";

                if (sortField == -1)
                    BuiltInField = "StartDT";
                else if (sortField == -2)
                    BuiltInField = "EndDT";
                else if (sortField == -3)
                    BuiltInField = "Title";
                else if (sortField == -4)
                    BuiltInField = "Sort";

                SqlParameter BuiltInFieldParameter = new SqlParameter();
                BuiltInFieldParameter.SqlDbType = SqlDbType.NVarChar;
                BuiltInFieldParameter.SqlValue = BuiltInField;
                BuiltInFieldParameter.ParameterName = "@BuiltInField";

                SqlParameter FieldID = new SqlParameter();
                FieldID.SqlDbType = SqlDbType.Int;
                FieldID.SqlValue = sortField;
                FieldID.ParameterName = "@FieldID";

                SqlParameter TypeIDParameter = new SqlParameter();
                TypeIDParameter.SqlDbType = SqlDbType.Int;
                TypeIDParameter.SqlValue = TypeID;
                TypeIDParameter.ParameterName = "@TypeID";

                SqlParameter SortDirectionParameter = new SqlParameter();
                SortDirectionParameter.SqlDbType = SqlDbType.NVarChar;
                SortDirectionParameter.SqlValue = strSortDirection;
                SortDirectionParameter.ParameterName = "@SortDirection";

                // Passed through unchanged; the cap on rows is applied inside the procedure.
                SqlParameter NumberOfArticlesParameter = new SqlParameter();
                NumberOfArticlesParameter.SqlDbType = SqlDbType.Int;
                NumberOfArticlesParameter.SqlValue = numberOfArticles;
                NumberOfArticlesParameter.ParameterName = "@NumberOfArticles";

                // The group variant adds @RoleID. The argument order differs between the two
                // calls, while each SqlParameter carries its own name.
                if (!IgnoreSocialGroups && GroupID != 0)
                {
                    return ctx.ExecuteQuery<ContentData>(CommandType.StoredProcedure, DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_GetFilterCategoryContentGroupID", rid, TypeIDParameter, BuiltInFieldParameter, cat, fid, FieldID, SortDirectionParameter, NumberOfArticlesParameter);
                }
                else
                {
                    return ctx.ExecuteQuery<ContentData>(CommandType.StoredProcedure, DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_GetFilterCategoryContent", cat, fid, TypeIDParameter, BuiltInFieldParameter, FieldID, SortDirectionParameter, NumberOfArticlesParameter);
                }
            }
        }

        /// <summary>
        /// Returns up to numberOfArticles items sharing any of the given categories within one
        /// field set, with no group restriction or sort choice.
        /// </summary>
        public IEnumerable<ContentData> GetRelatedContent(DataTable categories, int FSet, int numberOfArticles)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                // Table-valued parameter of the same ContentProCategoryList type used by
                // GetContentByCategorySortSP, so the same DataTable layout applies.
                SqlParameter cat = new SqlParameter();
                cat.SqlDbType = SqlDbType.Structured;
                cat.SqlValue = categories;
                cat.ParameterName = "@CatIDs";
                cat.TypeName = DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentProCategoryList";

                SqlParameter FSetID = new SqlParameter();
                FSetID.SqlDbType = SqlDbType.Int;
                FSetID.SqlValue = FSet;
                FSetID.ParameterName = "@FieldSetID";

                SqlParameter numberOfArticlesParameter = new SqlParameter();
                numberOfArticlesParameter.SqlDbType = SqlDbType.Int;
                numberOfArticlesParameter.SqlValue = numberOfArticles;
                numberOfArticlesParameter.ParameterName = "@NumberOfArticles";

                return ctx.ExecuteQuery<ContentData>(CommandType.StoredProcedure, DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_GetRelatedContent", cat, FSetID, numberOfArticlesParameter);

            }
        }

        /// <summary>
        /// Runs the ContentPro_AddField procedure with the new field's ID, name, type, initial
        /// value and field set. Any exception, whether from opening the context, building
        /// parameters or running the procedure, is caught and null returned, so callers must treat
        /// null as failure.
        /// </summary>
        public IEnumerable<ContentData> AddField(int NewFieldID,string NewFieldName, int NewTypeID, string NewValue, int FieldSetID)
        {
            // Never assigned after this line; it is the null that the catch block returns.
            IEnumerable<ContentData> ErrorList = null;
            try
            {
                using (IDataContext ctx = DataContext.Instance())
                {
                    SqlParameter NewFieldIDParameter = new SqlParameter();
                    NewFieldIDParameter.SqlDbType = SqlDbType.Int;
                    NewFieldIDParameter.SqlValue = NewFieldID;
                    NewFieldIDParameter.ParameterName = "@NewFieldID";

                    SqlParameter NewFieldNameParameter = new SqlParameter();
                    // Name and value are sent as VarChar rather than NVarChar.
                    NewFieldNameParameter.SqlDbType = SqlDbType.VarChar;
                    NewFieldNameParameter.SqlValue = NewFieldName;
                    NewFieldNameParameter.ParameterName = "@NewFieldName";

                    SqlParameter NewTypeIDParameter = new SqlParameter();
                    NewTypeIDParameter.SqlDbType = SqlDbType.Int;
                    NewTypeIDParameter.SqlValue = NewTypeID;
                    NewTypeIDParameter.ParameterName = "@NewTypeID";

                    SqlParameter NewValueParameter = new SqlParameter();
                    NewValueParameter.SqlDbType = SqlDbType.VarChar;
                    NewValueParameter.SqlValue = NewValue;
                    NewValueParameter.ParameterName = "@NewValue";

                    SqlParameter FieldSetIDParameter = new SqlParameter();
                    FieldSetIDParameter.SqlDbType = SqlDbType.Int;
                    FieldSetIDParameter.SqlValue = FieldSetID;
                    FieldSetIDParameter.ParameterName = "@FieldSetID";

                    return ctx.ExecuteQuery<ContentData>(CommandType.StoredProcedure, DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_AddField", NewFieldIDParameter, NewFieldNameParameter, NewTypeIDParameter, NewValueParameter, FieldSetIDParameter);

                }
            }
            catch (Exception)
            {
                // The exception is discarded, so its message is not available to the caller.
                return ErrorList;
            }
        }

        /// <summary>
        /// Runs ContentPro_DeleteField for one field in one field set; returns null instead of
        /// throwing when any step fails.
        /// </summary>
        public IEnumerable<ContentData> DeleteField(int NewFieldID, int FieldSetID)
        {
            IEnumerable<ContentData> ErrorList = null;
            try
            {
                using (IDataContext ctx = DataContext.Instance())
                {
                    SqlParameter NewFieldIDParameter = new SqlParameter();
                    NewFieldIDParameter.SqlDbType = SqlDbType.Int;
                    NewFieldIDParameter.SqlValue = NewFieldID;
                    NewFieldIDParameter.ParameterName = "@NewFieldID";

                    SqlParameter FieldSetIDParameter = new SqlParameter();
                    FieldSetIDParameter.SqlDbType = SqlDbType.Int;
                    FieldSetIDParameter.SqlValue = FieldSetID;
                    FieldSetIDParameter.ParameterName = "@FieldSetID";

                    return ctx.ExecuteQuery<ContentData>(CommandType.StoredProcedure, DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_DeleteField", NewFieldIDParameter, FieldSetIDParameter);
                }
            }
            catch (Exception)
            {
                return ErrorList;
            }
        }

        /// <summary>
        /// Runs ContentPro_EditField with the new name and type for the field; like AddField and
        /// DeleteField it returns null on any exception.
        /// </summary>
        public IEnumerable<ContentData> EditField(int NewFieldID, string NewFieldName, int NewTypeID, int FieldSetID)
        {
            IEnumerable<ContentData> ErrorList = null;
            try
            {
                using (IDataContext ctx = DataContext.Instance())
                {
                    SqlParameter NewFieldIDParameter = new SqlParameter();
                    NewFieldIDParameter.SqlDbType = SqlDbType.Int;
                    NewFieldIDParameter.SqlValue = NewFieldID;
                    NewFieldIDParameter.ParameterName = "@NewFieldID";

                    SqlParameter NewFieldNameParameter = new SqlParameter();
                    NewFieldNameParameter.SqlDbType = SqlDbType.VarChar;
                    NewFieldNameParameter.SqlValue = NewFieldName;
                    NewFieldNameParameter.ParameterName = "@NewFieldName";

                    SqlParameter NewTypeIDParameter = new SqlParameter();
                    NewTypeIDParameter.SqlDbType = SqlDbType.Int;
                    NewTypeIDParameter.SqlValue = NewTypeID;
                    NewTypeIDParameter.ParameterName = "@NewTypeID";

                    SqlParameter FieldSetIDParameter = new SqlParameter();
                    FieldSetIDParameter.SqlDbType = SqlDbType.Int;
                    FieldSetIDParameter.SqlValue = FieldSetID;
                    FieldSetIDParameter.ParameterName = "@FieldSetID";

                    return ctx.ExecuteQuery<ContentData>(CommandType.StoredProcedure, DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_EditField", NewFieldIDParameter, NewFieldNameParameter, NewTypeIDParameter, FieldSetIDParameter);

                }
            }
            catch (Exception)
            {
                return ErrorList;
            }
        }

        /// <summary>
        /// Lists content of a field set filtered by year and month, optionally group-restricted and
        /// sorted by a built-in or custom field; it takes no category table. Year and Month go
        /// through Convert.ToInt16, so null becomes 0, non-numeric text throws FormatException and
        /// values beyond Int16 throw OverflowException; for example Month "7" is sent as 7.
        /// </summary>
        public IEnumerable<ContentData> GetContentByDateCategorySortSP(Boolean IgnoreSocialGroups, int GroupID, int TypeID, int FieldSetID, int sortField, int sortDirection, string Year, string Month)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                // Only 1 selects descending; every other value is ascending.
                var strSortDirection = "asc";
                if (sortDirection == 1)
                    strSortDirection = "desc";

                SqlParameter rid = new SqlParameter();
                rid.SqlDbType = SqlDbType.Int;
                rid.SqlValue = GroupID;
                rid.ParameterName = "@RoleID";

                SqlParameter fid = new SqlParameter();
                fid.SqlDbType = SqlDbType.Int;
                fid.SqlValue = FieldSetID;
                fid.ParameterName = "@FieldSetID";

                var BuiltInField = "";

                // Same mapping as in GetContentByCategorySortSP: -1 to -4 name a column, anything
                // else leaves an empty string and relies on @FieldID.
                if (sortField == -1)
                    BuiltInField = "StartDT";
                else if (sortField == -2)
                    BuiltInField = "EndDT";
                else if (sortField == -3)
                    BuiltInField = "Title";
                else if (sortField == -4)
                    BuiltInField = "Sort";

                SqlParameter BuiltInFieldParameter = new SqlParameter();
                BuiltInFieldParameter.SqlDbType = SqlDbType.NVarChar;
                BuiltInFieldParameter.SqlValue = BuiltInField;
                BuiltInFieldParameter.ParameterName = "@BuiltInField";

                SqlParameter FieldID = new SqlParameter();
                FieldID.SqlDbType = SqlDbType.Int;
                FieldID.SqlValue = sortField;
                FieldID.ParameterName = "@FieldID";

                SqlParameter TypeIDParameter = new SqlParameter();
                TypeIDParameter.SqlDbType = SqlDbType.Int;
                TypeIDParameter.SqlValue = TypeID;
                TypeIDParameter.ParameterName = "@TypeID";

                SqlParameter SortDirectionParameter = new SqlParameter();
                SortDirectionParameter.SqlDbType = SqlDbType.NVarChar;
                SortDirectionParameter.SqlValue = strSortDirection;
                SortDirectionParameter.ParameterName = "@SortDirection";

                SqlParameter YearDirectionParameter = new SqlParameter();
                YearDirectionParameter.SqlDbType = SqlDbType.Int;
                YearDirectionParameter.SqlValue = Convert.ToInt16(Year);
                YearDirectionParameter.ParameterName = "@Year";

                SqlParameter MonthDirectionParameter = new SqlParameter();
                MonthDirectionParameter.SqlDbType = SqlDbType.Int;
                MonthDirectionParameter.SqlValue = Convert.ToInt16(Month);
                MonthDirectionParameter.ParameterName = "@Month";

                // With a role to filter by, the GroupID variant of the date procedure is used and
                // receives @RoleID; otherwise the plain date procedure runs without it.
                if (!IgnoreSocialGroups && GroupID != 0)
                {
                    return ctx.ExecuteQuery<ContentData>(CommandType.StoredProcedure, DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_GetFilterCategoryContentDateGroupID", rid, BuiltInFieldParameter, TypeIDParameter, fid, FieldID, SortDirectionParameter, MonthDirectionParameter, YearDirectionParameter);

                }
                else
                {
                    return ctx.ExecuteQuery<ContentData>(CommandType.StoredProcedure, DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_GetFilterCategoryContentDate", fid, TypeIDParameter, BuiltInFieldParameter, FieldID, SortDirectionParameter, MonthDirectionParameter, YearDirectionParameter);

                }
            }
        }

        /// <summary>
        /// Sorted listing for a field set with no category, date or row-count limit;
        /// GetArticlesDelSort hands custom-field and group-restricted requests here. Only
        /// sortDirection 1 yields descending.
        /// </summary>
        public IEnumerable<ContentData> GetContentByFieldSortSP(Boolean IgnoreSocialGroups, int GroupID, int TypeID, int FieldSetID, int sortField, int sortDirection)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var strSortDirection = "asc";
                if (sortDirection == 1)
                    strSortDirection = "desc";

                var BuiltInField = "";

                // -1 to -4 map to StartDT, EndDT, Title and Sort; a positive custom field ID
                // leaves this empty and is carried by @FieldID.
                if (sortField == -1)
                    BuiltInField = "StartDT";
                else if (sortField == -2)
                    BuiltInField = "EndDT";
                else if (sortField == -3)
                    BuiltInField = "Title";
                else if (sortField == -4)
                    BuiltInField = "Sort";

                SqlParameter BuiltInFieldParameter = new SqlParameter();
                BuiltInFieldParameter.SqlDbType = SqlDbType.NVarChar;
                BuiltInFieldParameter.SqlValue = BuiltInField;
                BuiltInFieldParameter.ParameterName = "@BuiltInField";

                SqlParameter rid = new SqlParameter();
                rid.SqlDbType = SqlDbType.Int;
                rid.SqlValue = GroupID;
                rid.ParameterName = "@RoleID";

                SqlParameter fid = new SqlParameter();
                fid.SqlDbType = SqlDbType.Int;
                fid.SqlValue = FieldSetID;
                fid.ParameterName = "@FieldSetID";

                SqlParameter FieldID = new SqlParameter();
                FieldID.SqlDbType = SqlDbType.Int;
                FieldID.SqlValue = sortField;
                FieldID.ParameterName = "@FieldID";

                SqlParameter TypeIDParameter = new SqlParameter();
                TypeIDParameter.SqlDbType = SqlDbType.Int;
                TypeIDParameter.SqlValue = TypeID;
                TypeIDParameter.ParameterName = "@TypeID";

                SqlParameter SortDirectionParameter = new SqlParameter();
                SortDirectionParameter.SqlDbType = SqlDbType.NVarChar;
                SortDirectionParameter.SqlValue = strSortDirection;
                SortDirectionParameter.ParameterName = "@SortDirection";

                // Chooses the GroupID procedure only when groups are not ignored and a non-zero
                // GroupID is given, matching the condition used by the other listing methods.
                if (!IgnoreSocialGroups && GroupID != 0)
                {
                    return ctx.ExecuteQuery<ContentData>(CommandType.StoredProcedure, DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_GetFilterContentGroupID", rid, TypeIDParameter, BuiltInFieldParameter, fid, FieldID, SortDirectionParameter);
                }
                else
                {
                    return ctx.ExecuteQuery<ContentData>(CommandType.StoredProcedure, DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_GetFilterContent", fid, TypeIDParameter, BuiltInFieldParameter, FieldID, SortDirectionParameter);
                }
            }
        }
    }
}
