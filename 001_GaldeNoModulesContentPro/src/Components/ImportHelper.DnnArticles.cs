/*
 * Copies the tags, categories, custom field definitions, posts, post-category and post-tag links
 * and comments of one source article module into the content system. All posts go into one new
 * field set, whose id is returned. Work runs in a fixed order: tags and categories first, then the
 * field set and its fields, then each post with its links and comments, because later steps look
 * up ids made by earlier ones. Hashtables map old ids to new ones, and an array of fields built up
 * front lines up by index with each post's value array. It also appends rewrite-map entries from
 * old article URLs to new ones into a config file in the portal home directory.
 */
using System;
using System.Linq;
using System.Text;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using DotNetNuke.Data;
using DotNetNuke.Framework;
using DotNetNuke.Services.Log.EventLog;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Host;
using DotNetNuke.Services.FileSystem;
using DotNetNuke.Common;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Security;
using DotNetNuke.Security.Permissions;
using DotNetNuke.Security.Roles;
using System.Web;
using galdeno.Modules;
namespace galdeno.Modules.ContentPro.Components
{
    /// <summary>
    /// this class connect to DotNetNuke Articles database and migrate the database.
    /// </summary>
    public static partial class ImportHelper
    {
        /// <summary>
        /// To migrate DNN Articles
        /// </summary>
        /// <param name="pid">DNN Articles module permission id</param>
        /// <param name="mod">DNN Articles module id</param>
        /// <param name="FSetName">Field set name</param>
        /// <returns></returns>
        static public int ImportDNNArticles(int pid, string mod, string FSetName)
        {
            // The module id arrives as text, and a non-numeric value makes Convert.ToInt32 throw
            // before anything is written. The module's Content is used later to name the new field
            // set.
            int mid = Convert.ToInt32(mod);
            ModuleController moduleController = new ModuleController();
            ModuleInfo MInfo = moduleController.GetModule(mid);
            int getFSetID = 0;
            // hCatID maps an old category ItemID to its new CatID and is read when creating child
            // categories. hTagID is keyed the other way round, new CatID to old tag ItemID.
            Hashtable hCatID = new Hashtable(); 
            Hashtable hTagID = new Hashtable(); 
            // hContentID and hCommentID map old post and comment ids to new ones. Hashtable.Add
            // throws ArgumentException on a repeated key, so duplicate source ids stop the import.
            Hashtable hContentID = new Hashtable();
            Hashtable hCommentID = new Hashtable();
            string sourceUrl;
            ImportController import = new ImportController();
            //For Url rewrite
            StreamWriter writer = new StreamWriter(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath + "contentpro_rewritemaps_" + FSetName + ".config", true, Encoding.UTF8);
            // The writer was opened in append mode, so each run adds another complete rewriteMaps
            // block to the file named after the field set name. This opening tag is matched by the
            // closing tags written after all posts.
            String s = "<rewriteMaps> <rewriteMap name=\"Redirects\">";
            writer.WriteLine(s);

            // All database work happens inside this using block, which disposes the context when
            // the import finishes.
            using (DataContext.Instance())
            {                
                //Get DNN Articles Categories
                var getCate = import.GetDNNArticleCategories(mid);
                var gettags = import.GetDNNArticleTags(mid);
                //For new CPRO categories
                CategoriesController Catctr = new CategoriesController();
                // One Categories instance is reused for every tag and category: each property is
                // reassigned before each CreateCategory call, and its CatID is then read back as
                // the new id.
                Categories cate = new Categories();
                //DNN Articles Tags
                foreach (DNNArticle_Tag getTags in gettags)
                    if (Catctr.GetTagByName(getTags.Tag) == null)
                    {
                        cate.FieldSetID = 0;
                        cate.CatName = getTags.Tag;
                        // The description is the tag name with "Description" appended directly,
                        // e.g. tag "news" gives "newsDescription".
                        cate.CatDescription = getTags.Tag + "Description";
                        cate.ParentID = 0;
                        cate.IsTag = true;
                        cate.IsPublic = true;
                        cate.CatUrl = MakeCatUrl(getTags.Tag);
                        Catctr.CreateCategory(cate);
                        hTagID.Add(cate.CatID, getTags.ItemID);
                    }
                    else
                    {
                        int CatID = Catctr.GetTagByName(getTags.Tag).CatID;
                    }
                //DNN Articles Categories
                foreach (DNNArticle_Category getCates in getCate)
                    if (Catctr.GetCategoryByName(getCates.Title) == null)
                    {
                        //parentID = 0 or -1                        
                        if (getCates.ParentID == 0 || getCates.ParentID == -1)
                        {
                            // Source ParentID 0 or -1 both become top-level, stored as ParentID 0.
                            // Categories are handled in the order returned, so a child depends on
                            // its parent having been mapped earlier in this loop.
                            cate.FieldSetID = 0;
                            cate.CatName = getCates.Title;
                            cate.CatDescription = getCates.Description;
                            cate.ParentID = 0;
                            cate.IsTag = false;
                            cate.IsPublic = true;
                            cate.CatUrl = MakeCatUrl(getCates.Title);
                            Catctr.CreateCategory(cate);
                            hCatID.Add(getCates.ItemID, cate.CatID);
                        }
                        else
                        {
                            // A child category takes the new CatID of its parent row as its ParentID.
                            var getParent = import.GetDNNArticlesCatParent(getCates.ParentID);
                            cate.FieldSetID = 0;
                            cate.CatName = getCates.Title;
                            cate.CatDescription = getCates.Description;
                            // The parent row is fetched by the old ParentID and its ItemID is
                            // looked up in hCatID. If the parent is not mapped yet, the lookup
                            // yields null, Convert.ToInt32 gives 0, and the category is created at
                            // top level. Example: parent ItemID 4 mapped to CatID 17 gives
                            // ParentID 17.
                            cate.ParentID = Convert.ToInt32(hCatID[getParent.ItemID]);
                            cate.IsTag = false;
                            cate.IsPublic = true;
                            cate.CatUrl = MakeCatUrl(getCates.Title);
                            Catctr.CreateCategory(cate);
                            hCatID.Add(getCates.ItemID, cate.CatID);
                        }
                    }
                    else hCatID.Add(getCates.ItemID, Catctr.GetCategoryByName(getCates.Title).CatID);
                //Transfer DNN Articles Custom Fields to CPRO Field Set
                FieldSetController FSctr = new FieldSetController();
                FieldSet FSet = new FieldSet();
                // Name and description are both the given name plus the module's Content, e.g.
                // "Blog" and "News" give "Blog - News".
                FSet.FieldSetName = FSetName + " - " + MInfo.Content;
                FSet.FieldSetDescription = FSetName + " - " + MInfo.Content;
                FSet.FSetTypeID = (int)FSetType.blog;
                FSctr.CreateFieldSet(FSet);                
                //Get new CPRO FieldSetId
                getFSetID = FSet.FieldSetID;
                FieldsController FieldCtr = new FieldsController();
                //Create Field Set Data type
                //Extract, Body, Image
                Field Field1 = new Field();
                // The three fixed fields take Sort 0 to 2 and array slots 0 to 2. Each post's
                // value array uses the same slots, so the two orders must match.
                Field1.FieldSetID = getFSetID;
                Field1.FieldName = "Extract";
                Field1.TypeID = (int)FType.html;
                Field1.Sort = 0;
                FieldCtr.CreateField(Field1);
                Field Field2 = new Field();
                Field2.FieldSetID = getFSetID;
                Field2.FieldName = "Body";
                Field2.TypeID = (int)FType.html;
                Field2.Sort = 1;
                FieldCtr.CreateField(Field2);
                Field Field3 = new Field();
                Field3.FieldSetID = getFSetID;
                Field3.FieldName = "Image";
                Field3.TypeID = (int)FType.file;
                Field3.Sort = 2;
                FieldCtr.CreateField(Field3);
                int countField = 0;
                // Custom fields are counted here and enumerated again below. Both CustomFields and
                // every post's value array are sized count+3, so the later enumerations must yield
                // the same number of rows.
                countField = import.GetDNNArticleCustomFields(mid).Count();
                Field[] CustomFields = new Field[countField+3];
                CustomFields[0] = Field1;
                CustomFields[1] = Field2;
                CustomFields[2] = Field3;
                // cI is the next free array slot and also serves as the Sort value, so the first
                // custom field gets slot 3 and Sort 3.
                int cI = 3;
                //New CPRO customfield types
                var DNNCustomfields = import.GetDNNArticleCustomFields(mid);
                bool options = false;
                string[] ops=null;
                foreach (var DNNCustomfiled in DNNCustomfields)
                {
                    //getting Xml
                    XmlDocument x = new XmlDocument();
                    // Each field definition is stored as XML in Content. The XPath queries start
                    // with //, so Title and IsRequire are found anywhere in the document, not only
                    // under the second top-level node.
                    x.LoadXml(DNNCustomfiled.Content);
                    string Label = x.ChildNodes[1].SelectSingleNode("//Title").InnerText;
                    // Required defaults to "False" when IsRequire is absent. Convert.ToBoolean
                    // accepts "True" or "False" in any case and throws FormatException on other
                    // text.
                    string Required = "False";
                    if (x.ChildNodes[1].SelectSingleNode("//IsRequire") != null)
                        Required = x.ChildNodes[1].SelectSingleNode("//IsRequire").InnerText;
                    Field field = new Field();
                    field.FieldSetID = getFSetID;
                    field.FieldName = Label;
                    //For CPRO TypeId
                    switch (DNNCustomfiled.Type)
                    {
                        case "Integer": field.TypeID = (int)FType.integer; break;
                        // Decimal fields map to the same integer type as Integer fields.
                        case "Decimal": field.TypeID = (int)FType.integer; break;
                        case "DropDownList":
                            // A drop-down definition keeps its option list in the sixth child and
                            // its display style in the seventh child of the second top-level node.
                            // The style "RadioButtons" gives a radio field, and any other style
                            // gives a box field.
                            var optionList = x.ChildNodes[1].ChildNodes[5].InnerText;
                            //fro RadioButtons
                            if (x.ChildNodes[1].ChildNodes[6].InnerText == "RadioButtons")
                                field.TypeID = (int)FType.radio;
                            else
                            field.TypeID = (int)FType.box;
                            // Options are separated by ';' and each is "text,value", e.g.
                            // "Red,1;Blue,2" gives two options. ops and the options flag outlive
                            // this iteration.
                            ops=optionList.Split(';');
                            options = true;
                            break;
                        case "TextBox": field.TypeID = (int)FType.text; break;
                        case "HTML": field.TypeID = (int)FType.html; break;
                        case "Date": field.TypeID = 5; break;
                        case "HyperLink": field.TypeID = 7; break;
                    }
                    field.Sort=cI;
                    
                    field.Required = Convert.ToBoolean(Required);
                    // The field is placed in its slot, then created, and the option rows below
                    // reference field.FieldID.
                    CustomFields[cI++] = field;
                    FieldCtr.CreateField(field);
                    if (options)
                    {
                        //set field options values to db
                        foreach (string op in ops)
                        {
                            // For "\r\nBlue,2" the text becomes "Blue" and the value "2". Each
                            // option needs a comma, because Texts[1] is read without a check.
                            string[] Texts = op.Split(',');
                            FieldOptions FsetOptions = new FieldOptions();
                            FieldOptionsController FSetOptCTR = new FieldOptionsController();
                            FsetOptions.FieldID = field.FieldID;
                            FsetOptions.Text = Texts[0].Replace("\r\n", "");
                            FsetOptions.Value = Texts[1];
                            FSetOptCTR.CreateFieldOptions(FsetOptions);
                            // The flag is cleared inside the option loop, but the loop still runs
                            // over all of ops. A later field writes options only if its own type
                            // sets the flag again.
                            options = false;
                        }
                    }
                }
                //Get all dnn posts
                var getDNNPosts = import.GetDNNArticlePosts(mid);
                // The same field array goes to createxml with every post's values, so field slot n
                // pairs with FSData[n].
                IEnumerable<Field> fields = CustomFields;
                //get DNN posts
                foreach (DNNArticle_Post getDNNPost in getDNNPosts)
                {
                    //Set common content item
                    ContentController Ctr = new ContentController();
                    ContentData content = new ContentData();
                    string[] FSData;
                    // Slots 0 and 1 hold the encoded extract and body. Slot 2 holds the image file
                    // id when one is found and otherwise stays null. Slots from 3 on hold custom
                    // values.
                    FSData = new string[countField + 3];
                    //Extract and Body
                    FSData[0] = HtmlEncoder(getDNNPost.Description);
                    FSData[1] = HtmlEncoder(getDNNPost.Content);
                    // The URL is logged as an admin alert for every post, before the null check
                    // below.
                    new EventLogController().AddLog("URL", getDNNPost.URL, EventLogController.EventLogType.ADMIN_ALERT);
                    if (getDNNPost.URL != null)
                    {
                        //server is the string from URL field
                        var server = "";
                        // The URL is split into a folder path and a file name.
                        // "Images/Articles/pic.jpg" gives path "Images/Articles", with the
                        // trailing '/' trimmed, and file name "pic.jpg". A bare "pic.jpg" leaves
                        // the path empty and the name "pic.jpg".
                        var subServer = getDNNPost.URL.Split('/');
                        //The folder's path (including Url)
                        var path = "";
                        IFolderInfo folder= null;
                        if (subServer.Count() == 0)
                            folder = FolderManager.Instance.GetFolder(PortalSettings.Current.PortalId, path);
                        else
                        {
                            for (int j = 0; j < subServer.Count() - 1; j++)
                            {
                                path += subServer[j];
                                path += '/';
                            }
                            if (path != "")
                                path = path.Remove(path.Length - 1);
                            server = subServer[subServer.Count() - 1];
                            //Get the Folder Information of the Folder in PortalSetting.Current and path
                            folder = FolderManager.Instance.GetFolder(PortalSettings.Current.PortalId, path);
                            
                        }

                        //converting path/image.jpg formet to 205 like fileID formet
                        if (folder != null)
                        {
                            //Getting the Fileinfo
                            IFileInfo image = FileManager.Instance.GetFile(folder, server);
                            // The file is looked up again to read its FileId, which is stored as
                            // text in slot 2. A missing folder or file leaves the slot unset.
                            if (image != null)
                            {
                                int fileID = FileManager.Instance.GetFile(folder, server).FileId;
                                FSData[2] = fileID.ToString();
                            }
                        }
                    }
                    //offset for custom value
                    int i = 2;
                    // i is incremented before each write, so the first custom value lands in slot
                    // 3, in the same order as CustomFields. A post with no stored value for a
                    // field gets an empty string.
                    foreach (DNNArticle_CustomField getDNNCustomField in DNNCustomfields)
                    {
                        i++;
                        DNNArticle_CustomValue getDNNCustomValue = import.GetDNNArticleCustomValues(getDNNPost.ItemID, getDNNCustomField.ItemID);
                        //setting for null customvalue
                        if (getDNNCustomValue == null)
                        {
                            FSData[i] = "";
                        }
                        else
                        {
                            FSData[i] = getDNNCustomValue.FieldValue;
                        }
                    }
                    //set common content item XML
                    content.ContentXML = Helper.createxml(getFSetID, fields, FSData);
                    //common content item 's Activeset
                    if (getDNNPost.IsPublished == true)
                    {
                        // Published posts become active from their publish date. Unpublished posts
                        // are inactive with no start date, and EndDT is null in both cases.
                        content.Active = 1;
                        content.StartDT = getDNNPost.PublishDate;
                    }
                    else
                    {
                        content.Active = 0;
                        content.StartDT = null;
                    }                    
                    content.CreatedDT = getDNNPost.CreatedDate;
                    // A creator id of 0 is replaced by the current user's id for both creator and
                    // last modifier. Otherwise the original creator fills both.
                    if (getDNNPost.CreatedByUser == 0)
                    {
                        content.CreatedBy = PortalSettings.Current.UserId;
                        content.LastModifiedBy = PortalSettings.Current.UserId;
                    }
                    else 
                    {
                        content.CreatedBy = getDNNPost.CreatedByUser;
                        content.LastModifiedBy = getDNNPost.CreatedByUser;
                    }
                    content.LastModifiedDT = getDNNPost.UpdateDate;
                    content.Title = getDNNPost.Title;
                    content.MetaTitle = getDNNPost.SEOTitle;
                    content.MetaDescription = getDNNPost.MetaDescription;
                    content.MetaKeywords = getDNNPost.MetaKeywords;
                    content.EndDT = null;
                    content.PortalID = PortalSettings.Current.PortalId;
                    content.FieldSetID = getFSetID;
                    content.Sort = 0;
                    // CreateArticles makes content.ContentID available for the rewrite target
                    // below. Url is set afterwards and saved with UpdateArticles.
                    Ctr.CreateArticles(content);
                    //URL REWRITE
                    var URLTitle = getDNNPost.URLTitle;
                    // An empty or missing URL title falls back to the post title with dots turned
                    // into hyphens, e.g. "Version 2.0" becomes "Version 2-0" before CreateSafeURL.
                    if (URLTitle == "" || URLTitle == null)
                        URLTitle = Helper.CreateSafeURL(getDNNPost.Title.Replace(".", "-"));
                    var folderExtra = "";
                    // Referrer path segments are collected up to the first one containing "ctl",
                    // and setting ii to the count ends the loop. Example: referrer path
                    // /blog/tabid/56/ctl/import gives "/blog/tabid/56/".
                    for (int ii = 0; ii < HttpContext.Current.Request.UrlReferrer.Segments.Count(); ii++ )
                    {
                        if (HttpContext.Current.Request.UrlReferrer.Segments[ii].Contains("ctl"))
                            ii = HttpContext.Current.Request.UrlReferrer.Segments.Count();
                        else
                            folderExtra += HttpContext.Current.Request.UrlReferrer.Segments[ii];
                    }
                    // Scheme and host come from the current request, not from the referrer.
                    var header = HttpContext.Current.Request.Url.Scheme + "://" + HttpContext.Current.Request.Url.Host;
                    // For post 12 with URL title "My-Title" saved as ContentID 87, the source ends
                    // in "/blog/tabid/56/ArticleID/12/my-title" and the target in
                    // "/blog/tabid/56/id/87/my-title".
                    sourceUrl = header + folderExtra + "ArticleID/" + getDNNPost.ItemID + "/" + URLTitle.ToLower();
                    var url = sourceUrl.Replace("ArticleID", "id");
                    var outURL = url.Replace("id/" + getDNNPost.ItemID + "/", "id/" + content.ContentID + "/");
                    content.Url = URLTitle.ToLower();
                    Ctr.UpdateArticles(content);
                    // Each post appends one add element mapping its old URL to its new URL.
                    s = "<add key=\"" + sourceUrl + "\" value=\"" + outURL + "\" />";
                    writer.WriteLine(s);
                    //map old and new ids
                    int oldID = 0;
                    oldID = getDNNPost.ItemID;
                    {
                        int newID = content.ContentID;
                        // The old-to-new post mapping is recorded before links and comments are
                        // moved.
                        hContentID.Add(oldID, newID);
                        {
                            //Get Post Catagory from DNN Article 
                            var getCategoryPost = import.GetDNNArticlesPostCategoryByPost(getDNNPost.ItemID);
                            //Post and Tags
                            var getTagPost = import.GetDNNArticlesPostTagByPost(getDNNPost.ItemID);
                            //Move Post and Catagory relationship from DNN to CPRO
                            foreach (DNNArticle_CategoryPost getCateP in getCategoryPost)
                            {
                                int catID =0;
                                // Each link is resolved from the old category id to the old
                                // category row, and then to the new category with the same title.
                                // When several rows are returned, the last one wins.
                                foreach (DNNArticle_Category getCata in import.GetDNNArticlesCategoryByID(getCateP.CategoryID))
                                {
                                    //Get new CPRO Catagory ID's 
                                    catID = Catctr.GetCategoriesIDName(getCata.Title).FirstOrDefault().CatID;
                                }
                                // When the old category id matches no rows, catID stays 0 and the
                                // link is still created with CatID 0.
                                ContentCategoriesController contentCategory = new ContentCategoriesController();
                                ContentCategories ContCategory = new ContentCategories();
                                ContCategory.CatID = catID;
                                ContCategory.ContentID = newID;
                                contentCategory.CreateContentCategory(ContCategory);
                            }
                            foreach (DNNArticle_TagPost getTagP in getTagPost)
                            {
                                // Tags are linked through ContentCategories as well, because they
                                // were created as categories with IsTag set. They are resolved by
                                // name like categories.
                                int catID = 0;
                                foreach (DNNArticle_Tag getTag in import.GetDNNArticlesTagByID(getTagP.TagID))
                                {
                                    //Get new CPRO Tag ID's 
                                    catID = Catctr.GetTagIDName(getTag.Tag).FirstOrDefault().CatID;
                                }
                                ContentCategoriesController contentCategory = new ContentCategoriesController();
                                ContentCategories ContCategory = new ContentCategories();
                                ContCategory.CatID = catID;
                                ContCategory.ContentID = newID;
                                contentCategory.CreateContentCategory(ContCategory);
                            }

                            //Move DNN Article comments to CPRO 
                            {
                                //Common content Comment Item
                                Comments Comment = new Comments();
                                {
                                    // One Comments instance is reused for all of a post's
                                    // comments, with every property reassigned before each
                                    // CreateComments call. The CommentID read after creation is
                                    // recorded as the new id.
                                    CommentsController commentsCTR = new CommentsController();
                                    foreach (DNNArticle_Comment getcomment in import.GetDNNArticlesComments(getDNNPost.ItemID))
                                    {   //Common content Comment Item values
                                        Comment.ContentID = newID;
                                        Comment.CreatedByUser = getcomment.CreatedByUserID;
                                        Comment.Comment = HtmlDecoder(getcomment.Comment);
                                        Comment.CreatedOnDate = getcomment.CreatedDate;
                                        Comment.Title = getcomment.Title;
                                        Comment.Email = getcomment.Email;
                                        Comment.Website = getcomment.Website;
                                        Comment.Approved = getcomment.IsLocked;
                                        Comment.Author = getcomment.CreatedByUser;
                                        Comment.IP = getcomment.CreatedUserIP;
                                        Comment.IsDeleted = getcomment.IsDelete;
                                        // The last modifier is the user running the import,
                                        // stamped with the server's local time.
                                        Comment.LastModifiedByUser = UserController.GetCurrentUserInfo().UserID;
                                        Comment.LastModifiedOnDate = DateTime.Now;
                                        //ParentID
                                        if (getcomment.ParentCommentID == -1)
                                        {
                                            Comment.ParentID = -1;
                                            commentsCTR.CreateComments(Comment);
                                            hCommentID.Add(getcomment.CommentID, Comment.CommentID);
                                        }
                                        else
                                        {
                                            // If the parent id is not in the table, the lookup
                                            // returns null and Convert.ToInt32 turns it into 0.
                                            Comment.ParentID = Convert.ToInt32(hCommentID[getcomment.ParentCommentID]);
                                            commentsCTR.CreateComments(Comment);
                                            hCommentID.Add(getcomment.CommentID, Comment.CommentID);
                                        }
                                    }
                                }
                            }
                        }                        
                    }                    
                }                               
            }                        
            // The closing tags finish the block opened before the loops. Close flushes and
            // releases the file, then the new field set id is returned.
            s = "</rewriteMap> </rewriteMaps>";
            writer.WriteLine(s);
            writer.Close();
            return getFSetID;
        }
    }
}
