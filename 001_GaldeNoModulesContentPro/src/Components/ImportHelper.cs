/*
 * Turns files uploaded to the current portal's home directory into this module's records, and adds
 * a few string helpers. ImportWordPressXML walks an export in a fixed order. It creates users from
 * the authors, then categories and tags, then a field set with Title, Body, Extract and Image
 * fields, and finally one article per published post, followed by that post's comments and
 * category links. For each post, the field values are collected by position in the reused array
 * fda1; attachments are downloaded through DownloadData into a portal folder, and GetPath supplies
 * the local URL that replaces the remote one in the body. ImportCSV follows the same field set and
 * article pattern, taking its fields from the header row and one article from each later row,
 * while CountWordPressXML only counts item elements and creates nothing.
 */
namespace galdeno.Modules.ContentPro.Components
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using System.IO;
    using System.Net;
    using System.Reflection;
    using System.Text.RegularExpressions;
    using System.Xml;
    using DotNetNuke.Common;
    using DotNetNuke.Framework;
    using DotNetNuke.Common.Lists;
    using DotNetNuke.Services.Exceptions;
    using DotNetNuke.Entities.Modules;
    using DotNetNuke.Entities.Portals;
    using DotNetNuke.Entities.Users;
    using DotNetNuke.Security;
    using DotNetNuke.Services.Localization;
    using DotNetNuke.Services.FileSystem;
    using HtmlAgilityPack;
    using Microsoft.VisualBasic.FileIO;
    using System.Web;
    using Microsoft.VisualBasic;

    public static partial class ImportHelper
    {
        /// <summary>
        /// This converts a site url in to a url suitable for this module.
        /// </summary>
        /// <param name="CatUrl">Title/Url</param>
        /// <returns></returns>
        public static string MakeCatUrl(string CatUrl)
        {
            // Spaces become hyphens first. The regex then deletes every run of characters other
            // than hyphen, underscore, comma, ASCII letters and digits. For example, "Hello World
            // & Co!" becomes "Hello-World-&-Co!" and then "Hello-World--Co". A null argument
            // throws at this first Replace.
            CatUrl = CatUrl.Replace(" ", "-");
            string pattern = @"[ ](?=[ ])|[^-_,A-Za-z0-9 ]+";
            string replacement = "";
            RegexOptions regexOptions = RegexOptions.Multiline;
            Regex rgx = new Regex(pattern, regexOptions);
            CatUrl = rgx.Replace(CatUrl, replacement);
            return CatUrl;
        }

        /// <summary>
        /// This gets rid of HTML entities for &amp; &lt; &gt; and "
        /// </summary>
        /// <param name="str">String to process</param>
        /// <returns>String with html endities removed</returns>
        public static string HtmlEncoder(string str)
        {
            // Null becomes an empty string, so the Replace chain below never runs on null.
            if (str == null)
            {
                str = "";
            }
            // Stripping "amp;" first turns "&amp;" into "&" and lets doubly escaped text decode in
            // one pass: "a &amp;lt; b" becomes "a &lt; b" here and "a < b" two lines later. Every
            // "amp;" is removed, whether or not an ampersand precedes it.
            str = str.Replace("amp;", "");
            str = str.Replace("&quot;", "\"");
            str = str.Replace("&lt;", "<");
            str = str.Replace("&gt;", ">");
            return str;
        }

        /// <summary>
        /// This protects &amp; &lt; and &gt; in a string
        /// </summary>
        /// <param name="str">String to process</param>
        /// <returns>String with HTML protected.</returns>
        public static string HtmlDecoder(string str)
        {
            // Null is treated as empty, so the result is never null.
            if (str == null)
            {
                str = "";
            }
            // Ampersands are escaped before the angle brackets so the "&lt;" and "&gt;" added
            // afterwards are not escaped a second time; "a<b & c" ends as "a&lt;b &amp; c".
            str = str.Replace("&", "&amp;");
            str = str.Replace("&#39;", "'");
            str = str.Replace("<", "&lt;");
            str = str.Replace(">", "&gt;");
            return str;
        }

        /// <summary>
        /// Counts how many items (articles) are in the Wordpress database
        /// </summary>
        /// <param name="file">Uploaded file</param>
        /// <returns></returns>
        public static int CountWordPressXML(IFileInfo file)
        { 
            //read in our wordpress file as XML
            XmlDocument doc = new XmlDocument();
            // The path is the portal's home directory on disk joined directly to the file name, so
            // FileName must be relative to that directory. Load throws on a missing file or
            // malformed XML, and nothing here catches it.
            doc.Load(PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath + @file.FileName);

            ////process with xpath to get each item node and save it in a nodelist called itemList
            XmlNodeList itemList = doc.SelectNodes("rss/channel/item");
            // Every item element is counted, including attachments, pages and drafts, so the
            // result can exceed the number of articles ImportWordPressXML creates.
            return itemList.Count;
        }

        
        /// <summary>
        /// Imports WordPress XML file
        /// </summary>
        /// <param name="fileName">File Name</param>
        /// <returns></returns>
        public static int ImportWordPressXML(string fileName)
        {
            // Stays 0 unless the import reaches its end, so callers get either the new field set's
            // ID or 0 after a logged exception.
            int fieldSetId = 0;
            try
            {
                //read in our wordpress file as XML
                XmlDocument doc = new XmlDocument();
                doc.Load(PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath + fileName);

                //setup namespace
                XmlNamespaceManager nsmgrNSNameTable = new XmlNamespaceManager(doc.NameTable);
                // The wp prefix is bound to the export 1.2 namespace URI; the wp: XPath queries
                // below only match elements in a file that declares that same URI.
                nsmgrNSNameTable.AddNamespace("wp", "http://wordpress.org/export/1.2/");
                // SelectSingleNode returns null when the element is absent, and the HasChildNodes
                // call then throws into the outer catch, ending the whole import with 0.
                XmlNode snode = doc.SelectSingleNode("rss/channel/wp:base_blog_url", nsmgrNSNameTable);
                string siteurl = "";
                if (snode.HasChildNodes)
                { //loop all its child nodes
                    for (int si = 0; si < snode.ChildNodes.Count; si++)
                    {
                        // Only the last child's text is kept. The host suffix and the scheme are
                        // stripped and ".files" is appended, so scheme https with host
                        // name.wordpress.com gives "name.files". Attachment hosts are later tested
                        // against this value with Contains.
                        siteurl = snode.ChildNodes[si].InnerText;
                        siteurl = siteurl.Replace(".wordpress.com", "").Replace("https://", "").Replace("http://", "") + ".files";
                    }
                }                
                //////
                //get authors
                /////
                UserInfo author = new UserInfo();
                foreach (XmlElement user in doc.SelectNodes("rss/channel/wp:author", nsmgrNSNameTable))
                {
                    // The step equals the child count, so the body runs exactly once for an author
                    // element with children and not at all for an empty one.
                    for (int i = 0; i < user.ChildNodes.Count; i += user.ChildNodes.Count)
                    {
                        UserInfo newUser = new UserInfo();
                        // Values are read by child position: 1 display name, 2 login (used as both
                        // username and email), 4 first name, 5 last name. A different element
                        // order in the export puts the wrong values into these properties.
                        newUser.DisplayName = user.ChildNodes[1].InnerText;
                        newUser.FirstName = user.ChildNodes[4].InnerText;
                        newUser.LastName = user.ChildNodes[5].InnerText;
                        newUser.Username = user.ChildNodes[2].InnerText;
                        newUser.Membership.Approved = true;
                        // Each created user is approved at once and gets a generated 9-character
                        // password with at least one non-alphanumeric character.
                        newUser.Membership.Password = System.Web.Security.Membership.GeneratePassword(9, 1);
                        newUser.Email = user.ChildNodes[2].InnerText; //Email
                        newUser.Profile.InitialiseProfile(PortalSettings.Current.PortalId);
                        newUser.PortalID = PortalSettings.Current.PortalId;
                        UserController.CreateUser(ref newUser);
                        // The user is reloaded by username so that author holds the stored record;
                        // the post loop may later overwrite this variable with a matched user.
                        author = UserController.GetUserByName(PortalSettings.Current.PortalId, user.ChildNodes[2].InnerText);
                    }
                }

                /////
                ////get categories
                /////
                foreach (XmlElement cat in doc.SelectNodes("rss/channel/wp:category", nsmgrNSNameTable))
                {
                    // A fresh Categories object is built for each category element. Each child is
                    // recognised by its element name, so child order does not matter here.
                    Categories c = new Categories();
                    foreach (XmlElement nodeItems in cat.ChildNodes)
                    {

                        if (nodeItems.Name == "wp:category_nicename")
                        {
                            c.CatUrl = nodeItems.InnerText;
                        }
                        if (nodeItems.Name == "wp:cat_name")
                        {
                            c.CatName = nodeItems.InnerText;
                            // The description is the name with "_Description" appended, so "News"
                            // gives "News_Description".
                            c.CatDescription = nodeItems.InnerText + "_Description";
                        }

                        if (nodeItems.Name == "wp:category_parent")
                        {
                            if (nodeItems.InnerText == "")
                            {
                                c.ParentID = 0;
                            }
                            else
                            {
                                // The parent is looked up by its nicename among categories already
                                // stored, and the last match is taken. It must have been created
                                // earlier in this loop or before the import, because Last() throws
                                // on an empty result and that aborts the import with 0.
                                c.ParentID = new CategoriesController().GetTagsOrCategoriesByCatUrl(nodeItems.InnerText, false).Last().CatID;
                            }
                        }
                    }
                    c.IsPublic = true;
                    c.IsTag = false;
                    CategoriesController conCat = new CategoriesController();
                    conCat.CreateCategory(c);
                }

                /////
                ////get Tags
                /////
                foreach (XmlElement tag in doc.SelectNodes("rss/channel/wp:tag", nsmgrNSNameTable))
                {
                    // Tags go through the same controller as categories and are distinguished by
                    // IsTag. They are always top level (ParentID 0), and their slug is stored in
                    // TagUrl rather than CatUrl.
                    Categories t = new Categories();
                    foreach (XmlElement nodeItems in tag.ChildNodes)
                    {

                        if (nodeItems.Name == "wp:tag_slug")
                        {
                            t.TagUrl = nodeItems.InnerText;
                        }

                        if (nodeItems.Name == "wp:tag_name")
                        {
                            t.CatName = nodeItems.InnerText;
                        }
                    }
                    t.ParentID = 0;
                    t.IsPublic = true;
                    t.IsTag = true;
                    CategoriesController conCatT = new CategoriesController();
                    conCatT.CreateCategory(t);
                }

                // A new field set is created on every run, so importing the same file twice yields
                // two field sets.
                FieldSetController tcController = new FieldSetController();
                FieldSet fset = new FieldSet();
                fset.FieldSetName = "WordPress Import";
                fset.FieldSetDescription = "WordPress Import";
                fset.FSetTypeID = (int)FSetType.blog;
                tcController.CreateFieldSet(fset);
                // FieldSetID is read right after CreateFieldSet, so the fields and articles below
                // rely on that call having filled it in.
                fieldSetId = fset.FieldSetID;

                //create a Field that would match that of a "WordPress record"
                FieldsController fc = new FieldsController();
                // The fields are created in the order Title, Body, Extract, Image, which is the
                // order in which fda1 slots 0 to 3 are filled below; all of them share Sort 0.
                Field f1 = new Field();
                f1.TypeID = (int)FType.text;
                f1.FieldName = "Title";
                f1.FieldSetID = fset.FieldSetID;
                f1.Sort = 0;
                f1.Required = false;
                fc.CreateField(f1);
                Field f2 = new Field();
                f2.TypeID = (int)FType.html;
                f2.FieldName = "Body";
                f2.FieldSetID = fset.FieldSetID;
                f2.Sort = 0;
                f2.Required = false;
                fc.CreateField(f2);
                Field f3 = new Field();
                f3.TypeID = (int)FType.html;
                f3.FieldName = "Extract";
                f3.FieldSetID = fset.FieldSetID;
                f3.Sort = 0;
                f3.Required = false;
                fc.CreateField(f3);
                Field f4 = new Field();
                f4.TypeID = (int)FType.file;
                f4.FieldName = "Image";
                f4.FieldSetID = fset.FieldSetID;
                f4.Sort = 0;
                f4.Required = false;
                fc.CreateField(f4);

                //prep for field content
                string title = "";
                int wpMainID = 0;
                var retList = new List<int>();
                var fields = fc.GetFields(fset.FieldSetID);
                int flCount = fields.Count();
                bool isPublishedPost = false;

                // The array holds one value slot per field returned by GetFields. It is reused for
                // every post rather than recreated, so each slot has to be rewritten or cleared
                // for each post.
                string[] fda1 = new string[flCount];

                //process with xpath to get each item node and save it in a nodelist called itemList
                XmlNodeList itemList = doc.SelectNodes("rss/channel/item");
                //loop through each item node
                foreach (XmlElement item in itemList)
                {
                    //get the post id
                    XmlNodeList postIDNode = item.GetElementsByTagName("wp:post_id");

                    //get the article's status
                    XmlNodeList statusNode = item.GetElementsByTagName("wp:status");

                    //get the article's post type
                    XmlNodeList postTypeNode = item.GetElementsByTagName("wp:post_type");

                    var article = new ContentData();
                    // Only items that are posts with status publish are imported here; pages,
                    // drafts and attachments are skipped, though attachments are read again in the
                    // image scan below.
                    if (postTypeNode[0].InnerText == "post" && statusNode[0].InnerText == "publish")
                    {
                        //get article id
                        wpMainID = Convert.ToInt32(postIDNode[0].InnerText);
                        isPublishedPost = true;
                        //get the article's pubDate
                        XmlNodeList pubDateNode = item.GetElementsByTagName("pubDate");

                        //get the article's creator
                        XmlNodeList creatorNode = item.GetElementsByTagName("dc:creator");

                        // Both the creation and the modification time come from pubDate; StartDT,
                        // further down, comes from wp:post_date instead.
                        article.CreatedDT = Convert.ToDateTime(pubDateNode[0].InnerText);

                        article.LastModifiedDT = Convert.ToDateTime(pubDateNode[0].InnerText); ;
                                                
                        ArrayList arrlistUsers = DotNetNuke.Entities.Users.UserController.GetUsers(PortalSettings.Current.PortalId);

                        // The creator is matched on display name, not username. With several
                        // matches the last one wins, and with none CreatedBy keeps its default.
                        foreach (UserInfo user in arrlistUsers)
                        {
                            if (user.DisplayName == creatorNode[0].InnerText)
                            {
                                author = user;
                                article.CreatedBy = author.UserID;
                                article.LastModifiedBy = author.UserID;
                            }
                        }

                        if (article.CreatedBy == 0)
                        {
                            foreach (UserInfo user in arrlistUsers)
                            {
                                if (user.DisplayName == creatorNode[0].InnerText)
                                {
                                    author = user;
                                    article.CreatedBy = author.UserID;
                                    article.LastModifiedBy = author.UserID;
                                }
                            }
                        }

                        //get the article's post date
                        XmlNodeList postDateNode = item.GetElementsByTagName("wp:post_date");

                        article.StartDT = Convert.ToDateTime(postDateNode[0].InnerText);

                        //get the article's post name
                        XmlNodeList postNameNode = item.GetElementsByTagName("wp:post_name");

                        XmlNodeList titleNode = item.GetElementsByTagName("title");

                        // The post slug serves as both the article URL and its meta title.
                        article.Url = postNameNode[0].InnerText;

                        article.Title = titleNode[0].InnerText;

                        article.MetaTitle = postNameNode[0].InnerText;

                        title = titleNode[0].InnerText;

                        // Slot 0 holds the Title field.
                        fda1[0] = titleNode[0].InnerText;

                        if (statusNode[0].InnerText == "publish")
                        {
                            article.Active = 1;
                        }
                        else
                        {
                            article.Active = 0;
                        }

                        XmlNodeList menu = item.GetElementsByTagName("wp:menu_order");
                        // Convert.ToInt16 throws for a menu order outside the Int16 range, which
                        // aborts the whole import.
                        article.Sort = Convert.ToInt16(menu[0].InnerText);
                        XmlNodeList content = item.GetElementsByTagName("content:encoded");
                        // Slot 1 holds the Body field; newlines become <br /> so that line breaks
                        // survive as HTML.
                        fda1[1] = content[0].InnerText.Replace("\n", "<br />");

                        if (fda1[1].Contains("[embed]"))
                        {
                            // Only the first [embed]...[/embed] pair is located. For
                            // "x[embed]URL[/embed]y", start points just past "[embed]" and clipVar
                            // is URL. If there is no closing marker, end is -1 and Substring
                            // throws, aborting the import.
                            int start = fda1[1].IndexOf("[embed]") + "[embed]".Length;
                            int end = fda1[1].IndexOf("[/embed]");
                            string clipVar = fda1[1].Substring(start, end - start);
                            // newValue starts as the unchanged body, so a clip that matches
                            // neither branch leaves the markers in place.
                            string newValue = fda1[1];
                            if (clipVar.Contains("youtu")) {
                                /// remove the embed
                                fda1[1] = fda1[1].Replace(clipVar, "");

                                // After the clip text is removed from the body, "watch?v=" is
                                // rewritten to "embed/", so a link ending in "watch?v=abc" becomes
                                // an iframe source ending in "embed/abc".
                                clipVar = clipVar.Replace("watch?v=", "embed/");
                                string ytRes = "<div class='intrinsic-container'><iframe width='560' height='315' src='ReplaceURL' frameborder='0' allowfullscreen>";
                                ytRes = ytRes.Replace("ReplaceURL", clipVar);
                            
                                // Every [embed] marker becomes the iframe's opening markup and
                                // every [/embed] marker becomes its closing markup.
                                newValue = fda1[1].Replace("[embed]", ytRes);
                                newValue = newValue.Replace("[/embed]", "</iframe></div>");
                            }

                            if (clipVar.Contains("twitter"))
                            {
                                // The clip URL is appended unescaped to the oEmbed endpoint. The
                                // endpoint answers with JSON whose html member replaces the
                                // [embed] marker.
                                var requestUriString = "https://publish.twitter.com/oembed?url=" + clipVar;
                               string responseResult = string.Empty;
                               var webRequest = (HttpWebRequest)WebRequest.Create(requestUriString);
                               webRequest.Method = "GET";
                               webRequest.Accept = "application/json";
                               webRequest.UserAgent = "Foo";
                               webRequest.ContentType = "applicaton/json;charset=utf-8";
                               
                               // These two clip IDs get a fixed not-found message instead of a
                               // request.
                               if (clipVar.Contains("816500398991273984") || clipVar.Contains("817864861862526976")) {
                                   newValue = fda1[1].Replace("[embed]", "Sorry, that page doesn’t exist!");
                                   newValue = newValue.Replace("[/embed]", "");
                                } else { 
                               // GetResponse throws on network or HTTP errors. Nothing here
                               // catches that, so it ends the whole import with 0.
                               using (var responseStream = new StreamReader(webRequest.GetResponse().GetResponseStream()))
                               {
                                responseResult = responseStream.ReadToEnd();
                                var fromJson = DotNetNuke.Common.Utilities.Json.Deserialize<Tweet>(responseResult);
                                newValue = fda1[1].Replace("[embed]", fromJson.html);
                                    newValue = newValue.Replace("[/embed]", ""); }}
                            }
                                fda1[1] = newValue;
                        }
                        string excerpt = "";
                        // The excerpt is taken from the raw post content, not from the rewritten
                        // body: HtmlAgilityPack strips the tags and HtmlDecode turns entities back
                        // into characters.
                        if (!string.IsNullOrEmpty(content[0].InnerText))
                        {
                            HtmlAgilityPack.HtmlDocument htmlDoc = new HtmlAgilityPack.HtmlDocument();
                            htmlDoc.LoadHtml(content[0].InnerText);
                            excerpt = HttpUtility.HtmlDecode(htmlDoc.DocumentNode.InnerText);

                        }
                        // Slot 2 holds the Extract: at most 200 characters plus "...". A
                        // 350-character text gives 203 characters, and empty content gives just
                        // "...".
                        fda1[2] = (excerpt.Length > 200 ? excerpt.Substring(0, 200) : excerpt) + "...";

                        int fImage = 0;

                        // The featured image comes from the _thumbnail_id postmeta entry, read by
                        // position with the key at child 0 and the value at child 1. The last such
                        // entry wins, and 0 means none.
                        foreach (XmlElement f in item.GetElementsByTagName("wp:postmeta"))
                        {
                            if (f.ChildNodes[0].InnerText == "_thumbnail_id")
                            {
                                fImage = Convert.ToInt32(f.ChildNodes[1].InnerText);
                            }
                        }

                        bool imageSaved = false;
                        // For each post, every item in the export is scanned again for attachments
                        // whose parent is this post or whose ID equals the thumbnail ID.
                        foreach (XmlElement itemrepeats in doc.SelectNodes("rss/channel/item"))
                        {
                            XmlNodeList IDNode = itemrepeats.GetElementsByTagName("wp:post_id");
                            XmlNodeList pIDNode = itemrepeats.GetElementsByTagName("wp:post_parent");
                            XmlNodeList ptypeNode = itemrepeats.GetElementsByTagName("wp:post_type");

                            if (ptypeNode[0].InnerText == "attachment")
                            {
                                if (Convert.ToInt32(pIDNode[0].InnerText) == wpMainID || Convert.ToInt32(IDNode[0].InnerText) == fImage)
                                {
                                    XmlNodeList attlinkNode = itemrepeats.GetElementsByTagName("wp:attachment_url");
                                    new HtmlAgilityPack.HtmlDocument().LoadHtml(attlinkNode[0].InnerText);
                                    string parsedText = "";
                                    int attachmentId = 0;
                                                                       
                                    // The Uri constructor sits outside the inner try, so a
                                    // malformed attachment URL aborts the import rather than only
                                    // this attachment.
                                    Uri MyUrl = new Uri(attlinkNode[0].InnerText);
                                    string ext = System.IO.Path.GetExtension(MyUrl.AbsoluteUri);
                                        parsedText = attlinkNode[0].InnerText;
                                        try
                                        {
                                            // The attachment's title becomes the file name. Spaces
                                            // and slashes turn into hyphens and quotes and colons
                                            // are dropped, so "My Photo: 1/2" becomes
                                            // "My-Photo-1-2"; the URL's extension is appended
                                            // later.
                                            title = itemrepeats.GetElementsByTagName("title")[0].InnerText.Replace(" ", "-").Replace("\"", "").Replace(":", "").Replace("/", "-").Replace("\\", "-");
                                            
                                            // Only http or https URLs whose host contains siteurl
                                            // are downloaded. Other matching attachments leave
                                            // slot 3 as it was and still skip the clearing step
                                            // through the continue below.
                                            if ((MyUrl.Scheme == Uri.UriSchemeHttp || MyUrl.Scheme == Uri.UriSchemeHttps) && MyUrl.Host.Contains(siteurl))
                                            {
                                                var folderPath = PortalSettings.Current.HomeDirectory;
                                                folderPath = folderPath.Substring(1);
                                                MemoryStream stream = new MemoryStream(DownloadData(parsedText));
                                                FolderManager.Instance.GetFolder(PortalSettings.Current.PortalId, folderPath);

                                                IFolderInfo destinationFolder = null;
                                                // Files go into a portal folder named wpimages,
                                                // which is created on first use.
                                                if (FolderManager.Instance.GetFolder(PortalSettings.Current.PortalId, "wpimages") != null)
                                                {
                                                    destinationFolder = FolderManager.Instance.GetFolder(PortalSettings.Current.PortalId, "wpimages");
                                                }
                                                else
                                                    destinationFolder = FolderManager.Instance.AddFolder(PortalSettings.Current.PortalId, "wpimages");

                                                // AddFile stores the downloaded bytes under the
                                                // sanitised title plus extension, and the new file's
                                                // ID becomes slot 3, the Image field.
                                                IFileInfo file = FileManager.Instance.AddFile(destinationFolder, title + ext.ToString(), stream, false, false, "");
                                                stream.Close();
                                                attachmentId = file.FileId;
                                                fda1[3] = file.FileId.ToString();
                                                imageSaved = true;
                                                // Any doubled portal prefix in the local URL is
                                                // collapsed, so for portal 0
                                                // "/Portals/0//Portals/0/wpimages/a.jpg" becomes
                                                // "/Portals/0/wpimages/a.jpg". Every occurrence of
                                                // the remote URL in the body is then pointed at the
                                                // local file.
                                                if (fda1[1] != "")
                                                { string pre = GetPath(attachmentId).Replace("/Portals/" + PortalSettings.Current.PortalId + "//Portals/" + PortalSettings.Current.PortalId + "/", "/Portals/" + PortalSettings.Current.PortalId + "/"); fda1[1] = fda1[1].Replace(parsedText, pre); fda1[3] = attachmentId.ToString(); }
                                            }
                                            // continue skips the clearing of slot 3 below for a
                                            // handled attachment.
                                            continue;
                                        }
                                        catch (Exception exc)
                                        {
                                            // A failed download or file save is logged and only
                                            // this attachment is skipped; the post is still
                                            // imported.
                                            title = title ?? "";
                                            DotNetNuke.Services.Exceptions.Exceptions.LogException(exc);
                                            continue;
                                        }
                                }
                            }

                            // This runs for every item that is not a handled attachment. Until an
                            // image has been saved for this post, slot 3 is kept empty, so the
                            // reused array does not carry the previous post's image ID.
                            if (!imageSaved)
                            {
                                fda1[3] = "";
                            }
                        }
                        imageSaved = false;
                    }
                    

                    ////Creating the articles with their associated values
                    if (isPublishedPost)
                    {
                        article.FieldSetID = fset.FieldSetID;
                        article.PortalID = PortalSettings.Current.PortalId;
                        article.FieldSetID = fset.FieldSetID;

                        // Helper.createxml builds the article's ContentXML from the new field
                        // set's ID, its fields and the slot values.
                        article.ContentXML = Helper.createxml(fset.FieldSetID, fields, fda1);
                        ContentController conCon2 = new ContentController();
                        // ContentID is read after CreateArticles, so the comments and category
                        // links below rely on that call having set it.
                        conCon2.CreateArticles(article);

                        // Maps each export comment ID to the new CommentID for this post only, so
                        // replies can point at parents imported earlier in the same post.
                        Hashtable pID = new Hashtable();

                        foreach (XmlElement comment in item.GetElementsByTagName("wp:comment"))
                        {
                            // Comments are read by child position: 0 ID, 1 author, 2 email, 3
                            // website, 4 IP, 5 date, 7 text, 8 approval state, 9 type, 10 parent
                            // ID. Only comments marked "1" or "post-trashed" are kept, pingbacks
                            // are dropped, and every imported comment is marked approved.
                            if (comment.ChildNodes[8].InnerText == "1" || comment.ChildNodes[8].InnerText == "post-trashed")
                            {
                                if (comment.ChildNodes[9].InnerText != "pingback")
                                {
                                    CommentsController conComm = new CommentsController();
                                    Comments newComment = new Comments();
                                    newComment.Approved = true;
                                    newComment.Author = comment.ChildNodes[1].InnerText;
                                    newComment.Comment = comment.ChildNodes[7].InnerText;
                                    newComment.ContentID = article.ContentID;
                                    // The creator and last modifier are the portal's current user,
                                    // not the comment author, whose name and email are stored as
                                    // text.
                                    newComment.CreatedByUser = PortalSettings.Current.UserId;
                                    newComment.CreatedOnDate = Convert.ToDateTime(comment.ChildNodes[5].InnerText);;
                                    newComment.Email = comment.ChildNodes[2].InnerText;
                                    newComment.IP = comment.ChildNodes[4].InnerText;
                                    newComment.IsDeleted = false;
                                    newComment.LastModifiedOnDate = Convert.ToDateTime(comment.ChildNodes[5].InnerText);;
                                    newComment.LastModifiedByUser = PortalSettings.Current.UserId;
                                    // Parent 0 marks a top-level comment and becomes -1. A parent
                                    // ID not yet in pID gives null from the Hashtable, which
                                    // Convert.ToInt32 turns into 0.
                                    if (Convert.ToInt32(comment.ChildNodes[10].InnerText) == 0)
                                    {
                                        newComment.ParentID = -1;
                                    }
                                    else
                                    {
                                        newComment.ParentID = Convert.ToInt32(pID[comment.ChildNodes[10].InnerText]);
                                    }
                                    newComment.Title = "RE:" + article.Title;
                                    newComment.Website = comment.ChildNodes[3].InnerText;
                                    conComm.CreateComments(newComment);
                                    pID[comment.ChildNodes[0].InnerText] = newComment.CommentID;
                                }
                            }
                        }

                        // The text of each category element is looked up with
                        // GetTagCategoriesIDName and the first match is linked to the article;
                        // names with no stored category or tag are skipped.
                        XmlNodeList CatListNode = item.GetElementsByTagName("category");

                        for (int catcount = 0; catcount < CatListNode.Count; catcount++)
                        {
                            CategoriesController conCat = new CategoriesController();
                            Categories cat = conCat.GetTagCategoriesIDName(CatListNode[catcount].InnerText).FirstOrDefault();

                            if (cat != null)
                            {
                                ContentCategories conCatArt = new ContentCategories();
                                conCatArt.CatID = cat.CatID;
                                conCatArt.ContentID = article.ContentID;
                                ContentCategoriesController conContconCat = new ContentCategoriesController();
                                conContconCat.CreateContentCategory(conCatArt);
                            }
                        }
                        // Reset so that the next item is only created if it is itself a published
                        // post.
                        isPublishedPost = false;
                    }
                }
                return fieldSetId;
            }
            catch (Exception exc)
            {
                DotNetNuke.Services.Exceptions.Exceptions.LogException(exc);
                return 0;
            }
        }
        private static string GetPath(int fileId)
        {
            // Returns the file manager's URL for the file, or an empty string when no file has
            // that ID.
            IFileInfo fi = FileManager.Instance.GetFile(fileId);
            if (fi != null)
            {
                return FileManager.Instance.GetUrl(fi);
            }

            return "";
        }
        public static byte[] DownloadData(string Url)
        {
            // Request failures throw to the caller; ImportWordPressXML catches them per
            // attachment.
            byte[] content = new byte[] { };

            // Request the remote file and start the read process.
            WebResponse webResponse = WebRequest.Create(Url).GetResponse();
            Stream s = webResponse.GetResponseStream();
            // Need a localized byte array as a buffer to read the stream data through.
            byte[] buffer = new byte[1024];
            int readAmount = (int)webResponse.ContentLength;
            // This loop works through the response stream and writes the bytes into memory.
            MemoryStream ms = new MemoryStream();
            // Reads at most 1024 bytes per call until Read returns 0, so a 2500-byte body takes at
            // least three reads. An empty body yields an empty array.
            while (true)
            {
                int read = s.Read(buffer, 0, buffer.Length);
                if (read == 0)
                {
                    break;
                }

                ms.Write(buffer, 0, read);

            }
            content = ms.ToArray();

            s.Close();
            ms.Close();

            return content;
        }
        /// <summary>
        /// Imports CSV in to new Field Set.
        /// </summary>
        /// <param name="pid">Portal ID</param>
        /// <param name="fileName">File Name</param>
        /// <returns></returns>
        public static string ImportCSV(int pid, string fileName)
        {
            // headerRead is false only while the first row is processed: that row defines the
            // fields, and every later row becomes an article.
            bool headerRead = false;
            FieldSetController tcController = new FieldSetController();
            FieldSet fset = new FieldSet();
            fset.FieldSetName = "CSV Import";
            fset.FieldSetDescription = "CSV Import";
            fset.FSetTypeID = (int)FSetType.blog;
            // A new "CSV Import" field set is created on each call before the file is opened, so
            // it exists even if parsing fails.
            tcController.CreateFieldSet(fset);
            FieldsController fc = new FieldsController();
            Field f = new Field();
            ContentController conCon = new ContentController();
            ContentData article = new ContentData();

            // The file is read from the portal's home directory, with a comma as the only
            // delimiter.
            using (TextFieldParser parser = new TextFieldParser(PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath + fileName))
            {
                parser.SetDelimiters(new string[] { "," });
                string[] heads = parser.ReadFields();
                // The value array is sized by the header row, so column positions line up with the
                // fields created from it.
                string[] fda1 = new string[heads.Count()];
                while (heads != null)
                {
                    int arWrite = 0;
                    foreach (string line in heads)
                    {
                        if (!headerRead)
                        {
                            f.TypeID = (int)FType.text;
                            f.FieldName = line;
                            f.FieldSetID = fset.FieldSetID;
                            // Sort follows the column position, so the third header gets Sort 2.
                            f.Sort = arWrite;
                            f.Required = false;
                            fc.CreateField(f);
                            arWrite++;
                        }
                        else
                        {
                            // Data rows fill the slots by column index, in the same order as the
                            // header fields.
                            fda1[arWrite] = line;
                            arWrite++;
                        }
                    }

                    if (headerRead)
                    {
                        article.Active = 1;
                        article.StartDT = null;
                        article.EndDT = null;
                        article.PortalID = pid;
                        // Dates use DateTime.Today, which is midnight of the import day, and the
                        // current user is recorded as creator and last modifier.
                        article.CreatedDT = System.DateTime.Today;
                        article.CreatedBy = UserController.GetCurrentUserInfo().UserID;
                        article.LastModifiedDT = System.DateTime.Today;
                        article.LastModifiedBy = UserController.GetCurrentUserInfo().UserID;
                        article.FieldSetID = fset.FieldSetID;
                        // The first column serves as the title and, lowercased with spaces turned
                        // into hyphens, as the URL: "My First Post" gives "my-first-post".
                        article.Title = fda1[0];
                        article.ModuleID = 0;
                        article.Url = fda1[0].ToLower().Replace(" ", "-");
                        article.Sort = 0;
                        var fields = fc.GetFields(fset.FieldSetID);
                        article.ContentXML = Helper.createxml(fset.FieldSetID, fields, fda1);
                        conCon.CreateArticles(article);
                    }
                    else
                    {
                        headerRead = true;
                    }
                    // ReadFields returns null at the end of the file, which ends the loop.
                    heads = parser.ReadFields();
                }
            }
            // Always returns an empty string. Failures surface as exceptions from the parser or
            // the controllers, since nothing here catches them.
            return "";
        }
    }
}
