/*
 * Creates, reads, updates and deletes FieldOptions rows through the DNN generic repository,
 * opening and disposing one data context per call. Lookups go by primary key, by owning field, or
 * by field plus Value. Deleting by id loads the row in one context and deletes it in another,
 * because the repository's Delete needs the entity.
 */
using DotNetNuke.Data;
using DotNetNuke.Data.PetaPoco;
using System;
using System.Collections.Generic;

namespace galdeno.Modules.ContentPro.Components
{
    public class FieldOptionsController
    {
        #region FieldOptions Methods
        public void CreateFieldOptions(FieldOptions t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var share = ctx.GetRepository<FieldOptions>();
                share.Insert(t);
            }
        }

        public void DeleteFieldOptions(int FieldOptionsID)
        {
            // Delete takes an entity, so the row is fetched by its key first.
            FieldOptions t = GetFieldOptionsd(FieldOptionsID);
            DeleteFieldOptions(t);
        }

        public void DeleteFieldOptions(FieldOptions t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var shareContent = ctx.GetRepository<FieldOptions>();
                shareContent.Delete(t);
            }
        }

        /// <summary>
        /// Returns all options of one field; with no ORDER BY, their order is whatever the database
        /// returns.
        /// </summary>
        public IEnumerable<FieldOptions> GetFieldOptionsByField(Int32 FieldID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var FieldOption = ctx.GetRepository<FieldOptions>();
                return FieldOption.Find("WHERE FieldID = @0", FieldID);
            }
        }
        
        public FieldOptions GetFieldOptionByValue(String Value, int FieldID)
        {
            IEnumerable<FieldOptions> fos;
            // Starts as an empty object, so when no row matches, the caller gets a FieldOptions
            // with FieldOptionsID 0 and null Value and Text instead of null.
            FieldOptions fo = new FieldOptions();
            using (IDataContext ctx = DataContext.Instance())
            {
                
                var FieldOption = ctx.GetRepository<FieldOptions>();
                // Both conditions must hold: an option with Value "A" under field 5 is not found
                // when asking for field 6.
                fos = FieldOption.Find("WHERE FieldID = @0 AND Value = @1", FieldID, Value); 
            }
            // The loop keeps the last match. The query has no ORDER BY, so if the same Value
            // appears more than once in the field, which row is returned is not fixed.
            foreach (FieldOptions f in fos)
            {
                fo = f;
            }
                return fo;
        }

        /// <summary>
        /// Every option of every field, unfiltered.
        /// </summary>
        public IEnumerable<FieldOptions> GetFieldOptions()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var share = ctx.GetRepository<FieldOptions>();
                return share.Get();
            }
        }

        public FieldOptions GetFieldOptionsd(int FieldOptionsID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var share = ctx.GetRepository<FieldOptions>();
                return share.GetById(FieldOptionsID);
            }
        }

        /// <summary>
        /// Update writes the mapped columns of t to the row with its FieldOptionsID, so t should be
        /// a loaded row with every field set.
        /// </summary>
        public void UpdateFieldOptions(FieldOptions t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var shareContent = ctx.GetRepository<FieldOptions>();
                shareContent.Update(t);
            }
        }
        #endregion
    }
}
