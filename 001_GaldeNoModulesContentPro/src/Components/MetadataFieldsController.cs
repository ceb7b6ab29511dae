/*
 * Manages the links between fields and metadata entries through the typed repository, each method
 * using its own data context. A link can be removed by its own key or as an entity, or all links
 * can be removed at once by FieldID. Links can be read singly by key or by field, or listed in
 * full.
 */
using System.Collections.Generic;
using System.Linq;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Data;

namespace galdeno.Modules.ContentPro.Components
{
    public class MetadataFieldsController
    {

        
        public void CreateMetadataField(MetadataField t)
        {

            using (IDataContext ctx = DataContext.Instance())
            {

                var rep= ctx.GetRepository<MetadataField>();
                rep.Insert(t);
            }
        }

        /// <summary>
        /// Loads the link by FieldMetadataID and deletes that entity.
        /// </summary>
        public void DeleteMetadataFields(int FieldMetadataID) {

            var c = GetMetadataFieldsd(FieldMetadataID);
            DeleteMetadataField(c);
        }

      
        public void DeleteMetadataField(MetadataField t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<MetadataField>();
                rep.Delete(t);
            }

        }
        /// <summary>
        /// Deletes every link whose FieldID matches, in one statement. This int overload takes a
        /// FieldID, while DeleteMetadataFields takes a FieldMetadataID.
        /// </summary>
        public void DeleteMetadataField(int FieldID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<MetadataField>();
                rep.Delete("WHERE FieldID = @0",FieldID);
            }

        }
     
       
       
        
         public MetadataField GetField(int FieldID)
        {

            MetadataField c = null;
            using (IDataContext ctx = DataContext.Instance())
            {
                 // If several links share the FieldID, only the first one returned is used; if
                 // none match, the result is null.
                 c = (from cr in ctx.GetRepository<MetadataField>().Find("WHERE FieldID = @0",FieldID)
                    select cr).FirstOrDefault();
       
            }

            return c;
        }


        public IEnumerable<MetadataField> GetMetadataFields()
        {
           
            using (IDataContext ctx = DataContext.Instance())
            {
          
                var rep = ctx.GetRepository<MetadataField>();

                return rep.Get();
            }
        }



        public MetadataField GetMetadataFieldsd(int FieldMetadataID)
        {
           
            using (IDataContext ctx = DataContext.Instance())
            {
          
                var rep = ctx.GetRepository<MetadataField>();

                return rep.GetById(FieldMetadataID);
            }
        }


      

        /// <summary>
        /// Overwrites all mapped columns of the row that has t's FieldMetadataID.
        /// </summary>
        public void UpdateMetadataFields(MetadataField t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<MetadataField>();
                rep.Update(t);
            }
        }


    }
}
