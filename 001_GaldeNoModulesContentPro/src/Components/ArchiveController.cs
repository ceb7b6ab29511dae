/*
 * Reads archive rows by running the ContentPro_GetArchive stored procedure with one integer
 * argument and mapping each result row onto Archive.
 */
using System.Collections.Generic;
using System.Data;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Data;

namespace galdeno.Modules.ContentPro.Components
{
    public class ArchiveController
    {

        /// <summary>
        /// FSet is passed positionally as the procedure's only argument.
        /// </summary>
        public IEnumerable<Archive> GetArchive(int FSet) {

            using (IDataContext ctx = DataContext.Instance())
            {

                var rep = ctx.ExecuteQuery<Archive>(CommandType.StoredProcedure, "ContentPro_GetArchive", FSet);

                 return rep;

            }
        
        }




    }
}
