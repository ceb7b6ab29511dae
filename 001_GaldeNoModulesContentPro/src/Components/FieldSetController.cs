/*
 * Reads and writes ContentPro_FieldSet rows through the DAL2 repository, opening and disposing a
 * new data context in every method. Many lookups return only sets with FSetTypeID 1. GetFieldSetd,
 * GetFieldSetByID, GetFieldSetIDDisplay and GetFieldSetAdminName do not apply that filter.
 * GetFieldsSetArt also calls FieldsController and ContentController to fill in details for one
 * article.
 */
using DotNetNuke.Data;
using System.Collections.Generic;
using System.Linq;

namespace galdeno.Modules.ContentPro.Components
{
    public class FieldSetController
    {

        #region Methods

        public void CreateFieldSet(FieldSet t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldSet>();
                rep.Insert(t);
            }
        }

        /// <summary>
        /// Loads the set by primary key and deletes it through the overload below.
        /// </summary>
        public void DeleteFieldSet(int FieldSet)
        {
            FieldSet t = GetFieldSetd(FieldSet);
            DeleteFieldSet(t);
        }

        public void DeleteFieldSet(FieldSet t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldSet>();
                rep.Delete(t);
            }
        }

        /// <summary>
        /// Fills CreatedDT (the article's) and FieldName (the set's first field in Sort order, null
        /// when it has none) on each matching set.
        /// </summary>
        public IEnumerable<FieldSet> GetFieldsSetArt(int FieldSetID, int ArtID)
        {
            FieldsController FCont = new FieldsController();
            ContentController ACont = new ContentController();

            IEnumerable<FieldSet> FSet;
            using (IDataContext ctx = DataContext.Instance())
            {

                // FieldSetID is the primary key, so at most one set comes back, and only if its
                // type is 1. The loop below changes these objects in place after the context has
                // been disposed.
                FSet = ctx.GetRepository<FieldSet>().Find("WHERE FieldSetID = @0 AND FSetTypeID=1", FieldSetID);



            }

            foreach (FieldSet f in FSet)
            {

                f.CreatedDT = ACont.GetArticlesDG(f.FieldSetID, ArtID).CreatedDT;
                f.FieldName = FCont.GetFields(f.FieldSetID).Select(x => x.FieldName).FirstOrDefault();

            }

              return FSet;
        }
        /// <summary>
        /// Counts Field rows, not FieldSet rows, whose FieldSetID matches; an unknown set gives 0.
        /// The cast assumes Find returns an IList.
        /// </summary>
        public int Count(int FieldSetID)
        {
            int i;
            using (IDataContext ctx = DataContext.Instance())
            {
                i = ((IList<Field>)ctx.GetRepository<Field>().Find("WHERE FieldSetID = @0", FieldSetID)).Count;
            }
            return i;
        }

        public IEnumerable<FieldSet> GetFieldSet()
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<FieldSet> FSet = ctx.GetRepository<FieldSet>().Find("WHERE FSetTypeID=1");
                return FSet;

            }
        }

        /// <summary>
        /// Matches the string against FieldSetID, not FieldSetName, and returns only type-1 sets.
        /// </summary>
        public IEnumerable<FieldSet> GetFieldSetByName(string FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<FieldSet> FSet = ctx.GetRepository<FieldSet>()
                                                .Find("WHERE FieldSetID = @0 AND FSetTypeID=1", FieldSetID);
                return FSet;

            }
        }

        public FieldSet GetFieldSetd(int FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                FieldSet FSet = ctx.GetRepository<FieldSet>()
                                     .GetById(FieldSetID);
                return FSet;

            }
        }

        /// <summary>
        /// Returns the first type-1 set with exactly this name, or null if there is none.
        /// GetFieldSetName returns all of them.
        /// </summary>
        public FieldSet GetFieldSetNameObject(string FieldSetName)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                FieldSet FSet = ctx.GetRepository<FieldSet>()
                                 .Find("WHERE FieldSetName = @0 AND FSetTypeID=1", FieldSetName).FirstOrDefault();
                return FSet;

            }
        }

        /// <summary>
        /// Returns the first set of the given type, or null if there is none.
        /// </summary>
        public FieldSet GetFieldSetAdminName(int FSetType)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                FieldSet fset = ctx.GetRepository<FieldSet>()
                                 .Find("WHERE FSetTypeID=@0", FSetType).FirstOrDefault();
                return fset;

            }


        }

        /// <summary>
        /// Same primary-key lookup as GetFieldSetd, but it takes a nullable ID.
        /// </summary>
        public FieldSet GetFieldSetByID(int? FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                FieldSet f = ctx.GetRepository<FieldSet>()
                                     .GetById(FieldSetID);
                return f;

            }
        }

        public IEnumerable<FieldSet> GetFieldSetName(string FieldSetName)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<FieldSet> FSet = ctx.GetRepository<FieldSet>()
                                                .Find("WHERE FieldSetName = @0 AND FSetTypeID=1", FieldSetName);
                return FSet;

            }
        }

        /// <summary>
        /// Returns the type-1 set with this ID, or null. SingleOrDefault cannot find two rows here
        /// because FieldSetID is the primary key. GetFieldSetIDDisplay below does the same without
        /// the type filter.
        /// </summary>
        public FieldSet GetFieldSetID(int FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                FieldSet FSet = ctx.GetRepository<FieldSet>()
                                                .Find("WHERE FieldSetID = @0 AND FSetTypeID=1", FieldSetID).SingleOrDefault();
                return FSet;

            }
        }

        public FieldSet GetFieldSetIDDisplay(int FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                FieldSet FSet = ctx.GetRepository<FieldSet>()
                                                .Find("WHERE FieldSetID = @0", FieldSetID).SingleOrDefault();
                return FSet;

            }
        }

        /// <summary>
        /// Saves the set's mapped columns to the row with its FieldSetID.
        /// </summary>
        public void UpdateType(FieldSet t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldSet>();
                rep.Update(t);
            }
        }
        #endregion


    }
}
