/*
 * Web API endpoints for a drag-and-drop sorting view, plus a read-only category list. The two sort
 * endpoints need module edit rights. Each takes a posted JSON array of ids in their new order and
 * saves each element's array position as that record's Sort value, one load-and-update per id. Any
 * exception ends the loop and is discarded, so records updated before the failure keep their new
 * Sort values. GetTree only needs an authenticated caller.
 */
namespace GaldeNo.Modules.ContentPro.Controllers
{
    using galdeno.Modules.ContentPro.Components;
    using System;
    using System.Linq;
    using System.Web.Http;
    using DotNetNuke.Entities.Portals;
    using DotNetNuke.Web.Api;


    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.HtmlControls;
    using DotNetNuke;
    using System.Web.Script.Serialization;

    public class DragAndDropAPIController : DnnApiController
    {

        [DnnModuleAuthorize(AccessLevel = DotNetNuke.Security.SecurityAccessLevel.Edit)]
        [HttpPost]
        public void SaveOrder(object input)
        {
            try
            {
                // The posted body's string form must be a JSON integer array; for [7,3,9], field 7
                // gets Sort 0, field 3 gets 1 and field 9 gets 2.
                int[] order = new JavaScriptSerializer().Deserialize<int[]>(input.ToString());

                for (int i = 0; i < order.Length; i++)
                {
                    FieldsController fc = new FieldsController();
                    // Ids are narrowed to Int16 for this lookup, so an id above 32767 throws
                    // OverflowException and stops the loop.
                    Field f = fc.GetFieldsd(Convert.ToInt16(order[i]));
                    f.Sort = i;
                    fc.UpdateFields(f);
                }
            }
            catch (Exception)
            {
            }
        }

        [DnnModuleAuthorize(AccessLevel = DotNetNuke.Security.SecurityAccessLevel.Edit)]
        [HttpPost]
        public void SaveOrderArt(object input)
        {
            try
            {
                // Same scheme as SaveOrder, applied to articles, with the id passed as a full int.
                int[] order = new JavaScriptSerializer().Deserialize<int[]>(input.ToString());

                for (int i = 0; i < order.Length; i++)
                {
                    ContentController fc = new ContentController();
                    ContentData f = fc.GetArticlesd(order[i]);
                    f.Sort = i;
                    fc.UpdateArticles(f);
                }
            }
            catch (Exception)
            {
            }
        }

        [DnnAuthorize]
        [HttpGet]
        public CategoriesData GetTree()
        {
            CategoriesController cc = new CategoriesController();
            // Wrapping the list gives the response a single data member holding the category
            // array.
            return new CategoriesData { data = cc.GetOnlyCategories().ToList() };
        }
    }
}
