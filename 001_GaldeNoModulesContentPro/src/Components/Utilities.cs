/*
 * Reads and writes the field XML stored with each content item, where an Article root holds one
 * Field element per field with FieldID, FieldName and TypeID attributes and the field value as
 * text. createxml and createxmlEdit build that XML from a field list and a value array.
 * getxmlrazor, updatexml, deletexml and getFieldsFromXml read it back into arrays or a dictionary,
 * sizing arrays from the field set's count in FieldsController. createxmlEdit calls getxmlrazor
 * for the stored values, so both rely on Field elements appearing in the same order as the field
 * list. Small helpers cover file URLs, Razor file names and headers, URL checks and template type
 * codes, and the Views entity is stored through ViewController.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Common.Utilities;
using System.Collections;
using System.Collections.Generic;
using DotNetNuke.ComponentModel.DataAnnotations;
using DotNetNuke.Data;
using DotNetNuke.Security.Roles;
using DotNetNuke.Entities.Users;
using DotNetNuke.UI.Skins.Controls;
using galdeno.Modules.ContentPro;
using System.Web.UI.WebControls;
using System.Web.UI;
using System.Linq;
using System.Web;

namespace galdeno.Modules.ContentPro.Components
{
    /// <summary>
    /// Static helpers with no fields, so no state carries over between calls; each method creates
    /// the controllers it needs.
    /// </summary>
    public class Utilities
    {
        /// <summary>
        /// Returns a flat array alternating field name and value for the stored article, e.g.
        /// fields Title and Photo give Title, its text, Photo, its image path. The array holds
        /// twice the field set's count: more Field elements than that count overflow it, and fewer
        /// leave trailing nulls.
        /// </summary>
        public static string[] getxmlrazor(int ArtID, int FieldSetID)
        {
            ContentController artController = new ContentController();
            FieldsController fc = new FieldsController();
            ContentData artContent;
            string[] arrNoGen = new string[fc.Count(FieldSetID) * 2];

            artContent = artController.GetArticlesN(ArtID);

            string FName = "";
            string FValue = "";

            string strImg = "<img src=\"";
            XmlDocument articleContentDocument = new XmlDocument();

            articleContentDocument.LoadXml(artContent.ContentXML);
            XmlNodeList Fields = articleContentDocument.GetElementsByTagName("Field");
            int ii = 0;

            foreach (XmlElement selectNode in articleContentDocument.SelectNodes("//Field"))
            {
                // A Field without FieldName stores only its value, which shifts every later
                // name/value pair by one slot, so readers expecting values at odd indexes need
                // every Field to carry the attribute.
                if (selectNode.HasAttribute("FieldName"))
                {
                    FName = selectNode.GetAttribute("FieldName");
                    // Spaces are removed, e.g. Main Image becomes MainImage; deletexml compares
                    // the unstripped attribute instead.
                    FName = FName.Replace(" ", "");
                    arrNoGen[ii] = FName;
                    ii = ii + 1;
                }

                // TypeID must be present and numeric: a missing attribute gives an empty string,
                // which Convert.ToInt32 rejects with a FormatException. Type 3 is handled as an
                // image whose markup is cut down to its source.
                if (Convert.ToInt32(selectNode.GetAttribute("TypeID")) == 3)
                {
                    FValue = selectNode.InnerText;

                    if (selectNode.InnerText != "")
                    {
                        FValue = selectNode.InnerText;
                        // Worked example: <img src="a.jpg"/> loses the prefix, then the closing
                        // marker, then the quotes, leaving a.jpg; a space before the closing
                        // marker would stay, and text without these markers passes through
                        // unchanged.
                        FValue = FValue.Replace("<img src=", "");
                        FValue = FValue.Replace("/>", "");
                        FValue = FValue.Replace("\"", "");

                        strImg = FValue;
                    }
                    else
                    {
                        // Empty image text is stored as an empty string, not the img prefix strImg
                        // started with.
                        strImg = "";
                    }
                    arrNoGen[ii] = strImg;
                }
                else
                {
                    FValue = selectNode.InnerText;
                    arrNoGen[ii] = FValue;
                }
                // Moves past the value slot, so the next field's name lands directly after this
                // value.
                ii = ii + 1;
            } 
            return arrNoGen; //return the detail XML
        }
        /// <summary>
        /// Resolves a file id through the DNN FileManager to its URL, or an empty string when no
        /// file has that id.
        /// </summary>
        private static string GetPath(int fileId)
        {
            var fic = DotNetNuke.Services.FileSystem.FileManager.Instance.GetFile(fileId);
            string fileUrl;

            if (fic != null)
            {
                fileUrl = DotNetNuke.Services.FileSystem.FileManager.Instance.GetUrl(fic);
            }
            else
            {
                fileUrl = "";
            }

            return fileUrl;
        }
        /// <summary>
        /// Builds the same name/value array as getxmlrazor, with the same sizing, ordering and
        /// TypeID rules.
        /// </summary>
        public static string[] getxmlrazorImg(int ArtID, int FieldSetID)
        {
            ContentController artController = new ContentController();
            FieldsController fc = new FieldsController();
            ContentData artContent;
            string[] arrNoGen = new string[fc.Count(FieldSetID) * 2];

            artContent = artController.GetArticlesN(ArtID);

            string FName = "";
            string FValue = "";

            string strImg = "<img src=\"";
            XmlDocument articleContentDocument = new XmlDocument();

            articleContentDocument.LoadXml(artContent.ContentXML);
            XmlNodeList Fields = articleContentDocument.GetElementsByTagName("Field");
            int ii = 0;

            foreach (XmlElement selectNode in articleContentDocument.SelectNodes("//Field"))
            {
                if (selectNode.HasAttribute("FieldName"))
                {
                    FName = selectNode.GetAttribute("FieldName");
                    FName = FName.Replace(" ", "");
                    arrNoGen[ii] = FName;
                    ii = ii + 1;
                }

                if (Convert.ToInt32(selectNode.GetAttribute("TypeID")) == 3)
                {
                    FValue = selectNode.InnerText;

                    // Any non-empty text, the phrase No image uploaded included, goes through the
                    // stripping below; only empty text becomes an empty string.
                    if (selectNode.InnerText != "" || (selectNode.InnerText == "No image uploaded"))
                    {
                        FValue = selectNode.InnerText;
                        FValue = FValue.Replace("<img src=", "");
                        FValue = FValue.Replace("/>", "");
                        FValue = FValue.Replace("\"", "");

                        strImg = FValue;
                    }
                    else
                    {
                        strImg = "";
                    }
                    arrNoGen[ii] = strImg;
                }
                else
                {
                    FValue = selectNode.InnerText;
                    arrNoGen[ii] = FValue;
                }
                ii = ii + 1;
            }
            return arrNoGen; //return the detail XML
        }
        /// <summary>
        /// Stores the setting Key with value True among the tab-module settings of the given id;
        /// repeated calls rewrite the same value.
        /// </summary>
        public static void FirstTime(int ModuleId)
        {
            ModuleController mc = new ModuleController();
            mc.UpdateTabModuleSetting(ModuleId, "Key", "True");
        }
        /// <summary>
        /// Puts a comma after every item, the last one included: a and b give "a,b," and an empty
        /// array gives an empty string, while a null item adds only its comma.
        /// </summary>
        public static string ConvertStringArrayToString(string[] array)
        {
            StringBuilder builder = new StringBuilder();
            foreach (string value in array)
            {
                builder.Append(value);

                builder.Append(',');
            }
            return builder.ToString();
        }
        /// <summary>
        /// Same lookup as GetPath but public: the file's URL from FileManager, or an empty string
        /// when the id matches no file.
        /// </summary>
        public static string GetPathType(int fileId)
        {
            var fic = DotNetNuke.Services.FileSystem.FileManager.Instance.GetFile(fileId);
            string fileUrl;

            if (fic != null)
            {
                fileUrl = DotNetNuke.Services.FileSystem.FileManager.Instance.GetUrl(fic);
            }
            else
            {
                fileUrl = "";
            }

            return fileUrl;
        }
        /// <summary>
        /// Turns a template name into a Razor file name, adding a leading underscore and the
        /// .cshtml extension only where missing: List becomes _List.cshtml and _List.cshtml stays
        /// unchanged. A null name throws at the first check.
        /// </summary>
        public static string getPath(string name)
        {
            if (!name.StartsWith("_"))
            {
                name = "_" + name;
            }

            // The comparison is case-sensitive and sees only the last extension, so a.txt becomes
            // _a.txt.cshtml and b.CSHTML becomes _b.CSHTML.cshtml.
            if (Path.GetExtension(name) != ".cshtml")
            {
                name = name + ".cshtml";
            }

            return name;
        }
        /// <summary>
        /// Returns the text of each Field in document order, in an array sized by the field count
        /// of field set i; more Field elements than that count overflow it, fewer leave trailing
        /// nulls.
        /// </summary>
        public static string[] updatexml(string ContentXML, int i)
        {

            FieldsController fc = new FieldsController();
            string[] arr = new string[fc.Count(i)];

            XmlDocument articleContentDocument = new XmlDocument();
            articleContentDocument.LoadXml(ContentXML);

            XmlNodeList Fields = articleContentDocument.GetElementsByTagName("Field");

            int ii = 0;
            foreach (XmlElement selectNode in articleContentDocument.SelectNodes("//Field"))
            {
                arr[ii] = selectNode.InnerText;
                ii = ii + 1;
            }

            return arr;
        }
        /// <summary>
        /// Maps each Field's FieldID attribute to its text, so lookups don't depend on element
        /// order the way the array readers do. A repeated FieldID makes Dictionary.Add throw, and a
        /// missing or non-numeric FieldID throws a FormatException.
        /// </summary>
        public static Dictionary<int, string> getFieldsFromXml(string ContentXML, int FieldSetId)
        {
            FieldsController fc = new FieldsController();
            XmlDocument articleContentDocument = new XmlDocument();
            articleContentDocument.LoadXml(ContentXML);

            Dictionary<int, string> FieldsFromXml = new Dictionary<int, string>();
            foreach (XmlElement selectNode in articleContentDocument.SelectNodes("//Field"))
            {
                FieldsFromXml.Add(Convert.ToInt32(selectNode.GetAttribute("FieldID")), selectNode.InnerText);
            }

            return FieldsFromXml;
        }
        /// <summary>
        /// Returns the Field values minus the one whose second attribute equals FName, in an array
        /// one shorter than the field set's count. Attributes[1] is FieldName in XML written by
        /// createxml or createxmlEdit, which write FieldID, FieldName, TypeID in that order. When
        /// the XML holds as many fields as the count and none matches, the last kept value
        /// overflows the array; a count of zero makes the allocation throw.
        /// </summary>
        public static string[] deletexml(string ContentXML, int i, string FName)
        {

            FieldsController fc = new FieldsController();
            string[] arrZero = new string[fc.Count(i)];
            string[] arr = new string[fc.Count(i) - 1];

            XmlDocument articleContentDocument = new XmlDocument();
            articleContentDocument.LoadXml(ContentXML);

            XmlNodeList Fields = articleContentDocument.GetElementsByTagName("Field");

            int ii = 0;
            foreach (XmlElement selectNode in articleContentDocument.SelectNodes("//Field"))
            {
                if (!(selectNode.Attributes[1].Value == FName))
                {
                    arr[ii] = selectNode.InnerText;
                    ii = ii + 1;
                }
            }
            return arr;
        }
        /// <summary>
        /// Returns the opening of a Razor template: the inherits line typing the page's model as
        /// RazorModel and a foreach over Model.Content.List whose brace stays open, so text
        /// appended after it must close the loop.
        /// </summary>
        public static string getrazor()
        {

            string arrazor;
            arrazor = "@inherits DotNetNuke.Web.Razor.DotNetNukeWebPage<galdeno.Modules.ContentPro.Components.RazorModel>\n" +
                     " @foreach (var Item in Model.Content.List){";

            return arrazor;
        }
        /// <summary>
        /// Writes an Article element carrying FieldSetID, then one Field per item of t in t's
        /// order, with a[ii] as its text; a needs at least as many entries as t. Both branches of
        /// the TypeID test emit the same element.
        /// </summary>
        protected static string createxml(int FieldSetID, IEnumerable<Field> t, string[] a)
        {

            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;

            StringBuilder sb = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(sb, settings))
            {
                // standalone is set to yes, and because the writer targets a StringBuilder the
                // declaration names utf-16 as the encoding.
                writer.WriteStartDocument(true);
                writer.WriteStartElement("Article");

                writer.WriteAttributeString("FieldSetID", Convert.ToString(FieldSetID));
                int ii = 0;
                foreach (Field item in t)
                {
                    if (item.TypeID == item.FieldID)
                    {
                        writer.WriteStartElement("Field");
                        writer.WriteAttributeString("FieldID", Convert.ToString(item.FieldID));
                        writer.WriteAttributeString("FieldName", Convert.ToString(item.FieldName));
                        writer.WriteAttributeString("TypeID", Convert.ToString(item.TypeID));
                        // WriteString escapes markup characters, so img tags stored as values come
                        // back as plain text through InnerText.
                        writer.WriteString(a[ii]);
                        writer.WriteEndElement();
                        ii = ii + 1;
                    }
                    else
                    {
                        writer.WriteStartElement("Field");
                        writer.WriteAttributeString("FieldID", Convert.ToString(item.FieldID));
                        writer.WriteAttributeString("FieldName", Convert.ToString(item.FieldName));
                        writer.WriteAttributeString("TypeID", Convert.ToString(item.TypeID));
                        writer.WriteString(a[ii]);
                        writer.WriteEndElement();
                        ii = ii + 1;
                    }
                }
                writer.WriteEndElement();
                writer.WriteEndDocument();
                writer.Close();
            }
            return sb.ToString(); //return the detail XML
        }
        /// <summary>
        /// Rebuilds an article's XML from the edited values in a, using the value already stored
        /// for ArtID where an entry is null. Fields are matched by position, not FieldID: field ii
        /// of t takes a[ii] or the ii-th stored value, so t must list fields in the stored order.
        /// </summary>
        public static string createxmlEdit(int FieldSetID, List<Field> t, string[] a, string ContentXML, int ArtID)
        {

            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;

            StringBuilder sb = new StringBuilder();

            FieldsController fc = new FieldsController();
            string[] storedValues = new string[(fc.Count(FieldSetID) - 1) * 2];
            // Replaces the array allocated above with getxmlrazor's result, sized twice the field
            // count; for image fields the stored value is the stripped source, not the original
            // img markup.
            storedValues = getxmlrazor(ArtID, FieldSetID);

            int s = a.Length;

            using (XmlWriter writer = XmlWriter.Create(sb, settings))
            {
                // Loose fallback: storedValues is the name/value array from getxmlrazor, so stored
                // values sit at odd indexes 1, 3, 5. With l starting at 1 and rising by 2, field
                // ii reads the value at index 2*ii+1, e.g. the third field (ii=2) reads index 5.
                writer.WriteStartDocument(true);
                writer.WriteStartElement("Article");

                writer.WriteAttributeString("FieldSetID", Convert.ToString(FieldSetID));

                int ii = 0;
                int l = 1;
                foreach (Field item in t)
                {
                    writer.WriteStartElement("Field");
                    writer.WriteAttributeString("FieldID", Convert.ToString(item.FieldID));
                    writer.WriteAttributeString("FieldName", Convert.ToString(item.FieldName));
                    writer.WriteAttributeString("TypeID", Convert.ToString(item.TypeID));
                    // An empty string also passes this test, since it differs from null; the
                    // nested check sends only null entries to the stored value and writes any
                    // other entry, empty ones included, as given.
                    if ((a[ii] != "") | (a[ii] != null))
                    {
                        if (a[ii] == null)
                        {
                            writer.WriteString(storedValues[l]);
                        }
                        else
                        {
                            writer.WriteString(a[ii]);
                        }
                    }
                    else 
                    { 
                        writer.WriteString(storedValues[l]);
                    }
                    writer.WriteEndElement();
                    ii = ii + 1;
                    l = l + 2;
                }
                writer.WriteEndElement();
                writer.WriteEndDocument();
                writer.Close();
            }
            return sb.ToString(); //return the detail XML
        }
        /// <summary>
        /// Integer version of the join: 1 and 2 give "1,2,".
        /// </summary>
        private static string ConvertStringArrayToString(int[] array)
        {
            StringBuilder builder = new StringBuilder();
            foreach (int value in array)
            {
                builder.Append(value);

                builder.Append(',');
            }
            return builder.ToString();
        }
        /// <summary>
        /// Returns the same Razor opening as getrazor, plus a trailing space. The article is still
        /// loaded and its ContentXML parsed first, so malformed XML makes LoadXml throw before any
        /// text is returned.
        /// </summary>
        public static string getrazorArt(int ArtID)
        {
            ContentController artController = new ContentController();
            ContentData artContent;

            artContent = artController.GetArticlesN(ArtID);

            XmlDocument articleContentDocument = new XmlDocument();

            articleContentDocument.LoadXml(artContent.ContentXML);
            XmlNodeList Fields = articleContentDocument.GetElementsByTagName("Field");

            string arrazor;
            arrazor = "@inherits DotNetNuke.Web.Razor.DotNetNukeWebPage<galdeno.Modules.ContentPro.Components.RazorModel>\n" +
                     " @foreach (var Item in Model.Content.List){ ";
            return arrazor;
        }

        /// <summary>
        /// True only for absolute URIs with the http or https scheme; relative paths, schemes such
        /// as ftp or mailto, and null all return false.
        /// </summary>
        public static bool IsValidURL(string url)
        {
            Uri uri;
            return Uri.TryCreate(url, UriKind.Absolute, out uri)
                && (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps);
        }
    }

    /// <summary>
    /// Integer codes for the four template kinds; as const values they compile into each caller and
    /// can serve as switch case labels.
    /// </summary>
    public static class TemplateTypes
    {
        public const int List = 1;
        public const int Details = 2;
        public const int CatTag = 3;
        public const int Archive = 4;
    }

    /// <summary>
    /// DAL2 entity for a row of ContentPro_View: ViewID is generated by the database on insert,
    /// repository reads are cached under the ContentPro_View key for 20 minutes at normal priority,
    /// and Scope groups cached results by ModuleID.
    /// </summary>
    [TableName("ContentPro_View")]
    [PrimaryKey("ViewID", AutoIncrement = true)]
    [Cacheable("ContentPro_View", System.Web.Caching.CacheItemPriority.Normal, 20)]
    [Scope("ModuleID")]
    public class Views
    {
        public int ViewID { get; set; }
        public string ViewName { get; set; }
        public int TemplateID { get; set; }
        /// <summary>
        /// The nullable ints let ContentID, ListFieldSetID and TemplateDetailsID hold NULL for a
        /// view.
        /// </summary>
        public Nullable<int> ContentID { get; set; }
        public int CreatedByUser { get; set; }
        public int LastModifiedByUser { get; set; }
        public DateTime CreatedDT { get; set; }
        public DateTime LastModifiedDT { get; set; }
        public int ModuleID { get; set; }
        public Nullable<int> ListFieldSetID { get; set; }
        public bool SamePage { get; set; }
        public string TabID { get; set; }
        public Nullable<int> TemplateDetailsID { get; set; }
        public bool Dynamic { get; set; }
        public int OrderField { get; set; }
        public int OrderFilter { get; set; }
        public bool Sitemap { get; set; }
        public bool Bootstrap { get; set; }
        public int NumArticles { get; set; }
        public bool ModuleUrl { get; set; }
        public bool Paging { get; set; }
        public bool CategoryOneFilter { get; set; }
        public bool CategoryAllFilter { get; set; }
        public bool AllowComments { get; set; }
        public int ArchiveFSet { get; set; }
        public bool UseMeta { get; set; }
        public bool RelatedContent { get; set; }
        public int NumRelatedContent { get; set; }
        public int AllowCommentsLogin { get; set; }
        public bool CategoryTag { get; set; }
        public int CategoryTagFSet { get; set; }
        public bool AbsoluteUrl { get; set; }
        public bool Scrolling { get; set; }
    }

    /// <summary>
    /// Each method opens its own DataContext in a using block and takes a Views repository from it,
    /// so no context outlives the call.
    /// </summary>
    public class ViewController
    {
        #region Public Methods

        public void CreateView(Views t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                rep.Insert(t);
            }
        }
        /// <summary>
        /// Looks the row up and deletes it in two separate contexts.
        /// </summary>
        public void DeleteView(int ViewID)
        {
            Views delView = GetViewdel(ViewID);
            DeleteView(delView);
        }

        public void DeleteView(Views t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                rep.Delete(t);
            }
        }
        public Views GetViewdel(int ViewID)
        {
            Views t;

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                t = rep.GetById(ViewID);
            }

            return t;
        }

        /// <summary>
        /// Matches on the primary key, so the sequence holds zero or one view.
        /// </summary>
        public IEnumerable<Views> GetView(int ViewID)
        {
            IEnumerable<Views> t;

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                t = rep.Find("WHERE ViewID = @0", ViewID);
            }

            return t;
        }

        /// <summary>
        /// Returns views whose ListFieldSetID equals FSetID; a NULL ListFieldSetID never matches.
        /// </summary>
        public IEnumerable<Views> GetViewsByFSet(int FSetID)
        {
            IEnumerable<Views> t;

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                t = rep.Find("WHERE ListFieldSetID = @0", FSetID);
            }

            return t;
        }

        public IEnumerable<Views> GetViews()
        {
            IEnumerable<Views> t;

            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                t = rep.Find("");
            }

            return t;
        }

        /// <summary>
        /// Returns the first view whose ModuleID matches, or null when none does.
        /// </summary>
        public Views GetViewModule(int Moduleid)
        {
            Views t;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                t = rep.Find("WHERE ModuleID = @0", Moduleid).FirstOrDefault();
            }
            return t;
        }
        public IEnumerable<Views> GetView()
        {
            IEnumerable<Views> t;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                t = rep.Get();
            }
            return t;
        }

        public Views GetView2(int ViewID)
        {
            Views t;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                t = rep.GetById(ViewID);
            }
            return t;
        }

        /// <summary>
        /// GetById searches the primary key ViewID, so the value passed is matched against ViewID,
        /// not ModuleID.
        /// </summary>
        public Views GetViewModule2(int ModuleID)
        {
            Views t;
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                t = rep.GetById(ModuleID);
            }
            return t;
        }

        /// <summary>
        /// Writes the mapped columns of t to the row whose ViewID equals t's ViewID.
        /// </summary>
        public void UpdateView(Views t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Views>();
                rep.Update(t);
            }
        }
        #endregion
    }
}
