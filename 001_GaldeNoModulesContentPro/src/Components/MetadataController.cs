/*
 * Provides read-only access to metadata rows: one lookup by id and one full listing, each in its
 * own data context.
 */
using System.Collections.Generic;
using System.Linq;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Data;

namespace galdeno.Modules.ContentPro.Components
{
    public class MetadataController
    {
      
     
        public Metadata GetMetadata(int MetadataID)
        {

            Metadata c;
            using (IDataContext ctx = DataContext.Instance())
            {
                // Filters by id and takes the first match, so an unknown id returns null instead
                // of throwing.
                c = (from cr in ctx.GetRepository<Metadata>().Find("WHERE MetadataID = @0",MetadataID)
                     select cr).FirstOrDefault();

            }

            return c;
        }

        public IEnumerable<Metadata> GetMetadatas()
        {

            using (IDataContext ctx = DataContext.Instance())
            {

                var rep = ctx.GetRepository<Metadata>();

                // Returns every row; the Cacheable attribute on Metadata lets the repository serve
                // this result from cache.
                return rep.Get()  ;
            }
        }

    }
}
