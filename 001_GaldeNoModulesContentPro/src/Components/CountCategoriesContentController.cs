/*
 * Runs the ContentPro_CountCategoriesContent procedure, prefixed with the install's database owner
 * and object qualifier, and maps each row onto CountCategoriesContent.
 */
using System.Collections.Generic;
using System.Data;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Data;

namespace galdeno.Modules.ContentPro.Components
{
    public class CountCategoriesContentController
    {

        public IEnumerable<CountCategoriesContent> GetCountCategoriesContent(int CatTag, int FSet) {

            using (IDataContext ctx = DataContext.Instance())
            {

                // CatTag and FSet are passed positionally, so their order must match the
                // procedure's parameter order.
                var rep = ctx.ExecuteQuery<CountCategoriesContent>(CommandType.StoredProcedure,
                              DataProvider.Instance().DatabaseOwner + DataProvider.Instance().ObjectQualifier + "ContentPro_CountCategoriesContent" 
                              ,CatTag,FSet);

                 return rep;

            }
        
        }
       



    }
}
