/*
 * Creates, reads, updates and deletes ContentPro_Types rows through DAL2, with one data context
 * per call. FieldsController uses GetTypesArt to turn a field's TypeID into its TypeName.
 */
using DotNetNuke.Data;
using System.Collections.Generic;

namespace galdeno.Modules.ContentPro.Components
{
    public class FieldTypeController
    {

        #region Methods

        /// <summary>
        /// TypeID must already be set, because the key is not generated.
        /// </summary>
        public void CreateType(FieldType t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldType>();
                rep.Insert(t);
            }
        }

        /// <summary>
        /// Looks up the type by primary key and deletes it through DeleteTypes.
        /// </summary>
        public void DeleteType(int TypeID)
        {
            FieldType t = GetTypesArt(TypeID);
            DeleteTypes(t);
        }

        public void DeleteTypes(FieldType t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldType>();
                rep.Delete(t);
            }
        }

        public IEnumerable<FieldType> GetTypes()
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<FieldType> Ft = ctx.GetRepository<FieldType>().Get();
                return Ft;

            }
        }

        /// <summary>
        /// Returns every type with exactly this name, or an empty sequence if there is none.
        /// </summary>
        public IEnumerable<FieldType> GetTypesName(string TypeName)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<FieldType> Ft = ctx.GetRepository<FieldType>().Find("WHERE TypeName = @0", TypeName);
                return Ft;

            }
        }

        /// <summary>
        /// Primary-key match returned as a sequence of zero or one element. GetTypesArt returns the
        /// single object instead.
        /// </summary>
        public IEnumerable<FieldType> GetTypesID(int TypeID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<FieldType> Ft = ctx.GetRepository<FieldType>().Find("WHERE TypeID = @0", TypeID);
                return Ft;

            }
        }

        /// <summary>
        /// Single lookup by primary key. The methods in FieldsController read TypeName straight
        /// from the result.
        /// </summary>
        public FieldType GetTypesArt(int TypeID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                FieldType Ft = ctx.GetRepository<FieldType>()
                                .GetById(TypeID);
                return Ft;

            }
        }

        public void UpdateType(FieldType t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<FieldType>();
                rep.Update(t);
            }
        }
        #endregion


    }
}
