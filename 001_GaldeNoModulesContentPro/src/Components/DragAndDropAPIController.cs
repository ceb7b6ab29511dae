/*
 * Web API endpoints that reorder fields and articles and return the category tree. Both POST
 * actions take a JSON array of IDs and write each item's array index as its Sort value, loading
 * and updating one record at a time. GetTree wraps the category list in CategoriesData's data
 * property.
 */
using System.Net.Http;
using System.Web.Http;
using System;
using System.Linq;
namespace GaldeNo.Modules.ContentPro.Components
{
    public class DragAndDropAPIController : DotNetNuke.Web.Api.DnnApiController
    {
        /// <summary>
        /// Only host users may reorder fields.
        /// </summary>
        [DotNetNuke.Web.Api.RequireHostAttribute]
        [HttpPost]
        public void SaveOrder(object input)
        {
            // Any exception ends the loop silently: records already updated keep their new Sort,
            // the rest keep the old one, and the caller gets no error.
            try
            {
             // "[7,3,9]" gives field 7 Sort 0, field 3 Sort 1 and field 9 Sort 2. IDs above 32767
             // overflow Convert.ToInt16.
             int[] ordenJSON = (new System.Web.Script.Serialization.JavaScriptSerializer()).Deserialize<int[]>(input.ToString());
             for (int i = 0; i < ordenJSON.Length; i++)
             {
                galdeno.Modules.ContentPro.Components.FieldsController fc = new galdeno.Modules.ContentPro.Components.FieldsController();
                galdeno.Modules.ContentPro.Components.Field eField = fc.GetFieldsd(Convert.ToInt16(ordenJSON[i])); 
                    eField.Sort = i;
                    fc.UpdateFields(eField);
                }
            }
            catch (Exception error) { 
            
            }
        }

        [DotNetNuke.Web.Api.DnnAuthorize]
        [HttpGet]
        public GaldeNo.Modules.ContentPro.Controllers.CategoriesData GetTree()
        {
            return new GaldeNo.Modules.ContentPro.Controllers.CategoriesData { data = new galdeno.Modules.ContentPro.Components.CategoriesController().GetOnlyCategories().ToList() };
        }

        /// <summary>
        /// Article reordering needs edit rights on the module rather than host rights.
        /// </summary>
        [DotNetNuke.Web.Api.DnnModuleAuthorize(AccessLevel = DotNetNuke.Security.SecurityAccessLevel.Edit)]
        [HttpPost]
        public void SaveOrderArt(object input)
        {
            try
            {
                    int[] ordenJSON = (new System.Web.Script.Serialization.JavaScriptSerializer()).Deserialize<int[]>(input.ToString());
                    for (int i = 0; i < ordenJSON.Length; i++)
                    {
                        galdeno.Modules.ContentPro.Components.ContentController cc = new galdeno.Modules.ContentPro.Components.ContentController();
                        galdeno.Modules.ContentPro.Components.ContentData eContent = cc.GetArticlesd(ordenJSON[i]);
                        eContent.Sort = i;
                        cc.UpdateArticles(eContent);
                    }
            }
            catch (Exception error)
            {
            }  
          
        }
    }
}
