/*
 * Builds the model for a module's listing page and renders it through the Razor template named by
 * the view. It reads the page number, tag, category, month, year and group from the request and
 * fetches the matching articles with GetListOfArticles. It adds the active filters and the page
 * number to the page title and description, and sends out-of-range pages to Do404. For each
 * article on the current page it fills a dynamic item with the field-set values from getxmlrazor
 * plus fixed entries such as title, dates, author, comment count, tags, categories and link. The
 * items go to DoRazorEngine, then either Paging draws page links or, for scrolling views, a
 * handlebars script is registered.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Dynamic;
using System.Linq;
using System.Web;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Services.Localization;
using DotNetNuke.Services.Search;
using DotNetNuke.Entities.Modules;
using galdeno.Modules.ContentPro.Components;
using GaldeNo.Modules.ContentPro.Components;

namespace galdeno.Modules.ContentPro
{
    public partial class View : ContentProModuleBase, IActionable
    {

        /// <summary>
        ///     Populates the listing page with fields.
        /// </summary>
        /// <param name="objView1">Calling display.</param>
        protected void Listing(Components.Views objView1)
        {
            // Page-level model; its Content receives the item list, the view ID and the module
            // path once the loop below has run.
            var objRazorModel = new Components.RazorModel();
            objRazorModel.Content = new Expando();
            Collection<Components.RazorModel> colItems = new Collection<Components.RazorModel>();
            Components.ContentController objContent = new Components.ContentController();
            Components.TemplatesController objTemplates = new Components.TemplatesController();
            Components.FieldsController objFieldsController = new Components.FieldsController();
            // The template gives both the Razor file name and the field set whose fields each item
            // carries.
            Components.Templates objTemplate = GetTemplate(objView1.TemplateID);
            Components.FieldSetController objFieldSetController = new Components.FieldSetController();
            string strTemplateName = objTemplate.TemplateName;
            int iFieldSetID = objTemplate.FieldSetID;
            int iNumArticles = 0;
            string templatePath = "";
            int numRows = 0;
            int numArticlesShow = 0;
            int numArticlesCat = 0;
            int articleIndex = 0;
            List<Components.ContentData> objArticleLinks;
            templatePath = Utilities.getPath(strTemplateName);
            // Full path of the Razor template under the portal home directory, passed to
            // DoRazorEngine at the end.
            string cpPath = PortalSettings.HomeDirectory + Folder + templatePath;
            string[][] strField = new string[objFieldsController.Count(iFieldSetID)][];
            // Stays 0 when no "p" value is given; it becomes 1 further down.
            int pageNumber = 0;

            // The "p" query value is the requested page number; a value that is not an integer
            // goes to Do404.
            if (Request["p"] != null && Request["p"] != "")
            {
                if (int.TryParse(Request["p"], out pageNumber) == false)
                {
                    Do404();
                }
            }

            // numArticles is the per-page count set on the view; numArticlesShow is the loop's
            // upper bound and may be changed below.
            int numArticles = objView1.NumArticles;
            numArticlesShow = numArticles;
            int numberItems = numArticles;

            if (objView1.Paging)
            {
                // With paging on, both counts passed to GetListOfArticles are zero instead of the
                // view's per-page count.
                numberItems = 0;
            }

            objArticleLinks = GetListOfArticles(objView1, numberItems, numberItems, Request["cptag"], Request["cpcat"], Request["month"], Request["year"], pageNumber, Request["groupid"]);
            numRows = 0;
            iNumArticles = 0;

            if (pageNumber == 0)
            {
                pageNumber = 1;
                articleIndex = 0;
            }
            else
            {
                // Zero-based start of the requested page, for example page 3 with 10 per page
                // gives 3*10-10 = 20, the 21st article.
                articleIndex = (pageNumber * objView1.NumArticles) - objView1.NumArticles;
            }

            if (Request["cpcat"] != null && Request["cpcat"] != "")
            {
                // Hyphens become spaces in the title, so a category value "web-design" adds " -
                // web design".
                BasePage.Title += " - " + Request["cpcat"].Replace("-", " ");
                BasePage.Description += " - " + Request["cpcat"].Replace("-", " ");
            }

            if (Request["cptag"] != null && Request["cptag"] != "")
            {
                BasePage.Title += " - " + Request["cptag"].Replace("-", " ");
                BasePage.Description += " - " + Request["cptag"].Replace("-", " ");
            }

            if (Request["month"] != null && Request["month"] != "")
            {
                BasePage.Title += " - " + Request["month"];
                BasePage.Description += " - " + Request["month"];
            }

            if (Request["year"] != null && Request["year"] != "")
            {
                BasePage.Title += " - " + Request["year"];
                BasePage.Description += " - " + Request["year"];
            }

            if (pageNumber > 1)
            {
                // Page 1 adds nothing, so the first page keeps the plain title.
                BasePage.Title += " - Page " + pageNumber;
                BasePage.Description += " - Page " + pageNumber;
            }

            // A page whose start index lies at or beyond the number of articles found goes to Do404;
            // the first page of an empty list is shown empty.
            if (objArticleLinks != null && articleIndex > 0 && articleIndex >= objArticleLinks.Count())
            {
                Do404();
            }

            if (objView1.NumArticles == 0)
            {
                // With no per-page count set, the view is treated as one page; numArticlesCat
                // stays 0, so items are only added if the block below sets it from the list size.
                numRows = 1;
                numArticlesShow = 2;
            }
            else
            {
                numArticlesCat = objView1.NumArticles;

                if (objArticleLinks != null)
                {
                    // Decimal division keeps the fraction before rounding up, for example 25
                    // articles at 10 per page gives 2.5, so 3 pages.
                    numRows = Convert.ToInt32(Math.Ceiling(Convert.ToDecimal(objArticleLinks.Count()) / Convert.ToDecimal(objView1.NumArticles)));
                }
            }     
                        
            // Convert.ToInt32 turns a missing modid into 0; the block runs when the request
            // targets this module, carries no modid, or the list spans more than one page.
            if (Convert.ToInt32(Request["modid"]) == ModuleId || Request["modid"] == null || numRows > 1)
            {
                if (numRows == 1)
                {
                    if (objFieldSetController.GetFieldSetByID(objView1.ListFieldSetID).FSetTypeID == 2 || objFieldSetController.GetFieldSetByID(objView1.ListFieldSetID).FSetTypeID == 3)
                    {
                        // iNumArticles is still 0 here, so for list field sets of type 2 or 3 the
                        // loop below adds no items.
                        numArticlesShow = iNumArticles;
                        numArticlesCat = iNumArticles;
                    }
                    else
                    {
                        if (objArticleLinks != null)
                        {
                            // On a single page every article found is shown.
                            numArticlesShow = objArticleLinks.Count();
                            numArticlesCat = objArticleLinks.Count();
                        }
                        else
                        {
                            numArticlesShow = 0;
                            numArticlesCat = 0;
                        }

                    }
                }

                if (objArticleLinks != null && objArticleLinks.Count() == 0)
                {
                    // An empty list gives a loop bound of 0, so no items are built.
                    numArticlesShow = 0;
                }
            }

            if(objArticleLinks != null)
            {
                // i is one-based and counts the items placed on this page; articleIndex is the
                // matching index into objArticleLinks and moves forward with it.
                for (int i = 1; i <= numArticlesShow; i++)
                {
                    // numArticlesCat caps how many items are actually placed, even when
                    // numArticlesShow is larger.
                    if (i <= numArticlesCat)
                    {
                        var objItem = objArticleLinks[articleIndex];
                        dynamic[] strArticles = new dynamic[objFieldsController.Count(iFieldSetID) * 2];
                        // The result holds pairs: an even index has a field ID as a string and the
                        // next index has that field's value.
                        strArticles = getxmlrazor(objItem.ContentID, iFieldSetID, objView1);

                        var objRazorModel2 = new Components.RazorModel();
                        objRazorModel2.Content = new Expando();
                        var itemContent = objRazorModel2.Content;

                        var columns = objFieldsController.GetFields(iFieldSetID);

                        foreach (Components.Field f in columns)
                        {
                            bool found = false;

                            // If a field ID occurs twice, the later value wins.
                            for (int j = 0; j < strArticles.Length; j += 2)
                            {
                                if (f.FieldID.ToString() == strArticles[j])
                                {
                                    // Spaces are removed so the name works as a member in the
                                    // template, for example "Main Image" becomes "MainImage".
                                    itemContent[f.FieldName.Replace(" ", "")] = strArticles[j + 1];
                                    found = true;
                                }
                            }

                            if (!found)
                            {
                                // Every field of the set gets a key, so a template can read a
                                // field the article has no value for and get an empty string.
                                itemContent[f.FieldName.Replace(" ", "")] = "";
                            }

                            found = false;
                        }

                        itemContent["ContentID"] = objItem.ContentID;
                        itemContent["User"] = GetUser(objItem.CreatedBy);
                        itemContent["Title"] = objItem.Title;
                        // ToShortDateString uses the current culture's short date format.
                        itemContent["StartDate"] = Convert.ToDateTime(objItem.StartDT).ToShortDateString();
                        itemContent["EndDate"] = Convert.ToDateTime(objItem.EndDT).ToShortDateString();
                        itemContent["AllowComments"] = objView1.AllowComments;
                        // Set on the page model rather than on the item, so it is the same for
                        // every iteration.
                        objRazorModel.Content.ModulePath = ControlPath;

                        if (objView1.AllowComments)
                        {
                            Components.CommentsController objComment = new Components.CommentsController();
                            // The count is looked up per article, one call per item on the page.
                            int comments = objComment.CountCommentsForContent(objItem.ContentID);
                            itemContent["CommentsNumber"] = comments;
                        }
                        else
                        {
                            itemContent["CommentsNumber"] = 0;
                        }

                        List<Components.Categories> tagsList = new List<Components.Categories>();
                        List<Components.Categories> catList = new List<Components.Categories>();
                        // GetTagsList fills both lists through ref for this article on the current
                        // tab.
                        GetTagsList(objItem.ContentID, TabId, ref tagsList, ref catList);

                        itemContent["TagsList"] = tagsList;
                        itemContent["CategoriesList"] = catList;

                        // When ModUrl is set, the link also carries the module ID, for example
                        // "id=42&modid=7", so the target page can match "modid" in the check
                        // above.
                        if (ModUrl)
                        {
                            if (objView1.AbsoluteUrl == false)
                            {
                                itemContent["Url"] = Components.Helper.RelativeURL(Convert.ToInt32(objView1.TabID),
                                    PortalSettings, objItem.Url, "id=" + objItem.ContentID + "&modid=" + objView1.ModuleID);
                            }
                            else
                            {
                                // NavigateURL builds a full link to the view's tab instead of the
                                // relative form built by Helper.RelativeURL.
                                itemContent["Url"] = Globals.NavigateURL(Convert.ToInt32(objView1.TabID), false, PortalSettings, "",
                                    "",
                                    objItem.Url, "id=" + objItem.ContentID + "&modid=" + objView1.ModuleID);
                            }
                        }
                        else
                        {
                            if (objView1.AbsoluteUrl == false)
                            {
                                itemContent["Url"] = Components.Helper.RelativeURL(Convert.ToInt32(objView1.TabID),
                                    PortalSettings, objItem.Url, "id=" + objItem.ContentID);
                            }
                            else
                            {
                                itemContent["Url"] = Globals.NavigateURL(Convert.ToInt32(objView1.TabID), false, PortalSettings, "",
                                    "", objItem.Url, "id=" + objItem.ContentID);
                            }
                        }

                        colItems.Add(objRazorModel2);
                        // articleIndex moves with i, so the next item reads the next article in
                        // the list.
                        articleIndex++;
                        if (articleIndex == objArticleLinks.Count())
                        {
                            // Setting i to the bound ends the loop once the last article has been
                            // used, so articleIndex never reads past the list.
                            i = numArticlesShow;
                        }
                        if (i >= numArticlesCat)
                        {
                            // Stops once numArticlesCat items are placed, for example 10 per page
                            // ends after the tenth item.
                            i = numArticlesShow;
                        }
                    }
                }

                objRazorModel.Content["List"] = colItems;
                objRazorModel.Content["View"] = objView1.ViewID;

                // The template is rendered before the page links, so paging output follows the
                // list.
                DoRazorEngine(cpPath, objRazorModel);
                if (!objView1.Scrolling)
                {
                    if (objView1.Paging)
                    {
                        // numRows is the page count worked out above and pageNumber is at least 1
                        // by this point.
                        Paging(numRows, pageNumber, objView1);
                    }
                }
                else
                {
                    // Scrolling views get no paging control; the handlebars script is registered
                    // on the parent page instead.
                    DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/handlebars/handlebars-v4.0.11.js");
                }
            }
        }

    }
}
