/*
 * Renders one article for a content view. It resolves the view's template and picks the article,
 * either from the request's id when modid names this module or from the view's configured
 * ContentID. If the article's date window covers today, it fills the dynamic Content of a
 * RazorModel with the article's field values, tags, categories, dates, URL and optional related
 * content. It then hands that model and the template folder path to DoRazorEngine. The comment
 * panel is shown or hidden before the article is looked up, and page meta is written only when the
 * view enables it.
 */
using GaldeNo.Modules.ContentPro.Components;
using galdeno.Modules.ContentPro.Components;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;

namespace galdeno.Modules.ContentPro {
    public partial class View : ContentProModuleBase, DotNetNuke.Entities.Modules.IActionable {

        protected void PresetArticle(galdeno.Modules.ContentPro.Components.Views objView1)
        {
            // RM is the model given to the Razor engine, and content is its dynamic Expando, so
            // each content[...] assignment below becomes a value the template can read.
            var RM = new RazorModel();
            RM.Content = new Expando();
            dynamic content = RM.Content;
            Collection<RazorModel> tmps = new Collection<RazorModel>();

            #region Declarations
            List<ContentData> relatedcontent;
            var ctlContent = new ContentController();
            var objTmp = new TemplatesController();

            var fc = new FieldsController();

            string templateName = null;
            int fieldSetId = 0;
            int xmlFieldSetId = 0;
            #endregion
            // This first lookup uses TemplateID, but the template is looked up again further down,
            // and its name and field set replace the values read here.
            Templates objTemplate = GetTemplate(objView1.TemplateID);
            templateName = objTemplate.TemplateName;
            fieldSetId = objTemplate.FieldSetID;
            xmlFieldSetId = objTemplate.FieldSetID;

            FieldSetController fsc = new FieldSetController();

            var folderpath = Utilities.getPath(templateName);
            var Path = PortalSettings.HomeDirectory + Folder + folderpath;
            string[][] PlaceRazor = new string[fc.Count(fieldSetId)][];
            //check to see if comments are enabled
            if (objView1.AllowComments)
            {
                // The request id is accepted only when modid equals this module's ID. For example,
                // ?id=42&modid=15 makes module 15 use 42, while module 16 on the same page falls
                // back to its configured ContentID.
                if (Request["id"] != null && Request["modid"] == ModuleId.ToString())
                {
                    CID.Value = Request["id"];
                }
                else
                {
                    CID.Value = objView1.ContentID.ToString();
                }

                this.pnlComments.Visible = true;
                ShowComments();
            }
            else
            {
                this.pnlComments.Visible = false;
            }
            TemplatesController ctlTemplates = new TemplatesController();

            // Dynamic views render the single article with the TemplateDetailsID template, and its
            // name and field set then decide both the fields loaded and the Razor template folder.
            if (objView1.Dynamic)
            {
                objTemplate = GetTemplate(objView1.TemplateDetailsID);
            }

            else
            {
                objTemplate = GetTemplate(objView1.TemplateID);
            }
            templateName = objTemplate.TemplateName;
            fieldSetId = objTemplate.FieldSetID;
            xmlFieldSetId = objTemplate.FieldSetID;
            fsc.GetFieldSetByID(ctlTemplates.GetTemplated(objView1.TemplateID).FieldSetID);

            ContentData objCurCnt = null;


            if (Request["id"] != null && Request["modid"] == ModuleId.ToString())
            {
                // Convert.ToInt32 throws a FormatException if the id query value is not numeric.
                objCurCnt = ctlContent.GetArticlesd(Convert.ToInt32(Request["id"]));
            }
            else
            {
                objCurCnt = ctlContent.GetArticlesd(Convert.ToInt32(objView1.ContentID));
            }


            // When no article is found, nothing is rendered and no meta is set.
            if (objCurCnt != null)
            {
                CheckRedirectOrCanonical(objCurCnt);

                // Null start or end dates count as open-ended. The comparisons use today at
                // midnight, so a start value carrying a time later today is not shown until
                // tomorrow, while an end value of today is still shown all day.
                if ((objCurCnt.StartDT <= DateTime.Today || (objCurCnt.StartDT == null)) && ((objCurCnt.EndDT >= DateTime.Today) || (objCurCnt.EndDT == null)))
                {
                    #region WhilePassing
                    var folderPath = Utilities.getPath(templateName);
                    var path = PortalSettings.HomeDirectory + Folder + folderPath;
                    dynamic[] razorData = new dynamic[fc.Count(fieldSetId) * 2];
                    // The result is a flat array of field ID and value pairs for this article's
                    // field set.
                    razorData = getxmlrazor(objCurCnt.ContentID, xmlFieldSetId,objView1);

            

                    var fieldSets = fc.GetFields(fieldSetId);
                    Collection<RazorModel> tmps12 = new Collection<RazorModel>();
                    RazorModel RM1 = new RazorModel(); RM1.Content = new GaldeNo.Modules.ContentPro.Components.Expando();
                    dynamic content1 = RM1.Content;
                    bool checkField = false;
                    foreach (Field objField in fieldSets)
                    {
                        // razorData holds pairs laid out as field ID then value, so the index
                        // steps by two and razorData[i + 1] is the value for razorData[i]. An
                        // odd-length array would read past the end on the last pair.
                        for (int i = 0; i < razorData.Length; i++, i++)
                        {
                            // The field ID is compared as a string against the stored ID.
                            if (objField.FieldID.ToString() == razorData[i])
                            {

                                content[objField.FieldName.Replace(" ", "")] = razorData[i + 1];
                                checkField = true;
                            }

                        }
                        // A field with no stored value gets an empty string, so every field of the
                        // set has an entry in the model, keyed by its name with spaces removed
                        // ("Sub Title" becomes "SubTitle").
                        if (!checkField)
                        {
                            content[objField.FieldName.Replace(" ", "")] = "";

                        }
                        // The flag is reset so each field's match is judged on its own.
                        checkField = false;
                      
                    }
                    List<Categories> tagsList = new List<Categories>();
                    List<Categories> catList = new List<Categories>();
                    GetTagsList(objCurCnt.ContentID, TabId, ref tagsList, ref catList);
                    content["TagsList"] = tagsList;
                    content["CategoriesList"] = catList;
                    content["ContentID"] = objCurCnt.ContentID;
                    content["Slug"] = objCurCnt.Url;
                    content["User"] = GetUser(objCurCnt.CreatedBy);

                    content["Title"] = objCurCnt.Title;
                    // For a null date, Convert.ToDateTime gives DateTime.MinValue, so an
                    // open-ended date is written as that minimum date in the current culture's
                    // short format.
                    content["StartDate"] = Convert.ToDateTime(objCurCnt.StartDT).ToShortDateString();
                    content["EndDate"] = Convert.ToDateTime(objCurCnt.EndDT).ToShortDateString();
                    content["AllowComments"] = objView1.AllowComments;
                    RM.Content.ModulePath = ControlPath;

                    tmps12.Add(RM1);
                    // Adding modid lets the matching module accept the id through the check at the
                    // start of this method. Without it, that check fails and the target module
                    // shows its configured article instead.
                    if (objView1.ModuleUrl)
                        content["Url"] = DotNetNuke.Common.Globals.NavigateURL(Convert.ToInt32(objView1.TabID), false, PortalSettings, "", "", objCurCnt.Url, "id=" + objCurCnt.ContentID + "&modid=" + objView1.ModuleID);
                    else
                        content["Url"] = DotNetNuke.Common.Globals.NavigateURL(Convert.ToInt32(objView1.TabID), false, PortalSettings, "", "", objCurCnt.Url, "id=" + objCurCnt.ContentID);





                    if (objView1.RelatedContent)
                    {
                        int numContent = 0;

                        // A setting of 0 means the default of three related items.
                        if (objView1.NumRelatedContent == 0)
                        {
                            numContent = 3;
                        }
                        else
                        {
                            numContent = objView1.NumRelatedContent;
                        }



                        ContentCategoriesController ctlContentCat = new ContentCategoriesController();
                        IEnumerable<ContentCategories> contentCats = ctlContentCat.GetContentCategory(objCurCnt.ContentID);
                        // The article's categories are passed as a one-column CatID table,
                        // together with the field set and the count, to select related content.
                        DataTable table = new DataTable();
                        table.Columns.Add("CatID", typeof(int));
                        foreach (ContentCategories item in contentCats)
                        {
                            table.Rows.Add(item.CatID);
                        }


                        ViewSettingController vc = new ViewSettingController();

                        Components.Helper.GetSortFieldType(objView1.OrderField);
                        relatedcontent = ctlContent.GetRelatedContent(table, fieldSetId, numContent).ToList();

                        content["RelatedContent"] = relatedcontent;

                    }

                    if (objView1.UseMeta)
                    {
                        // Make sure content is not empty before trying to write it out(prevents exceptions)
                        if (objCurCnt.MetaTitle != null && objCurCnt.MetaTitle != "")
                        {
                            ((DotNetNuke.Framework.CDefault)Page).Title = objCurCnt.MetaTitle;
                        }

                        // Unlike the title, the description and keywords are assigned even when
                        // empty or null.
                        BasePage.Description = objCurCnt.MetaDescription;
                        BasePage.KeyWords = objCurCnt.MetaKeywords;
                    }
                    // The template folder path and RM are handed to the Razor engine, which
                    // produces the output for this view.
                    DoRazorEngine(path, RM);
                    #endregion
                }
            }

        }


    }
}
