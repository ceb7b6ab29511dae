/*
 * Creates, deletes and reads field set types over the typed DNN repository, each method opening
 * and disposing its own data context. Deleting by id first loads the row with GetFieldSetd and
 * then deletes that entity.
 */
using System.Collections.Generic;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Data;

namespace galdeno.Modules.ContentPro.Components
{
    public class FieldSetTypeController
    {



        /* FIELD SET TYPE */
        public void CreateFieldSet(FieldSetType t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldSetType>();
                rep.Insert(t);
            }
        }

        /// <summary>
        /// Looks the row up by primary key and passes the result to the entity overload below.
        /// </summary>
        public void DeleteFieldSet(int FieldSetType)
        {
            var c = GetFieldSetd(FieldSetType);
            DeleteFieldSet(c);
        }

        public void DeleteFieldSet(FieldSetType t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldSetType>();
                rep.Delete(t);
            }

        }


        public IEnumerable<FieldSetType> GetAllFieldSetTypes()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldSetType>();

                // An empty condition returns every field set type, with no ordering applied.
                return rep.Find("");
            }
        }

        public IEnumerable<FieldSetType> GetFieldSetTypeByName(string FieldSetTypeID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldSetType>();

                return rep.Find("WHERE FieldSetTypeID = @0", FieldSetTypeID);
            }
        }

        public FieldSetType GetFieldSetd(int FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldSetType>();

                return rep.GetById(FieldSetID);
            }
        }

       
    }
}
