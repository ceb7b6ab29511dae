/*
 * Renders a list of categories or tags, each with its content count and a link, through a Razor
 * template chosen by a view's settings. TagCat loads the view's template, fetches the count rows,
 * and builds one model item per row. It collects the items under the main model's List member and
 * passes that model with the template's folder path to DoRazorEngine.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Web.UI.WebControls;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;
using DotNetNuke.Common;
using DotNetNuke.Entities.Tabs;
using System.Web;
using GaldeNo.Modules.ContentPro.Components;
using HtmlAgilityPack;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Profile;

namespace galdeno.Modules.ContentPro
{
    public partial class View : ContentProModuleBase, IActionable
    {
        /// <summary>
        /// Builds the list model for one view, with categories or tags picked by CategoryTag, and
        /// renders it with the view's template.
        /// </summary>
        protected void TagCat(Components.Views objView1)
        {
            RazorModel recordMain = new RazorModel();
            recordMain.Content = new Expando(false, true);
            dynamic content = recordMain.Content;
            Collection<RazorModel> blockList = new Collection<RazorModel>();
            ContentController objContentController = new ContentController();
            TemplatesController objTemplatesController = new TemplatesController();
            FieldsController objFieldsController = new FieldsController();
            var ObjViewTemplate1 = GetTemplate(objView1.TemplateID);
            string template1 = ObjViewTemplate1.TemplateName;
            int fieldset1 = ObjViewTemplate1.FieldSetID;
            // Convert.ToInt32 gives 0 when the "p" query value is absent and throws
            // FormatException when it is not numeric.
            int pagenumber = Convert.ToInt32(Request["p"]);
            int index = 0;
            FieldSetController objFieldSet = new FieldSetController();
            int countrec = 0;
            var path = Utilities.getPath(template1);
            // The template's folder is the portal home directory plus Folder plus the path that
            // Utilities.getPath derives from the template name.
            string temp_root = PortalSettings.HomeDirectory + Folder + path;

            string[][] str = new string[objFieldsController.Count(fieldset1)][];

            CategoriesController objCategoriesController = new CategoriesController();
            ObjViewTemplate1 = GetTemplate(objView1.TemplateID);
            template1 = ObjViewTemplate1.TemplateName;
            fieldset1 = ObjViewTemplate1.FieldSetID;
            path = Utilities.getPath(template1);
            temp_root = PortalSettings.HomeDirectory + Folder + path;

            CountCategoriesContentController objCountCategoriesContentController = new CountCategoriesContentController();
            IEnumerable<CountCategoriesContent> objCountCategoriesContent = null;
            string param = "";
            // When CategoryTag is false, count rows of kind 0 are fetched and links use "cpcat=";
            // otherwise kind 1 is used with "cptag=". Both kinds are filtered by CategoryTagFSet.
            if (!objView1.CategoryTag)
            {
                objCountCategoriesContent = objCountCategoriesContentController.GetCountCategoriesContent(0, objView1.CategoryTagFSet);
                objCategoriesController.GetOnlyCategories();
                param = "cpcat=";
            }
            else
            {
                objCountCategoriesContent = objCountCategoriesContentController.GetCountCategoriesContent(1, objView1.CategoryTagFSet);
                objCategoriesController.GetTags();
                param = "cptag=";
            }
            // The rows are copied to a list so they can be read by position through index.
            List<CountCategoriesContent> objCountCategoriesContents = objCountCategoriesContent.ToList();
            int counter = objCountCategoriesContents.Count();
            for (int p = 1; p <= objCountCategoriesContent.Count(); p++)
            {
                if (index <= counter)
                {
                    CountCategoriesContent categoryCount = objCountCategoriesContents[index];

                    RazorModel recordSub = new RazorModel();
                    recordSub.Content = new Expando(false, true);
                    dynamic item = recordSub.Content;

                    item["CatID"] = categoryCount.CatID;
                    item["CatName"] = categoryCount.CatName;
                    item["Count"] = categoryCount.Count;
                    // With AbsoluteUrl off, links come from Helper.RelativeURL; with it on,
                    // Globals.NavigateURL builds the tab's URL. Both get the query pair, such as
                    // "cpcat=" plus CatUrl.
                    if (!objView1.AbsoluteUrl)
                    {
                        item["Url"] = Helper.RelativeURL(Convert.ToInt32(objView1.TabID), PortalSettings, "", param + categoryCount.CatUrl);
                    }
                    else
                    {
                        item["Url"] = Globals.NavigateURL(Convert.ToInt32(objView1.TabID), false, PortalSettings, "", "", "", new String[] { param + categoryCount.CatUrl });
                    }

                    blockList.Add(recordSub);
                    index++;
                    // Ends the loop after the last row. With 3 rows, index goes 0, 1, 2; after the
                    // third item index is 3, p is set to 3, and p++ then stops the loop. When
                    // there are no rows, the loop body never runs and List is empty.
                    if (index >= objCountCategoriesContents.Count())
                    {
                        p = counter;
                    }
                }
            }
            // The template reads the items through List; each item exposes CatID, CatName, Count
            // and Url.
            content.List = blockList;
            DoRazorEngine(temp_root, recordMain);
        }
    }
}
