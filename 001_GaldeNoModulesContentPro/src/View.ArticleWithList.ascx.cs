/*
 * Renders one article in a module view, using the view's list and detail templates. It first
 * checks whether to redirect or set a canonical URL, then decides whether to show comments. If the
 * article is inside its date window, it fills a dynamic Razor model and passes it to the Razor
 * engine. The model holds the detail field values, tags, categories, author, title, dates, URL and
 * related content. Field values arrive from getxmlrazor as one flat array of alternating field IDs
 * and values.
 */
#region "Using"

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Data;
using System.Web;

using DotNetNuke.Capabilities;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Security;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.FileSystem;
using DotNetNuke.Services.Localization;
using DotNetNuke.UI.Modules;
using DotNetNuke.Security.Permissions;
using DotNetNuke.Security.Roles;

using galdeno.Modules.ContentPro.Components;
using GaldeNo.Modules.ContentPro.Components;

using DiffMatchPatch;

using DotNetNuke.Entities.Tabs;


using System.Web.UI.WebControls;
using System.Web.UI;


#endregion

namespace galdeno.Modules.ContentPro {
    /// <summary>
    /// The View class displays the content
    /// </summary>
    public partial class View : ContentProModuleBase, IActionable {
        #region "Protected"
        /// <summary>
        /// Builds and renders the detail model for art1 using the templates named by objView1;
        /// nothing is rendered when the article is outside its start/end dates.
        /// </summary>
        protected void ArticleWithListTogether(Views objView1, ContentData art1) {


            //Redirect if url for article is different from current url

            CheckRedirectOrCanonical(art1);

            // modelContent writes into this model's Content, which is what the Razor template finally
            // receives.
            var modelReg = new RazorModel();
            modelReg.Content = new Expando(false, true, null);
            dynamic modelContent = modelReg.Content;

            Collection<RazorModel> modelDataReg = new Collection<RazorModel>();
            List<ContentData> relatedContent;
            var resourceFile = Folder;
            var ctlContent = new ContentController();
            var ctlTemplates = new TemplatesController();
            var ctlFields = new FieldsController();
            var listTemplate = GetTemplate(objView1.TemplateID);
            var templateName = listTemplate.TemplateName;
            var fieldSetID = listTemplate.FieldSetID;

            // A missing "p" parameter gives 0 here, because Convert.ToInt32 returns 0 for a null
            // string; a non-numeric value throws FormatException.
            int pageN = Convert.ToInt32(Request["p"]); ;

            var ctlFieldSet = new FieldSetController();
            string path = Utilities.getPath(templateName);
            string templateFile = base.PortalSettings.HomeDirectory + resourceFile + path;
            // Sized by the list template's field set, which is read before templateName and
            // fieldSetID are replaced by the detail template's values below.
            string[] vresult = new string[ctlFields.Count(fieldSetID)];

            if (objView1.AllowComments) {
                // The comments are those of the article shown, also when the link carries no modid.
                if ((Request["id"] != null) && Request["modid"] == base.ModuleId.ToString()) {
                    this.CID.Value = Request["id"];
                }
                else {
                    this.CID.Value = art1.ContentID.ToString();
                }

                this.pnlComments.Visible = true;
                ShowComments();
            }
            else {
                this.pnlComments.Visible = false;
            }

            // get content of detail template
            var ctlDetailTemplates = new TemplatesController();
            // From here on, templateName and fieldSetID refer to the detail template, and the
            // model and related content are built from this field set.
            var detailTemplate = GetTemplate(objView1.TemplateDetailsID);
            templateName = detailTemplate.TemplateName;
            fieldSetID = detailTemplate.FieldSetID;
            var detailFieldSet = ctlFieldSet.GetFieldSetByID(ctlDetailTemplates.GetTemplated(Convert.ToInt32(objView1.TemplateDetailsID)).FieldSetID);

            // A null StartDT or EndDT leaves that side of the window open; for example, StartDT
            // yesterday and EndDT null passes, while EndDT yesterday skips rendering entirely.
            if ((art1.StartDT <= DateTime.Today || art1.StartDT == null) && (art1.EndDT >= DateTime.Today || art1.EndDT == null)) {
                #region "Default Detail Template"
                path = Utilities.getPath(templateName);
                templateFile = base.PortalSettings.HomeDirectory + resourceFile + path;
                dynamic[] result = new dynamic[ctlFields.Count(fieldSetID) * 2];

                // The array allocated above is replaced by this result: even indexes hold field
                // IDs as text and odd indexes hold the matching values.
                result = getxmlrazor(art1.ContentID, fieldSetID, objView1);

                Collection<RazorModel> modelData = new Collection<RazorModel>();

                var modelReg1 = new RazorModel();
                modelReg1.Content = new Expando(false, true, null);
                dynamic modelContent1 = modelReg1.Content;

                IEnumerable<Field> resfield = ctlFields.GetFields(fieldSetID);
                bool isexists = false;

                // Every field in the set gets a model property, so templates can refer to any
                // field; a field named "Main Image" becomes MainImage.
                foreach (var item in resfield) {
                    for (int i = 0; i < result.Length; i += 2) {

                        //FOR EACH FIELD CREATE A var IN THE CONTENT MODEL
                        if (item.FieldID.ToString() == result[i] ) {
                            // If a field ID appears twice in result, the later value overwrites
                            // the earlier one.
                            modelContent[item.FieldName.Replace(" ", "")] = result[i + 1];
                            isexists = true;
                        }

                    }
                    // Fields with no value in result become an empty string instead of being
                    // absent from the model.
                    if (!isexists) {
                    modelContent[item.FieldName.Replace(" ", "")] = "";
                    }
                    isexists = false;
                }


                //The Categories
                List<Categories> tagsList = new List<Categories>();
                List<Categories> catList = new List<Categories>();
                // GetTagsList fills both lists through the ref arguments for this article and tab.
                GetTagsList(art1.ContentID, this.TabId, ref tagsList, ref catList);

                modelContent["TagsList"] = tagsList;
                modelContent["CategoriesList"] = catList;

                //Other ContentRow Variables
                modelContent["ContentID"] = art1.ContentID;
                modelContent["Slug"] = art1.Url;

                modelContent["User"] = GetUser(art1.CreatedBy);

                modelContent["Title"] = art1.Title;
                // Convert.ToDateTime turns a null date into DateTime.MinValue, so an open-ended
                // date is still shown as a date string.
                modelContent["StartDate"] = Convert.ToDateTime(art1.StartDT).ToShortDateString();
                modelContent["EndDate"] = Convert.ToDateTime(art1.EndDT).ToShortDateString();

                //Other Model Variables (View.View variables)
                modelContent["AllowComments"] = objView1.AllowComments;
                // Writing to modelReg.Content directly reaches the same object as modelContent.
                modelReg.Content.ModulePath = this.ControlPath;

                // modelData is filled here but the engine below is given modelReg, whose Content
                // holds every value set through modelContent.
                modelData.Add(modelReg1);

                if (objView1.ModuleUrl) {
                    if (!objView1.AbsoluteUrl) {
                        // With ModuleUrl the query gets the module ID too; for ContentID 42 and
                        // ModuleID 7 it is "id=42&modid=7". AbsoluteUrl picks NavigateURL over
                        // Helper.RelativeURL.
                        modelContent["Url"] = Helper.RelativeURL(Convert.ToInt32(objView1.TabID), PortalSettings, art1.Url, "id=" + art1.ContentID + "&modid=" + objView1.ModuleID);
                    }
                    else
                        modelContent["Url"] = DotNetNuke.Common.Globals.NavigateURL(Convert.ToInt32(objView1.TabID), false, PortalSettings, "", "", art1.Url, "id=" + art1.ContentID + "&modid=" + objView1.ModuleID);

                }
                else if (!objView1.AbsoluteUrl) {

                    modelContent["Url"] = Helper.RelativeURL(Convert.ToInt32(objView1.TabID), PortalSettings, art1.Url, "id=" + art1.ContentID);
                }
                else
                    modelContent["Url"] = DotNetNuke.Common.Globals.NavigateURL(Convert.ToInt32(objView1.TabID), false, PortalSettings, "", "", art1.Url, "id=" + art1.ContentID);

                int numRel = 0;
                // A NumRelatedContent of 0 means the default of 3 related items.
                if (objView1.NumRelatedContent == 0) {
                    numRel = 3;
                }
                else {
                    numRel = objView1.NumRelatedContent;
                }

                var ctlContentCat = new ContentCategoriesController();

                IEnumerable<ContentCategories> contentCats = ctlContentCat.GetContentCategory(art1.ContentID);
                // One int column CatID with one row per category of this article;
                // GetRelatedContent takes it as the category filter.
                DataTable DataCatT = new DataTable();
                DataCatT.Columns.Add("CatID", typeof(int));
                foreach (var item in contentCats) {
                    DataCatT.Rows.Add(item.CatID);
                }
                var objVSC = new ViewSettingController();
                Helper.GetSortFieldType(objView1.OrderField);


                // Related items are fetched with the detail field set and capped at numRel.
                relatedContent = ctlContent.GetRelatedContent(DataCatT, fieldSetID, numRel).ToList();
                modelContent["RelatedContent"] = relatedContent;

                // Renders the detail template file with the model filled above.
                DoRazorEngine(templateFile, modelReg);
                #endregion
            }
        }
        #endregion
    }
}
