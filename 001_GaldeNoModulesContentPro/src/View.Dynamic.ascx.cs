/*
 * Renders the detail view of one content item whose ID comes from the request's "id" value, using
 * a Razor template chosen by the view settings. It loads the item, optionally shows its comments
 * panel, and sets the page title and SEO metadata. If the item is inside its start/end date
 * window, it fills a dynamic Expando with each field's value, URL, tags, categories, dates and
 * related items, and adds Open Graph meta tags to the page head. It then hands the model to
 * DoRazorEngine with a template path built under the portal home directory. A missing item leads
 * to Do404.
 */
#region
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Web;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using DotNetNuke.Common;
using DotNetNuke.Framework;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Services.Exceptions;
using galdeno.Modules.ContentPro.Components;
using Content = GaldeNo.Modules.ContentPro.Components;
using Views = galdeno.Modules.ContentPro.Components.Views;
using System.Linq;
using Microsoft.VisualBasic;

#endregion

namespace galdeno.Modules.ContentPro
{
    public partial class View : ContentProModuleBase, IActionable
    {
        /// <summary>
        /// objView1 supplies the template ID, the comment, meta and related-content flags, the
        /// ordering field and the tab used to build the detail URL.
        /// </summary>
        protected void Dynamic(Views objView1)
        {
            var objRazorModel = new RazorModel();

            objRazorModel.Content = new Content.Expando();
            // ContentObject is a dynamic view of objRazorModel.Content, so every indexer write
            // below ends up in the model passed to DoRazorEngine.
            dynamic ContentObject = objRazorModel.Content;
            var c = new Collection<RazorModel>();
            var ctlContent = new ContentController();
            var ctlFields = new FieldsController();
            var ctlFieldSet = new FieldSetController();

            int contentId;
            // When TryParse fails, contentId is set to 0 and Do404 is called.
            if (!int.TryParse(Request["id"], out contentId))
            {
                Do404();
            }

            // The comments panel stays hidden unless the item is found and the view allows
            // comments.
            pnlComments.Visible = false;

            Templates objtemplate = GetTemplate(objView1.TemplateDetailsID);
            var templatename = objtemplate.TemplateName;
            int intfieldset = objtemplate.FieldSetID;

            var objContent = ctlContent.GetArticlesd(contentId);

            if (objContent != null)
            {
                if (objView1.AllowComments)
                {
                    // CID receives the content ID as text before ShowComments runs.
                    CID.Value = contentId.ToString();
                    pnlComments.Visible = true;
                    ShowComments();
                }

                CheckRedirectOrCanonical(objContent);
                var head = Page.Header;
                ((CDefault) Page).Title = objContent.Title;
                //Set SEO
                if (objView1.UseMeta)
                {
                    // A non-empty MetaTitle replaces Title, but Description and KeyWords are
                    // assigned even when they are null or empty.
                    if (objContent.MetaTitle != null && objContent.MetaTitle != "")
                    {
                        ((CDefault)Page).Title = objContent.MetaTitle;
                    }
                    BasePage.Description = objContent.MetaDescription;
                    BasePage.KeyWords = objContent.MetaKeywords;
                }
                var ctlMetadataField = new MetadataFieldsController();
                var ctlMetadata = new MetadataController();
                // The article is rendered only inside its date window; a null date leaves that side open.
                if ((objContent.StartDT <= DateTime.Now || objContent.StartDT == null) &&
                    (objContent.EndDT >= DateTime.Now || objContent.EndDT == null))
                {
                    string path = Utilities.getPath(templatename);
                    // The path is joined by plain concatenation, so any separators must come from
                    // HomeDirectory, Folder and path themselves.
                    string savename = PortalSettings.HomeDirectory + Folder + path;
                    var RazorData = new dynamic[ctlFields.Count(intfieldset)*2];
                    RazorData = getxmlrazor(contentId, intfieldset, objView1);
                    var l = new Collection<RazorModel>();
                    var objIRazorModel = new RazorModel();
                    objIRazorModel.Content = new Content.Expando();
                    dynamic IContentObject = objIRazorModel.Content;
                    IEnumerable<Field> itemArray = ctlFields.GetFields(intfieldset);

                    bool fieldFound = false;
                    string urldetail = "";
                    string metavalue = "";
                    // Each field becomes a key with its spaces removed, so a field named "Main
                    // Image" is read in the template as MainImage.
                    foreach (Field Field in itemArray)
                    {
                        metavalue = "";
                        // RazorData holds flat pairs: an even index is a field ID as a string and
                        // the next index is its value, so the loop steps by two and reads i + 1.
                        for (int i = 0; i < RazorData.Length; i++, i++)
                        {
                            // The inner loop never breaks, so if a field ID appears in more than
                            // one pair, the last pair's value is the one kept.
                            if (Field.FieldID.ToString() == RazorData[i])
                            {
                                ContentObject[Field.FieldName.Replace(" ", "")] = RazorData[i + 1];
                                metavalue = RazorData[i + 1];
                                fieldFound = true;
                            }
                        }

                        // Fields with no stored value still get an empty string, so the template
                        // can read every field name of the field set.
                        if (fieldFound != true)
                        {
                            ContentObject[Field.FieldName.Replace(" ", "")] = "";
                        }
                        fieldFound = false;

                        // Add MetaField Override Content
                        if (objView1.UseMeta)
                        {
                            // A meta tag is emitted only when the field is mapped to a metadata
                            // entry and a value was found for it.
                            if (ctlMetadataField.GetField(Field.FieldID) != null && metavalue != "")
                            {
                                var meta = new HtmlMeta();
                                meta.Attributes.Add("property",
                                    ctlMetadata.GetMetadata(ctlMetadataField.GetField(Field.FieldID).MetadataID).Name);
                                if (ctlMetadata.GetMetadata(ctlMetadataField.GetField(Field.FieldID).MetadataID).Name ==
                                    "og:image")
                                {
                                    metavalue = Request.Url.Scheme + "://" + Request.Url.Authority + metavalue;
                                }
                                meta.Content = metavalue;
                                head.Controls.Add(meta);
                            }
                        }
                    }

                    c.Add(objIRazorModel);
                    // List is a collection holding the single objIRazorModel.
                    ContentObject["List"] = c;

                    // The detail URL points at the view's tab, with the item's Url as the page
                    // name and its ContentID as the id parameter.
                    urldetail = DotNetNuke.Common.Globals.NavigateURL(Convert.ToInt32(objView1.TabID), false, PortalSettings, "", "",
                        objContent.Url, "id=" + objContent.ContentID);
                    ContentObject["Url"] = urldetail;

                    //og:url
                    if (objView1.UseMeta)
                    {
                        var meta = new HtmlMeta();
                        meta.Attributes.Add("property", "og:url");
                        meta.Content = urldetail;
                        head.Controls.Add(meta);
                    }

                    var tagsList = new List<Categories>();
                    var catList = new List<Categories>();
                    // GetTagsList fills both lists through their ref parameters.
                    GetTagsList(objContent.ContentID, TabId, ref tagsList, ref catList);
                    ContentObject["TagsList"] = tagsList;
                    ContentObject["CategoriesList"] = catList;

                    ContentObject["ContentID"] = objContent.ContentID;
                    ContentObject["Slug"] = objContent.Url;
                    ContentObject["User"] = GetUser(objContent.CreatedBy);
                    // Convert.ToDateTime turns a null date into DateTime.MinValue, so an
                    // open-ended item shows that minimum date rather than a blank.
                    ContentObject["StartDate"] = Convert.ToDateTime(objContent.StartDT).ToShortDateString();
                    ContentObject["EndDate"] = Convert.ToDateTime(objContent.EndDT).ToShortDateString();
                    ContentObject["Title"] = objContent.Title;


                    ContentObject["AllowComments"] = objView1.AllowComments;
                    // Related Content
                    if (objView1.RelatedContent)
                    {
                        int NumRelatedContent = 0;
                        // A configured count of 0 falls back to three related items.
                        if (objView1.NumRelatedContent == 0)
                        {
                            NumRelatedContent = 3;
                        }
                        else
                        {
                            NumRelatedContent = objView1.NumRelatedContent;
                        }
                        var ctlContentCat = new ContentCategoriesController();
                        IEnumerable<ContentCategories> contentCat = ctlContentCat.GetContentCategory(
                            objContent.ContentID);
                        // The item's category IDs are collected into a one-column int table that
                        // GetRelatedContent receives together with the field set and the count.
                        var tblIDs = new DataTable();
                        tblIDs.Columns.Add("CatID", typeof (int));
                        foreach (ContentCategories category in contentCat)
                        {
                            tblIDs.Rows.Add(category.CatID);
                        }
                        
                        var ctlViewSetting = new ViewSettingController();
                            Helper.GetSortFieldType(objView1.OrderField);

                        // ToList materializes the related items, so the template enumerates a
                        // fixed list.
                        var items = ctlContent.GetRelatedContent(tblIDs, intfieldset, NumRelatedContent).ToList();
                        ContentObject["RelatedContent"] = items;
                    }


                    // ModulePath lets the template refer to files under the module's control path.
                    objRazorModel.Content.ModulePath = ControlPath;
    
                    // Rendering happens only after every key has been set, because the template
                    // reads them all from this one model.
                    DoRazorEngine(savename, objRazorModel);
                }
            }
            else
            {
                // An item that does not exist leads to Do404.
                Do404();
            }
        }
    }
}
