/*
 * Imports blog content from a Ventrian, LiveBlog or SunBlog source module, chosen by mod, into
 * ContentPro tags, categories, field sets, fields, content items, content-category links and
 * comments. Redirect entries from old post URLs to new ones are appended to a rewrite-map file in
 * the portal home directory. The work runs in stages: tags, then categories, then for each source
 * blog a field set with its fields, then for each of that blog's posts the content record, a
 * redirect line, category links and comments. Hashtables carry id mappings from one stage to the
 * next, so each stage needs the earlier ones to have run first.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace galdeno.Modules.ContentPro.Components
{
    public static partial class ImportHelper
	{
        #region Public Methods

        /// <summary>
        /// mod selects the source module and pid is the portal id stamped on every content record
        /// and used for SunBlog thumbnail lookups. The result is the FieldSetID of the last blog
        /// processed, or 0 when there are no blogs.
        /// </summary>
        public static int Import(string mod, int pid)
        {
            // Maps an old category id to the new CatID.
            Hashtable cats = new Hashtable();
            Hashtable tagscats = new Hashtable();
            // Maps each source post id to the new ContentID. Hashtable.Add throws on a duplicate
            // key, so a source post id that appears twice stops the import.
            Hashtable posts = new Hashtable();
            // Maps each source comment id to the new comment id. SunBlog replies read their
            // parent's new id from this table.
            Hashtable comments = new Hashtable();
            // Holds the FieldSetID of the blog currently being imported. After the blog loop it
            // holds the last one's id, and it stays 0 when the blog list is empty.
            int bid = 0;
            // The file is opened in append mode, so each run adds a complete rewriteMaps block
            // after whatever earlier runs wrote. It is closed only at the end of the method.
            StreamWriter sw = new StreamWriter(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath + "contentpro_rewritemaps.config", true, System.Text.Encoding.UTF8);
            // This opening pair of tags is closed by the matching line written just before the
            // writer is closed.
            string line = "<rewriteMaps> <rewriteMap name=\"Redirects\">";

            sw.WriteLine(line);

            ImportController ic = new ImportController();

            using (DotNetNuke.Data.DataContext.Instance())
            {
                // Both variables are typed as dynamic sequences so that one variable can hold any
                // source's list. The loops below cast each element to the source's own type.
                IEnumerable<dynamic> categories;
                IEnumerable<dynamic> blogs;
                //Categories
               
                if (mod == "Ventrian")
                {
                    categories = ic.GetVentrianCategories();
                    IEnumerable<Ventrian_Tag> tags = ic.GetVentrianTags();
                    CategoriesController cc = new CategoriesController();
                    // A single Categories object is reused for every tag, and every field is set
                    // again before each CreateCategory. The new id is read from c.CatID right
                    // after the create call.
                    Categories c = new Categories();
                    foreach (var tag in tags)
                    {
                        // A tag that already exists by name is not created again. Unlike the
                        // SunBlog branch, the name is not trimmed here.
                        if (cc.GetTagByName(tag.Name) == null){
                        c.FieldSetID = 0;
                        c.CatName = tag.Name;
                        // The description is the lowered name plus "Description", with no space
                        // between them. The SunBlog and some LiveBlog branches put a space before
                        // the word.
                        c.CatDescription = tag.NameLowered + "Description";
                        c.ParentID = 0;
                        c.IsTag = true;
                        c.IsPublic = true;
                        c.CatUrl = MakeCatUrl(tag.NameLowered);
                        cc.CreateCategory(c);
                        tagscats.Add(c.CatID, tag.TagID);
                        }
                        else
                        {
                            int existingCatID = cc.GetTagByName(tag.Name).CatID;
                            tagscats[existingCatID] = tag.TagID;
                        }
                    }
                }
                else
                {
                    // LiveBlog has no tag import. Only its categories are read.
                    if (mod == "LiveBlog")
                    {
                        categories = ic.GetLiveBlogCategories();
                    }
                    else
                    {
                        categories = ic.GetSunBlogCategories();
                        IEnumerable<SunBlog_Tag> tagsSun = ic.GetSunBlogTags();
                        CategoriesController cc = new CategoriesController();
                        Categories c = new Categories();

                        foreach (SunBlog_Tag tag in tagsSun)
                        {
                            // The trimmed tag name is used for the lookup, the name, the
                            // description, the URL and the table key, so names that differ only by
                            // surrounding spaces all end up on one category.
                            Categories checkTag = cc.GetTagByName(tag.Tag.Trim());
                            if (checkTag == null)
                            {
                            c.FieldSetID = 0;
                            c.CatName = tag.Tag.Trim();
                            c.CatDescription = tag.Tag.Trim() + " Description";
                            c.ParentID = 0;
                            c.IsPublic = true;
                            c.CatUrl = MakeCatUrl(tag.Tag.Trim());
                            c.IsTag = true;
                            cc.CreateCategory(c);
                            // A second source tag with the same trimmed name takes the else
                            // branch, and the ContainsKey guard keeps Add from throwing on the
                            // duplicate name.
                            tagscats.Add(c.CatName, c.CatID);
                            }
                            else
                            {
                                int existingCatID = checkTag.CatID;
                                if (!tagscats.ContainsKey(tag.Tag.Trim()))
                                {
                                    tagscats.Add(tag.Tag.Trim(), existingCatID);
                                }
                            }
                        }
                    }
                }


                //Now inserting categories based on parent
                if (mod == "Ventrian")
                {
                    // A new controller and a new Categories object are made for each source
                    // category, so no field values carry over between iterations.
                    foreach (Ventrian_Category cat in categories)
                    {
                        CategoriesController cc = new CategoriesController();

                        Categories c = new Categories();
                        // A category whose trimmed name already exists is not made again; cats
                        // maps it to the existing one.
                        if(cc.GetCategoryByName(cat.Name.Trim()) == null){
                        //For parent
                        if (cat.ParentID == 0 || cat.ParentID == -1)
                        {
                            c.FieldSetID = 0;
                            c.CatName = cat.Name.Trim();
                            c.CatDescription = cat.Name.Trim()+"Description";
                            c.ParentID = 0;
                            c.IsTag = false;
                            c.IsPublic = true;
                            c.CatUrl = MakeCatUrl(cat.Name.Trim());
                            cc.CreateCategory(c);
                            // Children look their parent up in this table.
                            cats.Add(cat.CategoryID, c.CatID);
                        }
                        else
                        {
                            // The parent must already be in cats, which means it has to come
                            // earlier in categories. Otherwise the int cast of a missing entry
                            // throws.
                            Ventrian_Category parent = ic.GetVentrianCatParent(cat.ParentID);
                            c.FieldSetID = 0;
                            c.CatName = cat.Name.Trim();
                            c.CatDescription = cat.Name.Trim() + "Description";
                            // The parent row is fetched by ParentID, and its CategoryID is the key
                            // into cats. That key is the source category id, not the new CatID.
                            c.ParentID = (int)cats[parent.CategoryID];
                            c.IsTag = false;
                            c.IsPublic = true;
                            c.CatUrl = MakeCatUrl(cat.Name.Trim());
                            cc.CreateCategory(c);
                            cats.Add(cat.CategoryID, c.CatID);
                        }
                        }
                        else cats.Add(cat.CategoryID, cc.GetCategoryByName(cat.Name.Trim()).CatID);
                    }
                }//If SunBlog or LiveBlog. LiveBlog have access to the get parent method.
                else
                {
                    // SunBlog categories are created flat, with ParentID always 0. A name that
                    // already exists adds no entry to cats here.
                    if (mod == "SunBlog")
                    {
                        foreach (SunBlog_Category cat in categories)
                        {
                            CategoriesController cc = new CategoriesController();

                            Categories c = new Categories();
                            if (cc.GetCategoryByName(cat.Name.Trim()) == null)
                            {
                                c.FieldSetID = 0;
                                c.CatName = cat.Name.Trim();
                                c.CatDescription = cat.Name.Trim() + " Description";
                                c.ParentID = 0;
                                c.IsTag = false;
                                c.IsPublic = true;
                                c.CatUrl = MakeCatUrl(cat.Name.Trim());
                                cc.CreateCategory(c);
                                cats.Add(cat.CategoryID, c.CatID);
                            }
                        }
                    }
                    else
                    {
                        foreach (LiveBlog_Category cat in categories)
                        {
                            CategoriesController cc = new CategoriesController();

                            Categories c = new Categories();
                            if (cc.GetCategoryByName(cat.Name.Trim()) == null)
                            {
                                if (cat.ParentID == 0 || cat.ParentID == -1)
                                {
                                    c.FieldSetID = 0;
                                    c.CatName = cat.Name.Trim();
                                    c.CatDescription = cat.Name.Trim() + "Description";
                                    c.ParentID = 0;
                                    c.IsTag = false;
                                    c.IsPublic = true;
                                    c.CatUrl = MakeCatUrl(cat.Name.Trim());
                                    cc.CreateCategory(c);
                                    cats.Add(cat.CategoryID, c.CatID);
                                }
                                else
                                {
                                    // LiveBlog parents are resolved the same way as Ventrian
                                    // parents: fetch the parent row, then map its source
                                    // CategoryID through cats.
                                    LiveBlog_Category parent = ic.GetLiveBlogCatParent(cat.ParentID);
                                    c.FieldSetID = 0;
                                    c.CatName = cat.Name.Trim();
                                    c.CatDescription = cat.Name.Trim() + " Description";
                                    // As with Ventrian, the parent must come earlier in this
                                    // loop, or the cast throws.
                                    c.ParentID = (int)cats[parent.CategoryID];
                                    c.IsTag = false;
                                    c.IsPublic = true;
                                    c.CatUrl = MakeCatUrl(cat.Name.Trim());
                                    cc.CreateCategory(c);
                                    cats.Add(cat.CategoryID, c.CatID);
                                }
                            }
                            else cats.Add(cat.CategoryID, cc.GetCategoryByName(cat.Name.Trim()).CatID);
                            
                        }
                    }
                }
                //Blogs of the source module

                if (mod == "Ventrian")
                {
                    // No blog list is read for Ventrian. A single LiveBlog_Setting with a fixed
                    // name and description stands in for it, so the loop below runs exactly once
                    // and all Ventrian posts land in that one field set.
                    LiveBlog_Setting blog = new LiveBlog_Setting();
                    blog.BlogDescription = "Ventrian Blog";
                    blog.BlogName = "Ventrian Blog";

                    blogs = new List<LiveBlog_Setting>{blog};
                }
                else
                {
                    if (mod == "LiveBlog")
                    {
                        blogs = ic.GetLiveBlogBlogs();
                    }
                    else
                    {
                        blogs = ic.GetSunBlogBlogs();
                    }
                }

                //Creating the FieldSets or the blogs
                foreach (var blog in blogs)
                {
                    // Each source blog becomes one field set of the blog type. The fields, posts
                    // and comments below are all attached to its FieldSetID.
                    FieldSetController fsi = new FieldSetController();
                    FieldSet fs = new FieldSet();
                    fs.FieldSetName = blog.BlogName;
                    fs.FieldSetDescription = blog.BlogDescription;
                    fs.FSetTypeID = (int)FSetType.blog;
                    fsi.CreateFieldSet(fs);

                    // The id is read from fs right after CreateFieldSet, the same way CatID is
                    // read after CreateCategory.
                    bid = fs.FieldSetID;//the blog for which the posts should be retrieved.

                    //Create fields in the FieldSets. I will create a extract, content and image field. Plus Custom Fiels if Present (Ventrian as External datasource)
                    FieldsController fields = new FieldsController();
                    // The three fixed fields get Sort 0, 1 and 2. This matches index 0 to 2 in the
                    // field arrays and in the per-post value arrays, which the XML builder pairs
                    // up by position.
                    Field extract = new Field();
                    extract.FieldSetID = bid;
                    extract.FieldName = "Extract";
                    extract.TypeID = (int)FType.html;
                    extract.Sort = 0;
                    fields.CreateField(extract);
                    Field content = new Field();
                    content.FieldSetID = bid;
                    content.FieldName = "Body";
                    content.TypeID = (int)FType.html;
                    content.Sort = 1;
                    fields.CreateField(content);
                    Field image = new Field();
                    image.FieldSetID = bid;
                    image.FieldName = "Image";
                    image.TypeID = (int)FType.file;
                    image.Sort = 2;
                    fields.CreateField(image);
                    // Holds the number of Ventrian custom fields. For the other sources it stays
                    // 0, so the arrays below hold only the fixed fields.
                    int fieldsI = 0;//temporal variable to assing values to htmlCont.
                    if (mod == "Ventrian")
                    {
                        fieldsI = ic.GetVentrianCustomFields().Count();
                    }
                    // contready holds only the three fixed fields. conheader also has room for
                    // each custom field plus the two Ventrian image and file fields. With 4 custom
                    // fields, conheader has 9 slots: 0 to 2 fixed, 3 to 6 custom, 7 images and 8
                    // files.
                    Field[] contready = new Field[fieldsI+3];
                    Field[] conheader = new Field[fieldsI+5];
                    contready[0] = extract;
                    contready[1] = content;
                    contready[2] = image;
                    conheader[0] = extract;
                    conheader[1] = content;
                    conheader[2] = image;
                    // posfields is both the next free slot in conheader and the Sort value of the
                    // next field created, so array order and sort order stay the same.
                    int posfields = 3; //add custom fields if present
                    IEnumerable<Field> definitive;
                    bool hasOptions = false; //to get Options
                    if (mod == "Ventrian")
                    {
                        IEnumerable<Ventrian_CustomField> customs = ic.GetVentrianCustomFields();
                        IEnumerable<Ventrian_CustomValue> cvalues = ic.GetVentrianCustomValues();
                        foreach (Ventrian_CustomField c in customs)
                        {
                            Field custom = new Field();
                            custom.FieldSetID = bid;
                            custom.FieldName = c.Name;
                            // Source type codes 0 to 6 map to ContentPro field types. Codes 3, 5
                            // and 6 are the types that carry a list of options. Any other code
                            // leaves TypeID at its default.
                            switch (c.FieldType)
                            {
                                case 0:
                                    custom.TypeID = (int)FType.text;
                                    break;
                                case 1:
                                    custom.TypeID = (int)FType.integer;
                                    break;
                                case 2:
                                    custom.TypeID = (int)FType.html;
                                    break;
                                case 3:
                                    custom.TypeID = (int)FType.box;
                                    hasOptions = true;
                                    break;
                                case 4:
                                    custom.TypeID = (int)FType.checkbox;
                                    break;
                                case 5:
                                    custom.TypeID = (int)FType.combo;
                                    hasOptions = true;
                                    break;
                                case 6:
                                    custom.TypeID = (int)FType.radio;
                                    hasOptions = true;
                                    break;
                            }                            
                            custom.Sort = posfields;
                            custom.Required = c.IsRequired;
                            // The post-increment stores the field at the current slot and then
                            // moves posfields on for the next field.
                            conheader[posfields++] = custom;
                            fields.CreateField(custom);
                            if (hasOptions)
                            {
                                // Options come from FieldElements split on '|', and each piece is
                                // used as both the text and the value, so "Red|Green" gives two
                                // options. custom.FieldID is read after CreateField has run.
                                foreach (string fel in c.FieldElements.Split('|'))
                                {
                                    FieldOptions op = new FieldOptions();
                                    FieldOptionsController foc = new FieldOptionsController();
                                    op.FieldID = custom.FieldID;
                                    op.Text = fel;
                                    op.Value = fel;
                                    foc.CreateFieldOptions(op);
                                    // Split always returns at least one piece, so this reset runs
                                    // whenever options were made, and the next custom field starts
                                    // with the flag false.
                                    hasOptions = false;
                                }
                            }
                        }
                        // These two text fields come after all custom fields. Per post they hold
                        // comma-separated file ids of the article's images and files.
                        Field vImages = new Field();
                        vImages.FieldSetID = bid;
                        vImages.FieldName = "Ventrian Images";
                        vImages.Sort = posfields;
                        vImages.TypeID = (int)FType.text;
                        vImages.Required = false;
                        conheader[posfields++] = vImages;
                        fields.CreateField(vImages);
                        Field vFiles = new Field();
                        vFiles.FieldSetID = bid;
                        vFiles.FieldName = "Ventrian Files";
                        vFiles.Sort = posfields;
                        vFiles.TypeID = (int)FType.text;
                        vFiles.Required = false;
                        conheader[posfields++] = vFiles;
                        fields.CreateField(vFiles);

                        // Ventrian content XML is built from every field, including custom, image
                        // and file fields. The other sources use only the three fixed fields.
                        definitive = conheader;//to create the header
                    }
                    else
                    {
                        definitive = contready;
                    }

                    //Work now on the elements.
                    
                    //Posts
                    IEnumerable<dynamic> postlist;
                    if (mod == "Ventrian")
                    {
                        postlist = ic.GetVentrianPosts();
                        IEnumerable<Ventrian_Page> pagelist = ic.GetVentrianPages();
                    }
                    else
                    {
                        if (mod == "LiveBlog")
                        {
                            postlist = ic.GetLiveBlogPosts(blog.ModuleID);
                        }
                        else
                        {
                            postlist = ic.GetSunBlogPosts(blog.BlogID);
                        }
                    }

                    foreach (var post in postlist)
                    {
                        ContentController cont =  new ContentController();
                        ContentData co = new ContentData();
                        //Keyvalues for each blog
                        String[] keyvalues = new String[fieldsI+5];
                        String[] coneready = new String[fieldsI+3];

                        if (mod == "Ventrian")
                        {
                            // avmain and avheader are references to coneready and keyvalues, not
                            // copies, so writing through them fills those arrays.
                            String[] avmain = coneready;
                            avmain[0] = HtmlEncoder(post.Summary);
                            var pages = ic.GetVentrianPagesByArticle(post.ArticleID);
                            // Only the first page's text becomes the Body value.
                            avmain[1] = HtmlEncoder(pages[0].PageText);
                            coneready[2] = "No Image";
                            String[] avheader = keyvalues;
                            avheader[0] = HtmlEncoder(post.Summary);
                            avheader[1] = HtmlEncoder(pages[0].PageText);
                            avheader[2] = "No Image";
                        }
                        else
                        {
                            // Both arrays are filled, but for non-Ventrian sources only coneready
                            // is passed to the XML builder.
                            coneready[0] = HtmlEncoder(post.Description);//Summary
                            coneready[1] = HtmlEncoder(post.Content);
                            keyvalues[0] = HtmlEncoder(post.Description);
                            keyvalues[1] = HtmlEncoder(post.Content);
                            //Set LastImage of SunBlog if present.
                            if (mod == "SunBlog")
                            {
                                // A SunBlog thumbnail is a portal path. The home directory prefix
                                // is removed to get the path GetFile expects. If no file matches,
                                // the Image slot stays null.
                                if (post.Thumbnail != null && post.Thumbnail != "")
                                {
                                    FileInfo thumbnailFile = new FileInfo(post.Thumbnail);
                                    DotNetNuke.Services.FileSystem.FileInfo lastImage = (DotNetNuke.Services.FileSystem.FileInfo)DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFileManager, DotNetNuke.Services.FileSystem.FileManager>.Instance.GetFile(pid, post.Thumbnail.Replace(DotNetNuke.Entities.Portals.PortalSettings.Current.HomeDirectory, ""));
                                    if (lastImage != null)
                                    {
                                        int fileID = lastImage.FileId;

                                        coneready[2] = fileID.ToString();
                                    }
                                }
                            }
                            else
                            {
                                // A non-SunBlog thumbnail has its "FileID=" text removed and the
                                // rest is stored as the image value, so "FileID=42" becomes "42".
                                if (post.Thumbnail != null)
                                {
                                    coneready[2] = post.Thumbnail.Replace("FileID=","");
                                }
                            }
                        }

                        if (mod == "Ventrian")
                        {
                            // Custom values start at index 3, right after the fixed fields. When
                            // the loop ends, fieldPos equals 3 plus the number of custom fields.
                            int fieldPos = 3;
                            var customs = ic.GetVentrianCustomFields();
                            ic.GetVentrianCustomValuesByArticle(post.ArticleID);

                            foreach (Ventrian_CustomField c in customs)
                            {
                                // Each custom field is looked up separately for this article. A
                                // missing value leaves an empty string, so no custom slot is null.
                                Ventrian_CustomValue cvalue = ic.GetVentrianCustomValueByArticleAndCustomField(post.ArticleID, c.CustomFieldID);
                                keyvalues[fieldPos] = "";
                                if (cvalue != null)
                                {
                                    keyvalues[fieldPos] = cvalue.CustomValue;
                                }
                                fieldPos++;
                            }

                            DotNetNuke.Services.Log.EventLog.EventLogController elc = new DotNetNuke.Services.Log.EventLog.EventLogController();
                            //Images && Files
                            var images = ic.GetVentrianImages(post.ArticleID);
                            // imageids collects a comma-separated list of file ids. The once flag
                            // keeps a comma off the first one, so ids 5 and 9 give "5,9". The
                            // first resolved image also becomes the value of the Image field.
                            String imageids = "";
                            bool once = true;
                            foreach (Ventrian_Image ventrianImage in images)
                            {
                                String folderstr = "";
                                DotNetNuke.Services.FileSystem.IFolderInfo folder;
                                if (ventrianImage.Folder == null)
                                {
                                    folderstr = DotNetNuke.Entities.Portals.PortalSettings.Current.HomeDirectory + ventrianImage.Folder;
                                    folderstr = folderstr.Substring(1);
                                    folder = DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFolderManager, DotNetNuke.Services.FileSystem.FolderManager>.Instance.GetFolder(DotNetNuke.Entities.Portals.PortalSettings.Current.PortalId, "");
                                }
                                else
                                {
                                    folderstr = ventrianImage.Folder;
                                    folder = null;
                                }

                                if (folder == null)
                                {
                                    folder = DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFolderManager, DotNetNuke.Services.FileSystem.FolderManager>.Instance.GetFolder(DotNetNuke.Entities.Portals.PortalSettings.Current.PortalId, folderstr);
                                }

                                // An image whose folder cannot be resolved is skipped and adds
                                // nothing to imageids.
                                if (folder != null)
                                {
                                    var files = DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFolderManager, DotNetNuke.Services.FileSystem.FolderManager>.Instance.GetFiles(folder);

                                    DotNetNuke.Services.FileSystem.IFileInfo file = DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFileManager, DotNetNuke.Services.FileSystem.FileManager>.Instance.GetFile(folder, ventrianImage.FileName);

                                    // An image the file manager does not know yet is read from
                                    // disk under the mapped home directory, added without
                                    // overwrite, and fetched again so that its FileId is
                                    // available.
                                    if (file == null)
                                    {
                                        MemoryStream fileContent = new MemoryStream();
                                        Stream imageStream = File.OpenRead(System.Web.HttpContext.Current.Server.MapPath("~" + DotNetNuke.Entities.Portals.PortalSettings.Current.HomeDirectory + ventrianImage.Folder + ventrianImage.FileName));
                                        
                                        imageStream.CopyTo(fileContent);
                                        imageStream.Close();
                                        // The stream is moved back to the start so that Read
                                        // copies the whole content into the byte array, which is
                                        // then passed to AddFile as a new stream.
                                        fileContent.Seek(0, SeekOrigin.Begin);
                                        byte[] myByteArray = new byte[fileContent.Length];
                                        fileContent.Read(myByteArray, 0, myByteArray.Length);
                                        DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFileManager, DotNetNuke.Services.FileSystem.FileManager>.Instance.AddFile(folder, ventrianImage.FileName, new MemoryStream(myByteArray), false);
                                        file = DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFileManager, DotNetNuke.Services.FileSystem.FileManager>.Instance.GetFile(folder, ventrianImage.FileName);
                                    }
                                    // Only the first resolved image sets the Image field in both
                                    // value arrays. Later images only add their ids to imageids.
                                    if (once)
                                    {
                                        once = false;
                                        keyvalues[2] = file.FileId.ToString();
                                        coneready[2] = file.FileId.ToString();
                                        imageids += file.FileId;
                                    }
                                    else
                                    {
                                        imageids += ","+file.FileId;
                                    }
                                }
                            }
                            var files2 = ic.GetVentrianFiles(post.ArticleID);
                            String fileids = "";
                            once = true;
                            // Files use the same folder resolution and the same comma-joining with
                            // the once flag as images. Only entries in the folder listing whose
                            // name matches the source file name contribute an id.
                            foreach (Ventrian_File file in files2)
                            {
                                string folderstr = "";
                                DotNetNuke.Services.FileSystem.IFolderInfo folder;
                                if (file.Folder == null)
                                {
                                    folderstr = DotNetNuke.Entities.Portals.PortalSettings.Current.HomeDirectory + file.Folder;
                                    folderstr = folderstr.Substring(1);
                                    folder = DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFolderManager, DotNetNuke.Services.FileSystem.FolderManager>.Instance.GetFolder(DotNetNuke.Entities.Portals.PortalSettings.Current.PortalId, "");
                                }
                                else
                                {
                                    folderstr = file.Folder;
                                    folder = null;
                                }

                                if (folder == null)
                                {
                                    folder = DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFolderManager, DotNetNuke.Services.FileSystem.FolderManager>.Instance.GetFolder(DotNetNuke.Entities.Portals.PortalSettings.Current.PortalId, folderstr);
                                }

                                if (folder != null)
                                {
                                    foreach (DotNetNuke.Services.FileSystem.IFileInfo f in DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFolderManager, DotNetNuke.Services.FileSystem.FolderManager>.Instance.GetFiles(folder))
                                    {
                                        if (f.FileName == file.FileName)
                                        {
                                            DotNetNuke.Services.FileSystem.IFileInfo existingFile = DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFileManager, DotNetNuke.Services.FileSystem.FileManager>.Instance.GetFile(folder, file.FileName);
                                            if (existingFile == null)
                                            {
                                            DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFileManager, DotNetNuke.Services.FileSystem.FileManager>.Instance.AddFile(folder, file.FileName, DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFileManager, DotNetNuke.Services.FileSystem.FileManager>.Instance.GetFileContent(existingFile), false);
                                            existingFile = DotNetNuke.ComponentModel.ComponentBase<DotNetNuke.Services.FileSystem.IFileManager, DotNetNuke.Services.FileSystem.FileManager>.Instance.GetFile(folder, file.FileName);
                                            }
                                            if (once)
                                            {
                                                once = false;
                                                fileids += existingFile.FileId;
                                            }
                                            else
                                            {
                                                fileids += "," + existingFile.FileId;
                                            }
                                        }

                                    }
                                }
                            }
                            // With 4 custom fields, pos is 7 (images) and fieldPos ends at 8 (files),
                            // matching the last two slots of conheader.
                            int pos = fieldPos++;
                            keyvalues[pos] = imageids;
                            keyvalues[fieldPos] = fileids;
                        }

                        if (mod == "Ventrian")
                        {
                            // createxml pairs each field in definitive with the value at the same
                            // index. That is why the array sizes and slot positions above have to
                            // stay in step.
                            co.ContentXML = Helper.createxml(bid, definitive, keyvalues);
                        }
                        else
                        {
                            co.ContentXML = Helper.createxml(bid, definitive, coneready);
                        }


                        //Publish
                        if (mod == "Ventrian")
                        {
                            // An approved article becomes active with its start date. An
                            // unapproved one is stored inactive and with no start date.
                            if (post.IsApproved == true)
                            {
                                co.Active = 1;
                                co.StartDT = post.StartDate;
                            }
                            else
                            {
                                co.Active = 0;
                                co.StartDT = null;
                            }
                            co.CreatedDT = post.CreatedDate;
                            co.CreatedBy = post.AuthorID;
                            co.LastModifiedDT = post.LastUpdate;
                            co.LastModifiedBy = post.LastUpdateID;
                            // The content Url comes from MetaTitle for Ventrian and from Slug for
                            // the other sources.
                            co.Url = post.MetaTitle;
                            co.Title = post.Title;
                        }
                        else
                        {
                            if (post.IsPublished == true)
                            {
                                co.Active = 1;
                                co.StartDT = post.PublishedOn;
                            }
                            else
                            {
                                co.Active = 0;
                                co.StartDT = null;
                            }
                            co.CreatedDT = post.CreatedOn;
                            co.CreatedBy = post.CreatedBy;
                            // The other sources supply no separate update data, so the
                            // last-modified values are copied from the creation values.
                            co.LastModifiedDT = post.CreatedOn;
                            co.LastModifiedBy = post.CreatedBy;
                            co.Url = post.Slug;
                            co.Title = post.Title;
                        }
                        

                        // No end date is set and the sort order is always 0. Portal and field set
                        // come from the method's pid and the current blog.
                        co.EndDT = null;
                        co.PortalID = pid;
                        co.FieldSetID = bid;
                        co.Sort = 0;
                        // LiveBlog posts carry no meta description or keywords.
                        if (mod != "LiveBlog")
                        {
                            co.MetaDescription = post.MetaDescription;
                            co.MetaKeywords = post.MetaKeywords;
                        }

                        //Insert Elements
                        cont.CreateArticles(co);

                        //UrlRedirecting
                        if (mod != "Ventrian")
                        {
                            if (mod == "SunBlog")
                            {
                                // The dynamic post is assigned to a typed SunBlog_Post so that
                                // PermaLink can be read.
                                SunBlog_Post newPost = post;
                                line = "";
                                string source = "";
                                string target = "";
                                string permalink = newPost.PermaLink;
                                if (permalink != null && permalink != "")
                                {
                                    // Segments[1] is the first path segment of the referring page,
                                    // with its trailing slash removed here. A referrer path
                                    // "/blog/admin" has segments "/", "blog/" and "admin", which
                                    // gives "blog".
                                    string referrer = System.Web.HttpContext.Current.Request.UrlReferrer.Segments[1];
                                    referrer = referrer.Replace("/", "");
                                    // Both the http and the https scheme-plus-host prefixes are
                                    // removed, so source becomes a site-relative path whichever
                                    // scheme the permalink used.
                                    String req = "http://" + System.Web.HttpContext.Current.Request.Url.Host;
                                    source = permalink.Replace(req, "");
                                    req = "https://" + System.Web.HttpContext.Current.Request.Url.Host;
                                    source = source.Replace(req, "");
                                    // For a source "/myblog/entryid/15/post.aspx" the target
                                    // becomes "/myblog/id/15/post.aspx". It splits into "",
                                    // "myblog", "id", "15", "post.aspx", and with referrer "blog"
                                    // and ContentID 203 it joins as "/blog/id/203/post.aspx".
                                    target = source.Replace("entryid", "id");
                                    string[] dots = target.Split('/');
                                    dots[1] = referrer;
                                    dots[3] = "" + co.ContentID;
                                    target = String.Join("/", dots);
                                    // The key is the old permalink path and the value is the new
                                    // path. Posts without a permalink write no line.
                                    line = "<add key=\"" + source + "\" value=\"" + target + "\" />";
                                    sw.WriteLine(line);
                                }
                            }
                            else
                            {
                                line = "";
                                string target;
                                string source = "";
                                
                                // The referrer path is cut at "/ctl", so a control path such as
                                // "/blog/ctl/import/mid/5" is reduced to "/blog".
                                string pagePath = System.Web.HttpContext.Current.Request.UrlReferrer.AbsolutePath;

                                int currentCulturePos = pagePath.IndexOf("/ctl");

                                if (currentCulturePos != -1)
                                {
                                    pagePath = pagePath.Remove(currentCulturePos);
                                }

                                String req = "http://" + System.Web.HttpContext.Current.Request.Url.Host;


                                // pagePath begins with "/", so this string begins with "//". The
                                // Replace calls below collapse the doubled slashes.
                                String req2 = "/" + pagePath + "/postid/" + post.PostID + "/";
                                    // Traced with pagePath "/blog", PostID 15, Slug "hello" and
                                    // ContentID 203: target is "//blog/postid/15/hello", and
                                    // source becomes "//blog/id/203/hello" once the segment after
                                    // "id" is swapped.
                                    target = req2 + post.Slug;
                                    source = target.Replace("postid", "id");
                                    string[] dots = source.Split('/');
                                    // The segment after "id" is replaced with the new content id.
                                    dots[Array.IndexOf(dots, "id") + 1] = "" + co.ContentID;
                                    source = String.Join("/", dots);


                                    source = source.Replace("//", "/");
                                    target = target.Replace("//", "/");
                                    target = target.Replace("/details", "");
                                    // Here target is the old URL and source the new one, so the
                                    // key is still the old path and the value the new path, as in
                                    // the SunBlog branch.
                                    line = "<add key=\"" + target + "\" value=\"" + source + "\" />";
                                    sw.WriteLine(line);

                            }
                        }
                        //Category Elements
                        int postid = 0;
                        // The source post id is the key into the posts table and the id used for
                        // the tag, category and comment queries. Each module names it differently.
                        if (mod == "Ventrian")
                        {
                            postid = post.ArticleID;
                        }
                        else
                        {
                            if (mod == "LiveBlog")
                            {
                                postid = post.PostID;
                            }
                            else
                            {
                                postid = post.EntryID;
                            }

                        }
                        int newPId = co.ContentID;
                        posts.Add(postid, newPId);

                        //Tags
                        IEnumerable<SunBlog_Tag> Tags = mod == "SunBlog" ? ic.GetSunBlogPostTagsByPost(postid) : new List<SunBlog_Tag>();
                        //"Common" Categories
                        ContentCategoriesController correlationCC = new ContentCategoriesController();
                        
                        // Only SunBlog posts have tags here, because other sources get an empty
                        // list. A tag name missing from tagscats creates no link.
                        foreach (SunBlog_Tag tags in Tags){
                            if(tagscats.ContainsKey(tags.Tag.Trim())){
                                ContentCategories c = new ContentCategories();
                                c.CatID = (int)tagscats[tags.Tag.Trim()];
                                c.ContentID = newPId;
                                correlationCC.CreateContentCategory(c);
                            }
                        }

                        IEnumerable<dynamic> totalCategories;
                        // Article tags are read only for Ventrian. For the other sources this
                        // stays null and is not used.
                        IEnumerable<dynamic> tagcats = null;

                        //Normal Categories
                        if (mod == "Ventrian")
                        {
                            totalCategories = ic.GetVentrianArticleCategories(post.ArticleID);
                            tagcats = ic.GetVentrianArticleTag(post.ArticleID);
                        }
                        else
                        {
                            if (mod == "LiveBlog")
                            {
                                totalCategories = ic.GetLiveBlogPostCategoryByPost(post.PostID);
                            }
                            else
                            {
                                totalCategories = ic.GetSunBlogPostCategoryByPost(post.EntryID);
                            }
                        }

                        if (mod == "Ventrian")
                        {
                            int tagCatID = 0;
                            CategoriesController cc = new CategoriesController();
                            foreach (var o in tagcats)
                            {
                                foreach (Ventrian_Tag tag in ic.GetVentrianTagByID(o.TagID))
                                {
                                    // When several tags match, the last one wins. If none match,
                                    // tagCatID keeps its earlier value, starting from 0.
                                    tagCatID = cc.GetCategoryByTagName(tag.Name).CatID;
                                }
                                // One link is created for each tag row of the article, using the
                                // CatID found by the loop above.
                                ContentCategories c = new ContentCategories();
                                c.CatID = tagCatID;                                    
                                c.ContentID = newPId;
                                correlationCC.CreateContentCategory(c);                                                                    
                            }
                        }

                        // corcat starts at 0 for each category. When the inner loop matches more
                        // than once, the last match sets it.
                        foreach (var cat in totalCategories)
                        {
                            int corcat = 0;
                            CategoriesController cc = new CategoriesController();

                            if (mod == "Ventrian")
                            {
                                foreach (Ventrian_Category c in ic.GetVentrianCategoryByID(cat.CategoryID))
                                {
                                    // Ventrian and LiveBlog categories are matched by name to the
                                    // first ContentPro category with that name.
                                    corcat = cc.GetCategoriesIDName(c.Name).FirstOrDefault().CatID;
                                }
                            }
                            else
                            {
                                if (mod == "LiveBlog")
                                {
                                    foreach (LiveBlog_Category c in ic.GetLiveBlogCategoryByID(cat.CategoryID))
                                    {
                                        corcat = cc.GetCategoriesIDName(c.Name).FirstOrDefault().CatID;
                                    }
                                }
                                else
                                {
                                    foreach (var c in ic.GetSunBlogCategoryByID(cat.CategoryID))
                                    {
                                        // SunBlog categories are matched through
                                        // GetTagCategoriesIDName. The last category returned sets
                                        // corcat.
                                        foreach (var tempcat in cc.GetTagCategoriesIDName(c.Name))
                                        {
                                            corcat = tempcat.CatID;
                                        }
                                    }
                                }
                            }

                            // A link is created for every source category, including one whose
                            // corcat was never set and is still 0.
                            ContentCategories c1 = new ContentCategories();
                            c1.CatID = corcat;
                            c1.ContentID = newPId;
                            correlationCC.CreateContentCategory(c1);
                            
                        }
 
                        //Comments_Import
                        Comments comm = new Comments();
                        CommentsController comm_cm = new CommentsController();
                        if (mod == "Ventrian")
                        {
                            IEnumerable<Ventrian_Comment> comments_p = ic.GetVentrianComments(post.ArticleID);
                            foreach (Ventrian_Comment comment in comments_p)
                            {
                                comm.ContentID = newPId;
                                // This -1 is replaced a few lines below by comment.UserID, which
                                // is the value actually stored.
                                comm.CreatedByUser = -1;//For Ventrian
                                comm.Comment = HtmlDecoder(comment.Comment);
                                comm.CreatedOnDate = comment.CreatedDate;
                                comm.CreatedByUser = comment.UserID;
                                // The title is the raw comment text while the body is
                                // HTML-decoded. Ventrian comments are imported flat, each with
                                // ParentID -1.
                                comm.Title = comment.Comment;
                                comm.Email = "";
                                comm.Website = "";
                                comm.Approved = comment.isApproved;
                                comm.IP = comment.RemoteAddress;
                                comm.IsDeleted = false;
                                // The last-modified user is whoever is running the import, not the
                                // comment's author.
                                comm.LastModifiedByUser = DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo().UserID;
                                comm.LastModifiedOnDate = comment.CreatedDate;
                                comm.ParentID = -1;
                                comm_cm.CreateComments(comm);
                                comments.Add(comment.CommentID, comm.CommentID);
                            }

                        }
                        else
                        {
                            if(mod=="SunBlog"){
                                IEnumerable<SunBlog_Comments> comments_p = ic.GetSunBlogComments(post.EntryID);
                                foreach (SunBlog_Comments comment in comments_p)
                                {
                                    comm.ContentID = newPId;
                                    comm.CreatedByUser = comment.CreatedByUserID;
                                    comm.Comment = comment.Comment;
                                    comm.CreatedOnDate = comment.CreatedOnDate;
                                    comm.Title = comment.Title;
                                    comm.Email = comment.Email;
                                    comm.Website = comment.Website;
                                    comm.Approved = comment.Approved;
                                    comm.Author = comment.Author;
                                    comm.IP = comment.IP;
                                    comm.IsDeleted = false;
                                    comm.LastModifiedByUser =DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo().UserID;
                                    comm.LastModifiedOnDate = comment.CreatedOnDate;

                                    // Each comment is recorded in the comments table. A reply
                                    // finds its parent there, so the parent must come first in
                                    // comments_p.
                                    if (comment.ParentID == -1)
                                    {
                                        comm.ParentID = -1;
                                        comm_cm.CreateComments(comm);
                                        comments.Add(comment.CommentID, comm.CommentID);
                                    }
                                    else
                                    {
                                        // Convert.ToInt32 turns a missing entry (null) into 0.
                                        comm.ParentID = Convert.ToInt32(comments[comment.ParentID]);
                                        comm_cm.CreateComments(comm);
                                        comments.Add(comment.CommentID, comm.CommentID);
                                    }

                                }
                            }
                        }
                    }
                }
            }
            // This closes the one rewrite map opened at the start of the run. Closing the writer
            // flushes all lines written above to the file.
            line = "</rewriteMap> </rewriteMaps>";
            sw.WriteLine(line);
            sw.Close();
            // With several source blogs, only the id of the last field set created is returned.
            return bid;
        }

        #endregion
	}
}
