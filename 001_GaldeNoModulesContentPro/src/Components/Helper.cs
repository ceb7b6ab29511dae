/*
 * Static helpers shared by the content module's views and editors. GetListOfArticles chooses one
 * ContentController query from the view's settings and from the tag, category, month and group
 * values. GetSortFieldType supplies the sort type those queries take, and GetTemplate supplies the
 * field set. Content is stored as an XML document of Field elements: createxml writes it, and
 * getxmlrazor reads it back into a flat array of field ID and display value pairs. The remaining
 * helpers format URLs, dates and text, build category trees, and copy content into a version
 * record.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using System.Web;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Common;
using System.Text.RegularExpressions;
using System.Xml;
using System.IO;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Services.FileSystem;
using System.Web.UI.WebControls;
using HtmlAgilityPack;


namespace galdeno.Modules.ContentPro.Components
{
    public static class Helper
    {
        /// <summary>
        /// Creates the safe URL.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        public static string CreateSafeURL(string value)
        {
            // Trims the value and deletes every character that is not an ASCII letter, digit,
            // whitespace or hyphen. It then lowercases the result and turns each space into a
            // hyphen. For example, " Café & Bar " trims to "Café & Bar", loses é and & to give
            // "Caf  Bar", and ends as "caf--bar". Other whitespace such as tabs survives
            // unchanged.
            return Regex.Replace(value.Trim(), "(\\{0})|[^0-9a-zA-Z\\s\\-]", "$1").ToLower().Replace(" ", "-");
        }
        /// <summary>
        /// Relatives the URL.
        /// </summary>
        /// <param name="TabID">The tab ID.</param>
        /// <param name="portal">The portal.</param>
        /// <param name="url">The URL.</param>
        /// <param name="param">The param.</param>
        /// <returns></returns>
        public static string RelativeURL(int TabID, PortalSettings portal, string url, string param)
        {
            Uri x = new Uri(DotNetNuke.Common.Globals.NavigateURL(TabID, false, portal, "", "", url, param));
            return x.PathAndQuery;
        }
        /// <summary>
        /// Gets the template.
        /// </summary>
        /// <param name="TempID">The temp ID.</param>
        /// <returns></returns>
        public static Templates GetTemplate(int? TempID)
        {
            TemplatesController tc = new TemplatesController();
            // Convert.ToInt32 on a null TempID gives 0, so a missing template ID becomes a lookup
            // of template 0.
            return tc.GetTemplated(Convert.ToInt32(TempID));
        }
        /// <summary>
        /// Gets the path.
        /// </summary>
        /// <param name="fileId">The file id.</param>
        /// <returns></returns>
        private static string GetPath(int fileId)
        {
            IFileInfo file = DotNetNuke.Services.FileSystem.FileManager.Instance.GetFile(fileId);
            if (file != null)
            {
                // Collapses a doubled portal prefix using the current request's portal ID. For
                // example, with portal 0, /Portals/0//Portals/0/img.png becomes
                // /Portals/0/img.png.
                return DotNetNuke.Services.FileSystem.FileManager.Instance.GetUrl(file).Replace("/Portals/" + PortalSettings.Current.PortalId + "//Portals/" + PortalSettings.Current.PortalId, "/Portals/" + PortalSettings.Current.PortalId);
            }
            else
            {
                // An unknown file ID yields an empty string, which getxmlrazor stores as the
                // field's display value.
                return "";
            }

        }
        /// <summary>
        /// Gets the list of tags.
        /// </summary>
        /// <param name="ContentID">The content ID.</param>
        /// <param name="TabID">The tab ID.</param>
        public static void GetTagsList(int ContentID, int TabID, ref List<Categories> RazorTagList, ref List<Categories> RazorCategoryList)
        {
            CategoriesController cc = new CategoriesController();
            ContentCategoriesController cont = new ContentCategoriesController();
            Categories c = new Categories();
            // Each link row of the content item is resolved first as a tag and then as a category.
            // A match gets a TagUrl on TabID carrying a cptag query value built from its CatUrl,
            // and is appended to the matching list. An ID that is neither is skipped. Both lists
            // are passed by ref but are only appended to, never replaced.
            foreach (ContentCategories Con in cont.GetContentCategory(ContentID))
            {
                c = cc.GetTagByID(Con.CatID);
                if (c != null)
                {
                    c.TagUrl = Globals.NavigateURL(TabID, false, PortalSettings.Current, "", "", "", "cptag=" + c.CatUrl);
                    RazorTagList.Add(c);
                }
                else
                {
                    c = cc.GetCategoryByID(Con.CatID);
                    if (c != null)
                    {
                        // Categories get the same cptag query name as tags, built from their own
                        // CatUrl.
                        c.TagUrl = Globals.NavigateURL(TabID, false, PortalSettings.Current, "", "", "", "cptag=" + c.CatUrl);
                        RazorCategoryList.Add(c);
                    }
                }
            }
        }
        /// <summary>
        /// Gets the data.
        /// </summary>
        /// <param name="ArtID">The art ID.</param>
        /// <param name="FieldSetID">The field set ID.</param>
        public static object[] getxmlrazor(int ArtID, int FieldSetID)
        {
            ContentController con = new ContentController();
            FieldsController fc = new FieldsController();
            ContentData c;
            // Holds two slots for each field in the field set: the field ID string, then its
            // display value in the next slot, in the order the Field elements appear in the XML.
            // For example, 3 fields give 6 slots. Slots stay null when the XML holds fewer
            // matching fields.
            object[] row1 = new object[fc.Count(FieldSetID) * 2];
            List<Field> fields = fc.GetFieldByFSet(FieldSetID).ToList();
            c = con.GetArticlesN(ArtID);
            string s = "";
            int fid = 0;
            string field = "";
            string fname = "";
            int typeID;
            XmlDocument doc = new XmlDocument();

            // ContentXML is the document createxml writes: an Article root with one Field element
            // per field. Each Field carries FieldID, FieldName and TypeID attributes, and its
            // stored value is the element text.
            doc.LoadXml(c.ContentXML);
            {
                XmlNodeList elemList = doc.GetElementsByTagName("Field");
                int count = 0;
                FieldOptionsController foController = new FieldOptionsController();
                foreach (XmlElement el in doc.SelectNodes("//Field"))
                {
                    // Only Field elements whose FieldID still exists and belongs to this view's
                    // field set are read. Other elements are skipped without using any slots.
                    if (fc.GetFieldsd(Convert.ToInt32(el.GetAttribute("FieldID"))) != null)
                    {
                        fid = Convert.ToInt32(el.GetAttribute("FieldID"));
                        if (fields.Find(f => f.FieldID == fid) != null)
                        {
                            if (el.HasAttribute("FieldID"))
                            {
                                s = el.GetAttribute("FieldID");
                                // The ID string goes into the even slot, and count then points at
                                // the value slot that the branches below fill.
                                row1[count] = s;
                                count++;
                            }
                            typeID = Convert.ToInt32(el.GetAttribute("TypeID"));
                            fname = el.GetAttribute("FieldName");
                            string a = "";
                            // TypeID decides how the stored text becomes a display value. In each
                            // special case below, empty text or -1 means no value and yields an
                            // empty string.
                            if (typeID == 10)
                            {
                                if ((el.InnerText == "") || (el.InnerText == "-1"))
                                {
                                    row1[count] = "";
                                }
                                else
                                {
                                    a = el.InnerText;
                                    // Type 10 stores a comma-separated list of option values, and
                                    // each value is replaced by its option Text. The check flag
                                    // keeps a leading comma off the first entry. For example,
                                    // stored 2,5 with options 2=Red and 5=Blue gives Red,Blue.
                                    string[] value = a.Split(',');
                                    string Final = "";
                                    bool check = true;
                                    for (int j = 0; j < value.Count(); j++)
                                    {
                                        if (check)
                                        {
                                            Final = foController.GetFieldOptionByValue(value[j], fid).Text;
                                            check = false;
                                        }
                                        else
                                        {
                                            Final = Final + "," + foController.GetFieldOptionByValue(value[j], fid).Text;
                                        }
                                    }
                                    row1[count] = Final;
                                }
                            }
                            else if ((typeID == 11) || (typeID == 8))
                            {
                                if ((el.InnerText == "") || (el.InnerText == "-1"))
                                {
                                    row1[count] = "";
                                }
                                else
                                {
                                    //fields based on field options
                                    a = el.InnerText;
                                    // Types 11 and 8 store a single option value, which is mapped
                                    // to that option's Text.
                                    row1[count] = foController.GetFieldOptionByValue(el.InnerText, fid).Text;
                                }
                            }
                            else if ((typeID == 3) || (typeID == 6))
                                //getting file or image path
                            {
                                if ((el.InnerText == "") || (el.InnerText == "-1"))
                                {
                                    row1[count] = "";
                                }
                                else
                                {
                                    a = el.InnerText;
                                    // Types 3 and 6 store a file ID. The literal No Image is
                                    // treated as empty; otherwise GetPath turns the ID into the
                                    // file's URL, or an empty string if the file is not found.
                                    if (a == "No Image")
                                    {
                                        a = "";
                                    }
                                    else
                                    {
                                        a = GetPath(Convert.ToInt32(a));
                                    }
                                    row1[count] = a;
                                }
                            }
                            else if (typeID == 7)
                                //getting page name
                            {
                                if ((el.InnerText == "") || (el.InnerText == "-1"))
                                {
                                    row1[count] = "";
                                }
                                else
                                {
                                    a = el.InnerText;
                                    // Type 7 holds either an external link, passed through
                                    // unchanged when it contains http, or a tab ID that
                                    // NavigateURL turns into that page's URL.
                                    if (a.Contains("http"))
                                    {
                                        row1[count] = a;
                                    }
                                    else
                                    {
                                        a = Globals.NavigateURL(Convert.ToInt32(a));
                                        row1[count] = a;
                                    }
                                }
                            }
                            else
                                if (typeID == 2 && (fname == "Ventrian Images" || fname == "Ventrian Files"))
                                {
                                    if ((el.InnerText == "") || (el.InnerText == "-1"))
                                    {
                                        row1[count] = "";
                                    }
                                    else
                                    {
                                        a = el.InnerText;
                                        string[] FileIDs = a.Split(',');
                                        if (fname == "Ventrian Images")
                                        {
                                            List<IFileInfo> InList = new List<IFileInfo>();
                                            foreach (var x in FileIDs)
                                            {
                                                InList.Add(FileManager.Instance.GetFile(Convert.ToInt32(x)));
                                            }
                                            row1[count] = InList;
                                        }
                                        else
                                        {
                                            List<IFileInfo> InList = new List<IFileInfo>();
                                            foreach (var x in FileIDs)
                                            {
                                                InList.Add(FileManager.Instance.GetFile(Convert.ToInt32(x)));
                                            }
                                            row1[count] = InList;
                                        }
                                    }
                                }
                                else
                                {
                                    // Every other type is returned as its raw element text.
                                    field = el.InnerText;
                                    row1[count] = field;
                                }
                        // Moves past the value slot. Because it sits inside the accepted-field
                        // block, rejected elements consume no slots.
                        count++;
                        }
                    }
                }
            }
            return row1;
        }
        /// <summary>
        /// Gets the list of articles.
        /// </summary>
        /// <param name="objView1">The obj view1.</param>
        /// <param name="MaxArticlesToReturn">The max articles to return.</param>
        /// <param name="NumArtFor">The num art for.</param>
        /// <param name="cptag">The cptag.</param>
        /// <param name="cpcat">The cpcat.</param>
        /// <param name="month">The month.</param>
        /// <param name="year">The year.</param>
        /// <param name="p">The p.</param>
        /// <param name="groupid">The groupid.</param>
        /// <returns></returns>
        public static List<ContentData> GetListOfArticles(Views objView1, int MaxArticlesToReturn, int NumArtFor, string cptag, string cpcat, string month, string year, string p, string groupid)
        {
            System.Collections.ObjectModel.Collection<RazorModel> model = new System.Collections.ObjectModel.Collection<RazorModel>();
            List<ContentData> articleList;
            int sortFieldType;
            ContentController contentController = new ContentController();
            TemplatesController tController = new TemplatesController();
            FieldsController fController = new FieldsController();
            // The view's template supplies the field set ID that every query below uses.
            Templates template = Helper.GetTemplate(objView1.TemplateID);
            string title = template.TemplateName;
            int fieldSetId = template.FieldSetID;
            Convert.ToInt32(p);
            FieldSetController fsController = new FieldSetController();

            string[][] intTypeID = new string[fController.Count(fieldSetId)][];

            // With CategoryOneFilter set, results are limited to categories. A cptag or cpcat
            // value narrows them to that single category; otherwise the view's own category list
            // is used. Without the flag, a positive OrderField sorts by that field. Otherwise the
            // tag or category value, the month, or a plain sorted list decide the query.
            if (objView1.CategoryOneFilter)
            {
                ViewCategoriesController vcc = new ViewCategoriesController();
                int catid = 0;
                // cptag is looked up in tag mode and takes precedence over cpcat. Only the first
                // entry matching the CatUrl is used.
                if (cptag != null || cpcat != null)
                {
                    CategoriesController cc = new CategoriesController();
                    Categories cat = new Categories();
                    if (cptag != null)
                    {
                        cat = cc.GetTagsOrCategoriesByCatUrl(cptag, true).FirstOrDefault();
                    }
                    else
                    {
                        cat = cc.GetTagsOrCategoriesByCatUrl(cpcat, false).FirstOrDefault();
                    }
                    if (cat != null)
                    {
                        catid = cat.CatID;
                        DataTable dt = new DataTable();
                        dt.Columns.Add("CatID", typeof(Int32));
                        // Wraps the single CatID in the same one-column CatID table shape that
                        // ContentCategoriesController.GetCategoriesByContent builds, so the
                        // category stored procedure can take one category.
                        dt.Rows.Add(catid);
                        ViewSettingController vsc2 = new ViewSettingController();
                        sortFieldType = GetSortFieldType(objView1.OrderField);
                        // The SocialGroups view setting is converted to bool and groupid to int; a
                        // null groupid string converts to 0. NumArtFor limits a single-category
                        // result, while the view-wide category path below passes
                        // MaxArticlesToReturn instead.
                        articleList = contentController.GetContentByCategorySortSP(Convert.ToBoolean(vsc2.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), dt, sortFieldType, fieldSetId, objView1.OrderField, objView1.OrderFilter, NumArtFor).ToList();
                    }
                    else
                    {
                        // An unknown tag or category URL yields null rather than an empty list, so
                        // callers must handle null.
                        articleList = null;
                    }
                }
                else
                {
                    ViewSettingController vsc2 = new ViewSettingController();
                    sortFieldType = GetSortFieldType(objView1.OrderField);
                    articleList = contentController.GetContentByCategorySortSP(Convert.ToBoolean(vsc2.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), vcc.GetCategoriesByView(objView1.ViewID), sortFieldType, fieldSetId, objView1.OrderField, objView1.OrderFilter, MaxArticlesToReturn).ToList();
                }
            }
            else
            {
                // OrderField values above zero are field IDs. Zero and negative values are fixed
                // sort choices that GetSortFieldType maps to types 0, 1 or 2.
                if (objView1.OrderField > 0)
                {
                    ViewSettingController vsc2 = new ViewSettingController();
                    sortFieldType = GetSortFieldType(objView1.OrderField);
                    articleList = contentController.GetContentByFieldSortSP(Convert.ToBoolean(vsc2.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), sortFieldType, fieldSetId, objView1.OrderField, objView1.OrderFilter).ToList();
                }
                else
                {
                    if (month != null)
                    {
                        string mon = month;
                        string yr = year;
                        ViewSettingController vsc2 = new ViewSettingController();
                        sortFieldType = GetSortFieldType(objView1.OrderField);
                        articleList = contentController.GetContentByDateCategorySortSP(Convert.ToBoolean(vsc2.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), sortFieldType, fieldSetId, objView1.OrderField, objView1.OrderFilter, yr, mon).ToList();
                    }
                    else
                    {
                        ViewSetting s = new ViewSetting();
                        ViewSettingController vsc2 = new ViewSettingController();
                        s = vsc2.GetViewSettingByViewName(objView1.ViewID, "SocialGroups");

                    }
                    // Whatever the month branch above assigned is replaced here. A tag or category
                    // value wins over month, and month wins over the unfiltered sorted list.
                    int catid = 0;
                    if (cptag != null || cpcat != null)
                    {
                        CategoriesController cc = new CategoriesController();
                        Categories cat = new Categories();
                        if (cptag != null)
                        {
                            cat = cc.GetTagsOrCategoriesByCatUrl(cptag, true).FirstOrDefault();
                        }
                        else
                        {
                            cat = cc.GetTagsOrCategoriesByCatUrl(cpcat, false).FirstOrDefault();
                        }
                        if (cat != null)
                        {
                            catid = cat.CatID;
                            DataTable dt = new DataTable();
                            dt.Columns.Add("CatID", typeof(Int32));
                            dt.Rows.Add(catid);
                            ViewSettingController vsc2 = new ViewSettingController();
                            sortFieldType = GetSortFieldType(objView1.OrderField);
                            articleList = contentController.GetContentByCategorySortSP(Convert.ToBoolean(vsc2.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), dt, sortFieldType, fieldSetId, objView1.OrderField, objView1.OrderFilter, NumArtFor).ToList();
                        }
                        else
                        {
                            articleList = null;
                        }
                    }
                    else if (month != null)
                    {
                        string mon = month;
                        string yr = year;
                        ViewSettingController vsc2 = new ViewSettingController();
                        sortFieldType = GetSortFieldType(objView1.OrderField);
                        articleList = contentController.GetContentByDateCategorySortSP(Convert.ToBoolean(vsc2.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), sortFieldType, fieldSetId, objView1.OrderField, objView1.OrderFilter, yr, mon).ToList();
                    }
                    else
                    {
                        ViewSettingController vsc2 = new ViewSettingController();
                        // With no tag, category or month, all content of the field set is returned
                        // in the view's sort order, with no result limit passed.
                        articleList = contentController.GetArticlesDelSort(Convert.ToBoolean(vsc2.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), fieldSetId, objView1.OrderField, objView1.OrderFilter).ToList();
                    }
                    List<ContentData> InList = new List<ContentData>();
                }
            }
            // articleList is null only when a tag or category URL matched nothing; every other
            // path assigns a list.
            return articleList;
        }
        /// <summary>
        /// Creates the XML.
        /// </summary>
        /// <param name="FieldSetID">The field set ID.</param>
        /// <param name="t">The t.</param>
        /// <param name="a">a</param>
        /// <returns></returns>
        public static string createxml(int FieldSetID, IEnumerable<Field> t, string[] a)
        {
            // Writes an Article root tagged with the field set ID and one Field element per field.
            // Fields and values are paired by position, so the n-th field gets a[n], and a must
            // have at least as many entries as t has fields. Writing into a StringBuilder makes
            // the declaration state utf-16, and WriteStartDocument(true) marks the document
            // standalone. For example, field 12 named Title with type 1 and value Hi gives a Field
            // element with those three attributes and Hi as its text.
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            StringBuilder strWriter = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(strWriter, settings))
            {
                writer.WriteStartDocument(true);
                writer.WriteStartElement("Article");
                writer.WriteAttributeString("FieldSetID", Convert.ToString(FieldSetID));

                int count = 0;
                foreach (Field f in t)
                {
                    if (f.FieldID == f.FieldID)
                    {
                        writer.WriteStartElement("Field");
                        writer.WriteAttributeString("FieldID", Convert.ToString(f.FieldID));
                        writer.WriteAttributeString("FieldName", Convert.ToString(f.FieldName));
                        writer.WriteAttributeString("TypeID", Convert.ToString(f.TypeID));
                        // WriteString escapes markup characters in the value, so stored text
                        // round-trips through getxmlrazor's LoadXml as plain text.
                        writer.WriteString(a[count]);
                        writer.WriteEndElement();
                        count++;
                    }
                    else
                    {
                        writer.WriteStartElement("Field");
                        writer.WriteAttributeString("FieldID", Convert.ToString(f.FieldID));
                        writer.WriteAttributeString("FieldName", Convert.ToString(f.FieldName));
                        writer.WriteAttributeString("TypeID", Convert.ToString(f.TypeID));
                        writer.WriteString(a[count]);
                        writer.WriteEndElement();
                        count++;
                    }
                }

                writer.WriteEndElement();
                writer.WriteEndDocument();
                writer.Close();
            }
            return strWriter.ToString();
        }
        /// <summary>
        /// Adds the childnodes.
        /// </summary>
        /// <param name="parentNode">The parent node.</param>
        /// <param name="cat">The cat.</param>
        /// <param name="IsCategoryAdmin">if set to <c>true</c> [is category admin].</param>
        public static void AddChildnodes(TreeNode parentNode, IEnumerable<Categories> cat, bool IsCategoryAdmin)
        {
            CategoriesController cc = new CategoriesController();

            // Clears existing children first so that rebuilding a node does not duplicate them.
            // The node's Value must parse as an integer category ID, or int.Parse throws.
            parentNode.ChildNodes.Clear();
            int parentID = int.Parse(parentNode.Value);
            foreach (Categories m in cat)
            {
                // Only entries whose ParentID equals this node's ID become children. Each child's
                // own children are fetched from the database and added recursively, so tree depth
                // follows the stored hierarchy.
                if (m.ParentID == parentID)
                {
                    TreeNode tempParent = new TreeNode(m.CatName, m.CatID.ToString());
                    IEnumerable<Categories> cat2 = cc.GetCategoriesChild(m.CatID);
                    if (IsCategoryAdmin == false)
                    {
                        AddChildnodes(tempParent, cat2, false);
                        // For non-admins, every generated child node is made non-selectable;
                        // admins keep the default select action. The passed-in parent node itself
                        // is left unchanged.
                        tempParent.SelectAction = TreeNodeSelectAction.None;
                    }
                    else
                    {
                        AddChildnodes(tempParent, cat2, true);
                    }
                    parentNode.ChildNodes.Add(tempParent);
                }
            }
        }
        /// <summary>
        /// Matches the version content.
        /// </summary>
        /// <param name="NewVersion">The new version.</param>
        /// <param name="d">The content.</param>
        public static Version MatchVersionContent(Version NewVersion, ContentData d)
        {
            // Copies the listed content fields onto the passed version object and returns that
            // same object. Any version property not listed here keeps its previous value.
            NewVersion.Active = d.Active;
            NewVersion.ContentID = d.ContentID;
            NewVersion.ContentXML = d.ContentXML;
            NewVersion.CreatedBy = d.CreatedBy;
            NewVersion.CreatedDT = d.CreatedDT;
            NewVersion.EndDT = d.EndDT;
            NewVersion.FieldSetID = d.FieldSetID;
            NewVersion.LastModifiedBy = d.LastModifiedBy;
            NewVersion.LastModifiedDT = d.LastModifiedDT;
            NewVersion.MetaDescription = d.MetaDescription;
            NewVersion.MetaKeywords = d.MetaKeywords;
            NewVersion.MetaTitle = d.MetaTitle;
            NewVersion.ModuleID = d.ModuleID;
            NewVersion.PortalID = d.PortalID;
            NewVersion.Sort = d.Sort;
            NewVersion.StartDT = d.StartDT;
            NewVersion.Title = d.Title;
            NewVersion.Url = d.Url;
            return NewVersion;
        }
        /// <summary>
        /// Gets the pretty date.
        /// </summary>
        /// <param name="d">The d.</param>
        /// <returns></returns>
        public static string GetPrettyDate(DateTime d)
        {
            // The culture is used only for the short-date form; the relative phrases are fixed
            // English. A future date returns null. For example, 10 days ago skips the same-day and
            // under-a-week rules and gives Ceiling(10/7) = 2, so 2 weeks ago; 45 days ago prints
            // as a culture short date.
            System.Globalization.CultureInfo ci = System.Threading.Thread.CurrentThread.CurrentCulture;
            // 1.
            // Get time span elapsed since the date.
            TimeSpan s = DateTime.Now.Subtract(d);

            // 2.
            // Get total number of days elapsed.
            int dayDiff = (int)s.TotalDays;

            // 3.
            // Get total number of seconds elapsed.
            int secDiff = (int)s.TotalSeconds;

            // 4.
            // Don't allow out of range values.
            if (dayDiff < 0)
                return null;

            // Older dates are shown as a short date.
            if (dayDiff >= 31)
                return d.ToString("d", ci);

            // 5.
            // Handle same-day times.
            if (dayDiff == 0)
            {
                // A.
                // Less than one minute ago.
                if (secDiff < 60)
                    return "just now";

                // B.
                // Less than 2 minutes ago.
                if (secDiff < 120)
                    return "1 minute ago";

                // C.
                // Less than one hour ago.
                if (secDiff < 3600)
                    return string.Format("{0} minutes ago",
                        Math.Floor((double)secDiff / 60));

                // D.
                // Less than 2 hours ago.
                if (secDiff < 7200)
                    return "1 hour ago";

                // E.
                // Less than one day ago.
                if (secDiff < 86400)
                    return string.Format("{0} hours ago",
                        Math.Floor((double)secDiff / 3600));
            }

            // 6.
            // Handle previous days.
            if (dayDiff == 1)
                return "yesterday";

            // 7.
            // If less than one week ago then display day count.
            if (dayDiff < 7)
                return string.Format("{0} days ago",
                dayDiff);

            // 8.
            // If less than one month ago then display week count.
            if (dayDiff < 31)
                return string.Format("{0} weeks ago",
                Math.Ceiling((double)dayDiff / 7));

            return null;
        }
        /// <summary>
        /// Maps an order field to the sort type the content queries take. Null and 0 give 0, -1 to
        /// -3 give 2, and -4 gives 1. Any other value is treated as a field ID, and that field's
        /// TypeID is returned, so a field of type 7 gives 7.
        /// </summary>
        public static int GetSortFieldType(int? OrderField)
        {
            FieldsController fc = new FieldsController();
            int Type = 0;
            int orderfie = 0;
            if (OrderField.HasValue)
            {
                // orderfie carries the integer for the default case. A null OrderField leaves it
                // at 0, but null is handled by its own case before default.
                orderfie = Convert.ToInt32(OrderField);
            }
            switch (OrderField)
            {
                case null:
                case (0):
                    Type = 0;
                    break;
                case (-1):
                    Type = 2;
                    break;
                case (-2):
                    Type = 2;
                    break;
                case (-3):
                    Type = 2;
                    break;
                case (-4):
                    Type = 1;
                    break;
                default:
                    {
                        Type = fc.GetFieldsd(orderfie).TypeID;
                        break;
                    }
            }
            return Type;
        }

        public static int GetArchive(List<ContentData> ContentList)
        {
            int archiveCount;
            try
            {
                archiveCount = 0;
                // Max and Min read LastModifiedDT to find the year span to scan; a null list also
                // throws here and returns 0 through the catch. For example, two items a year apart
                // make the loops check 24 months and return 2.
                DateTime Latest = ContentList.Max(r => (r.LastModifiedDT));
                int latestYear = Latest.Year;
                DateTime Earliest = ContentList.Min(r => (r.LastModifiedDT));
                int earliestYear = Earliest.Year;
                // Each month's count is added, so the returned value is the total from the earliest
                // to the latest year. An empty list makes Max throw, and the catch returns 0.
                for (int iYear = earliestYear; iYear <= latestYear; iYear++)
                {
                    for (int iMonth = 1; iMonth <= 12; iMonth++)
                    {
                        archiveCount += ContentList.Where(y => y.LastModifiedDT.Month == iMonth && y.LastModifiedDT.Year == iYear).Count();

                    }
                }
            }
            catch (Exception)
            {
                archiveCount = 0;
            }
            return archiveCount;
        }

        /// <summary>
        /// Strips the HTML.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        public static string StripHtml(string value)
        {
            HtmlDocument html = new HtmlDocument();
            // The value must be markup text; the result is the document's text with all tags
            // removed. For example, <p>Hi <b>there</b></p> gives Hi there.
            html.LoadHtml(value);
            if (html == null)
                return value;

            return html.DocumentNode.InnerText;
        }
        /// <summary>
        /// Truncates at word.
        /// </summary>
        /// <param name="input">The input.</param>
        /// <param name="length">The length.</param>
        /// <returns></returns>
        public static string TruncateAtWord(string input, int length)
        {
            // Input shorter than length comes back unchanged and without an ellipsis.
            if (input == null || input.Length < length)
                return input;

            // Searches backward from index length for a space, so the cut falls before a word that
            // would cross the limit; with no space after index 0 it cuts hard at length. For
            // example, "hello big world" with length 10 finds the space at 9 and gives "hello
            // big...". The result can exceed length by the three ellipsis characters.
            int iNextSpace = input.LastIndexOf(" ", length, System.StringComparison.Ordinal);
            return string.Format("{0}...", input.Substring(0, (iNextSpace > 0) ? iNextSpace : length).Trim());

        }
    }
}
