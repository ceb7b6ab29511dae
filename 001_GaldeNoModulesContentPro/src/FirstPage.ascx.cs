using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Services.Localization;
using DotNetNuke.Common;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Web.UI;
using System.Text;
using System.Text.RegularExpressions;
using DotNetNuke.Entities.Portals;
using System.Web.Configuration;
using System.IO;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.ComponentModel;
using DotNetNuke.Services.FileSystem;

namespace galdeno.Modules.ContentPro
{
    public partial class FirstPage : ContentProModuleBase
    {
        /// <summary>
        /// Subfolder of the portal home directory that holds the generated Razor template files.
        /// Page_Init creates it and CreateTemplateFile writes into it. The trailing slash lets it
        /// be appended straight to HomeDirectoryMapPath, and it keeps Path.Combine from adding a
        /// separator before the file name.
        /// </summary>
        public const string Folder = "ContentProTemplates/";
        /// <summary>
        /// Virtual path of the current portal's home directory, read once when the control is
        /// constructed. CreateTemplateFile combines it with Folder and maps the result to a
        /// physical path.
        /// </summary>
        public string Location = PortalController.GetCurrentPortalSettings().HomeDirectory;
        /// <summary>
        /// Runs on every request, postbacks included. In the ASP.NET page life cycle, Init comes
        /// before posted form values are loaded, so H_FSet here still holds its markup value. When
        /// that value is empty, H_FSet is seeded with the field set of the template used by the
        /// view already saved for this module.
        /// </summary>
        protected void Page_Init(object sender, EventArgs e)
        {
            // Directory.CreateDirectory does nothing if the folder already exists. Calling it on
            // every request guarantees that CreateTemplateFile has a folder to write to.
            Directory.CreateDirectory(PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath + Folder);
            if (H_FSet.Value == "")
            {
                galdeno.Modules.ContentPro.Components.ViewController vc = new galdeno.Modules.ContentPro.Components.ViewController();
                galdeno.Modules.ContentPro.Components.TemplatesController tc = new galdeno.Modules.ContentPro.Components.TemplatesController();
                galdeno.Modules.ContentPro.Components.Views v = new galdeno.Modules.ContentPro.Components.Views();
                // Stays 0 when the module has no saved view, so GetTemplates is then called with
                // 0.
                Int32 TemplateId = 0;

                // GetViewModule returns the view stored for this module id, or null when the
                // wizard has not finished for it yet.
                v = vc.GetViewModule(ModuleId);
                if (v != null)
                    TemplateId = v.TemplateID;

                // Each matching template overwrites H_FSet, so only the last one's FieldSetID
                // survives. With no match, H_FSet stays empty.
                foreach (galdeno.Modules.ContentPro.Components.Templates template in tc.GetTemplates(TemplateId))
                {
                    H_FSet.Value = Convert.ToString(template.FieldSetID);
                }
            }
        }

        /// <summary>
        /// Does its work only on the first GET: it registers styles and scripts, fills the
        /// localized label texts and chooses which wizard panel shows first. On postbacks nothing
        /// here runs, so the panels keep their visibility from view state and the click handlers
        /// switch between them.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {

            if (!Page.IsPostBack)
            {
                // Resources are registered against the hosting page, so the admin styles,
                // Bootstrap and the date-time picker reach the rendered page through the DNN
                // client resource manager.
                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "admin.css");
                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/bootstrap/css/bootstrap.min.css");
                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/bootstrap/js/bootstrap.min.js");
                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/DateTimePicker/jquery.datetimepicker.full.js");
                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/DateTimePicker/jquery.datetimepicker.min.css");

                // Every label text comes from LocalResourceFile. Each key matches its control's
                // name except two: CreatinFSlbl reads "CreatingFSlbl" and SelectTempListlbl reads
                // "SelectTempList".
                FPImport.Text = DotNetNuke.Services.Localization.Localization.GetString("FPImport", LocalResourceFile);
                FPImportlbl.Text = DotNetNuke.Services.Localization.Localization.GetString("FPImportlbl", LocalResourceFile);
                BBlog.Text = DotNetNuke.Services.Localization.Localization.GetString("BBlog", LocalResourceFile);
                Newslbl.Text = DotNetNuke.Services.Localization.Localization.GetString("Newslbl", LocalResourceFile);
                BNews.Text = DotNetNuke.Services.Localization.Localization.GetString("BNews", LocalResourceFile);
                BArticle.Text = DotNetNuke.Services.Localization.Localization.GetString("BArticle", LocalResourceFile);
                Eventlbl.Text = DotNetNuke.Services.Localization.Localization.GetString("Eventlbl", LocalResourceFile);
                BEvent.Text = DotNetNuke.Services.Localization.Localization.GetString("BEvent", LocalResourceFile);
                CreatinFSlbl.Text = DotNetNuke.Services.Localization.Localization.GetString("CreatingFSlbl", LocalResourceFile);
                NameFSlbl.Text = DotNetNuke.Services.Localization.Localization.GetString("NameFSlbl", LocalResourceFile);
                BNextFieldSet.Text = DotNetNuke.Services.Localization.Localization.GetString("BNextFieldSet", LocalResourceFile);
                CatFSlbl.Text = DotNetNuke.Services.Localization.Localization.GetString("CatFSlbl", LocalResourceFile);
                FirstCatNamelbl.Text = DotNetNuke.Services.Localization.Localization.GetString("FirstCatNamelbl", LocalResourceFile);
                FirstParentlbl.Text = DotNetNuke.Services.Localization.Localization.GetString("FirstParentlbl", LocalResourceFile);
                BAddCategory.Text = DotNetNuke.Services.Localization.Localization.GetString("BAddCategory", LocalResourceFile);
                BNextCategories.Text = DotNetNuke.Services.Localization.Localization.GetString("BNextCategories", LocalResourceFile);
                BNextShow.Text = DotNetNuke.Services.Localization.Localization.GetString("BNextShow", LocalResourceFile);
                Modelbl.Text = DotNetNuke.Services.Localization.Localization.GetString("Modelbl", LocalResourceFile);
                selectTemplatelbl.Text = DotNetNuke.Services.Localization.Localization.GetString("selectTemplatelbl", LocalResourceFile);
                BSelectTemplate.Text = DotNetNuke.Services.Localization.Localization.GetString("BSelectTemplate", LocalResourceFile);
                SelectTempListlbl.Text = DotNetNuke.Services.Localization.Localization.GetString("SelectTempList", LocalResourceFile);
                TreeOnelbl.Text = DotNetNuke.Services.Localization.Localization.GetString("TreeOnelbl", LocalResourceFile);
                TreeAlllbl.Text = DotNetNuke.Services.Localization.Localization.GetString("TreeAlllbl", LocalResourceFile);
                SelectSamePage.Text = DotNetNuke.Services.Localization.Localization.GetString("SelectSamePage", LocalResourceFile);
                SamePage.Text = DotNetNuke.Services.Localization.Localization.GetString("SamePage", LocalResourceFile);
                OtherPage.Text = DotNetNuke.Services.Localization.Localization.GetString("OtherPage", LocalResourceFile);
                SelectTabID.Text = DotNetNuke.Services.Localization.Localization.GetString("SelectTabID", LocalResourceFile);
                SelectArticlelbl.Text = DotNetNuke.Services.Localization.Localization.GetString("SelectArticlelbl", LocalResourceFile);
                BFinish.Text = DotNetNuke.Services.Localization.Localization.GetString("BFinish", LocalResourceFile);

                // Any "saved" parameter, even an empty one, jumps straight to the add-content step
                // and hides every other step. BNextShow_Click later reads the same parameter as
                // the field set id.
                if (Request["saved"] != null)
                {
                    pnlStepAddArt.Visible = true;
                    // The chained assignment sets all four panels to false in one statement.
                    pnlStepOne.Visible = pnlStepFieldSet.Visible = pnlStepCategories.Visible = pnlStepShow.Visible = false;

                }
                else
                {
                    pnlStepOne.Visible = true;
                    pnlStepFieldSet.Visible = false;
                    pnlStepCategories.Visible = false;
                    pnlStepAddArt.Visible = false;
                    pnlStepShow.Visible = false;
                    // Within this file, hdnPass becomes "True" only in BNextCategories_Click. When
                    // it reads "True", the add-content panel replaces step one and the flag is
                    // reset, so the jump happens once.
                    if (hdnPass.Value == "True")
                    {
                        pnlStepAddArt.Visible = true;
                        hdnPass.Value = "False";
                    }
                    if (pnlStepAddArt.Visible)
                    {
                        pnlStepOne.Visible = false;
                    }
                }
                // The content type (Blog, News and so on) is carried in hdnType. It feeds the
                // AddContent redirects and picks the default template set in CreateTemplate.
                if (Request["type"] != "")
                {
                    hdnType.Value = Request["type"];
                }
            }
        }

        /// <summary>
        /// Normalizes a template name into a Razor partial file name: it adds a leading underscore
        /// and a .cshtml extension only where they are missing. For example,
        /// "BlogList-My-Blog-List" becomes "_BlogList-My-Blog-List.cshtml" and "_x.cshtml" stays as
        /// it is. A name like "a.txt" becomes "_a.txt.cshtml", because its extension is not
        /// .cshtml. CreateTemplateFile starts with the same two steps.
        /// </summary>
        public string getPath(string name)
        {
            if (!name.StartsWith("_"))
            {
                name = string.Concat("_", name);
            }
            if (Path.GetExtension(name) != ".cshtml")
            {
             
                name = string.Concat(name, ".cshtml");
            }

            return name;
        }

        #region getxmlrazor
        /// <summary>
        /// Turns one content item's stored XML into a flat array of name/value pairs, in the order
        /// the Field elements appear. For a set with Extract, Body and Image, the result is
        /// [Extract, extract text, Body, body text, Image, &lt;img src="url"/&gt;]. Image fields
        /// (TypeID 3) hold a file id, which is resolved to a URL through GetPathType.
        /// </summary>
        public string[] getxmlrazor(int ArtID, int FieldSetID)
        {
            galdeno.Modules.ContentPro.Components.ContentController ac = new galdeno.Modules.ContentPro.Components.ContentController();
            galdeno.Modules.ContentPro.Components.FieldsController fc = new galdeno.Modules.ContentPro.Components.FieldsController();
            galdeno.Modules.ContentPro.Components.ContentData a;

            string[] fields;
            // The array has two slots per field of the set, one for the name and one for the
            // value. If the XML holds more Field elements than FieldsController.Count reports,
            // writing past the end throws IndexOutOfRangeException.
            fields = new string[Convert.ToInt32(fc.Count(FieldSetID)) * 2];
            int contentid = ArtID;
            a = ac.GetArticlesN(contentid);

            string strName = "";
            string fname = "";
            string strPic = "<img src=" + Convert.ToChar(34) + "";

            XmlDocument xmlDoc = new XmlDocument();
            // With no resolver, LoadXml does not fetch external DTDs or entities referenced by the
            // stored XML.
            xmlDoc.XmlResolver = null;

            xmlDoc.LoadXml(a.ContentXML);

            XmlNodeList endNodes = xmlDoc.GetElementsByTagName("Field");
            int i = 0;
            // The XPath "//Field" matches Field elements at any depth, in document order.
            foreach (XmlElement node in xmlDoc.SelectNodes("//Field"))
            {
                if (node.HasAttribute("FieldName"))
                {
                    strName = node.GetAttribute("FieldName");
                    // Spaces are stripped so the name can serve as a single token. For example,
                    // "Small Image" becomes "SmallImage".
                    strName = strName.Replace(" ", "");
                    fields[i] = strName;
                    // The index moves past the name slot only when a FieldName attribute exists. A
                    // Field without one puts its value in the slot the name would have used.
                    i = i + 1;
                }
                // GetAttribute returns an empty string when TypeID is missing, and Convert.ToInt32
                // then throws FormatException.
                if ((Convert.ToInt32(node.GetAttribute("TypeID"))) == 3)
                {
                    fname = node.InnerText;
                    if (fname != "")
                    {
                        // The inner text must be a numeric file id, or Convert.ToInt32 throws. An
                        // id with no file gives "" from GetPathType, which produces <img src=""/>.
                        fname = GetPathType(Convert.ToInt32(fname));
                        strPic = "<img src=" + Convert.ToChar(34) + fname + Convert.ToChar(34) + "/>";
                        fields[i] = strPic;

                    }
                    else
                    {
                        // An image field with no file id yields an empty value instead of an img
                        // tag.
                        fields[i] = "";
                    }
                }
                else
                {
                    fname = node.InnerText;
                    fields[i] = fname;
                }

                // This second step moves past the value slot, so each named field takes two
                // positions.
                i = i + 1;
            }

            return fields;
        }


        #endregion


        /// <summary>
        /// Resolves a DNN file id to its URL through the file manager. It returns "" when no file
        /// has that id, so callers can build markup without a null check.
        /// </summary>
        private string GetPathType(int fileId)
        {
            IFileInfo fileInfo = FileManager.Instance.GetFile(fileId);

            if (fileInfo != null)
            {
                return FileManager.Instance.GetUrl(fileInfo);
            }

            return "";
        }
        /// <summary>
        /// Joins with commas placed only between items: {"a","b"} becomes "a,b", and an empty array
        /// becomes "".
        /// </summary>
        private static string ConvertStringArrayToStringJoin(string[] array)
        {
            // Use string Join to concatenate the string elements.
            string result = string.Join(",", array);
            return result;
        }

        /// <summary>
        /// Renames the field set that a content-type button just created, then sends the user to
        /// AddContent. It reads the stored set so that its id and description are kept, and only
        /// the name and type change. It depends on hdnFieldSetId having been filled by one of the
        /// Create*FSet methods on an earlier postback; if the field is empty, Convert.ToInt32
        /// throws FormatException.
        /// </summary>
        protected void BNextFieldSet_Click(object sender, EventArgs e)
        {
            galdeno.Modules.ContentPro.Components.FieldSetController fs = new galdeno.Modules.ContentPro.Components.FieldSetController();
            galdeno.Modules.ContentPro.Components.FieldSet a = new galdeno.Modules.ContentPro.Components.FieldSet();
            galdeno.Modules.ContentPro.Components.FieldSet c = new galdeno.Modules.ContentPro.Components.FieldSet();

            FirstCatNamelbl.Visible = FirstParentlbl.Visible = txtCategoryName.Visible = DDAddCategory.Visible = BAddCategory.Visible = false;
            c = fs.GetFieldSetID(Convert.ToInt32(hdnFieldSetId.Value));
            a.FieldSetID = c.FieldSetID;
            a.FieldSetName = txtFieldSetName.Text;
            a.FieldSetDescription = c.FieldSetDescription;
            // In this method, the field set is saved with the blog type whichever content button
            // started the wizard.
            a.FSetTypeID = (int)FSetType.blog;
            // The chosen name is kept for BFinish_Click, which names the view "FieldSet - "
            // followed by this value.
            hdnFieldSetName.Value = txtFieldSetName.Text;
            fs.UpdateType(a);

            pnlStepCategories.Visible = true;
            pnlStepFieldSet.Visible = false;

            // The query carries mid, the field set id from H_FSet (the same id the Create*FSet
            // methods put in hdnFieldSetId), firstpage=true and the content type.
            // Response.Redirect ends the request, so the panel changes above never reach the
            // browser.
            Response.Redirect(Globals.NavigateURL("AddContent", "mid=" + this.ModuleId + "&fieldsetid=" + H_FSet.Value + "&firstpage=true&type=" + hdnType.Value));
        }

        /// <summary>
        /// Creates one category for the wizard's field set from the name text box and the parent
        /// drop-down, then hides the inputs again.
        /// </summary>
        protected void BAddCategory_Click(object sender, EventArgs e)
        {
            galdeno.Modules.ContentPro.Components.CategoriesController cs = new galdeno.Modules.ContentPro.Components.CategoriesController();
            galdeno.Modules.ContentPro.Components.Categories c = new galdeno.Modules.ContentPro.Components.Categories();
            c.CatName = txtCategoryName.Text;
            // "None" marks a top-level category, and ParentID 0 means it has no parent.
            if (DDAddCategory.SelectedValue == "None")
            {
                c.ParentID = 0;
            }
            else
            {
                // The selected text is looked up as a category name. The last match's CatID
                // becomes the parent; with no match, ParentID keeps the new object's initial
                // value.
                foreach(galdeno.Modules.ContentPro.Components.Categories catpar in cs.GetCategoriesIDName(DDAddCategory.SelectedValue.ToString()))
                {
                    c.ParentID = catpar.CatID;
                }
            }
            // Convert.ToInt16 limits the id to 32767; a larger field set id throws
            // OverflowException.
            c.FieldSetID = Convert.ToInt16(hdnFieldSetId.Value);
            
            cs.CreateCategory(c);
            FirstCatNamelbl.Visible = FirstParentlbl.Visible = txtCategoryName.Visible = DDAddCategory.Visible = BAddCategory.Visible = false;
            pnlStepCategories.Visible = true;
        }

        /// <summary>
        /// Leaves the category step for the add-content step. It sets the hdnPass flag and
        /// redirects to the same AddContent URL that BNextFieldSet_Click uses.
        /// </summary>
        protected void BNextCategories_Click(object sender, EventArgs e)
        {
       
            pnlStepCategories.Visible = false;
            pnlStepAddArt.Visible = true;
            galdeno.Modules.ContentPro.Components.CategoriesController cs = new galdeno.Modules.ContentPro.Components.CategoriesController();



            hdnPass.Value = "True";
            Response.Redirect(Globals.NavigateURL("AddContent", "mid=" + this.ModuleId + "&fieldsetid=" + H_FSet.Value + "&firstpage=true&type=" + hdnType.Value));
        }



        /// <summary>
        /// Builds an input control for each field of the set in hdnFieldSetId, chosen by field
        /// type: 4 is the DNN rich text editor, 5 is a date text box, 1 is a digits-only text box,
        /// 2 is a short text box, 0 is a check box, and 3 and 6 are image file pickers. Every input
        /// gets the id "txtF" plus the field name, and the validators find their target through
        /// that same id.
        /// </summary>
        public void createcontrols()
        {
            int i = 0;
            FieldsController objFieldsController = new FieldsController();
            
            // Needs a numeric id in hdnFieldSetId, as set by the Create*FSet methods.
            foreach (galdeno.Modules.ContentPro.Components.Field f in objFieldsController.GetFields(Convert.ToInt32(hdnFieldSetId.Value)))
            {

                Label lbl = new Label();
                lbl.ID = f.FieldName;
                lbl.Text = f.FieldName;
                lbl.Font.Bold = true;

                galdeno.Modules.ContentPro.Components.FieldTypeController ft = new galdeno.Modules.ContentPro.Components.FieldTypeController();
                // Each type row returned for the field's TypeID is checked against every branch
                // below. The counter i counts those rows.
                foreach (galdeno.Modules.ContentPro.Components.FieldType t in ft.GetTypesID(f.TypeID))
                {
                    if (t.TypeID == 4)
                    {
                        // The editor is a user control, so it must be created with LoadControl and
                        // not with new.
                        DotNetNuke.UI.UserControls.TextEditor txt = (DotNetNuke.UI.UserControls.TextEditor)LoadControl("~/controls/texteditor.ascx");
                        txt.ID = "txtF" + f.FieldName;
                        txt.Width = System.Web.UI.WebControls.Unit.Percentage(100.0);
                        txt.Height = Unit.Pixel(550);

                        if (f.Required == true)
                        {
                            RequiredFieldValidator rfv = new RequiredFieldValidator();
                            // All validators share the "btnNext" validation group, so only a
                            // button in that group triggers them.
                            rfv.ErrorMessage = "Required"; rfv.CssClass = "requiredField"; rfv.ValidationGroup = "btnNext";
                            rfv.ControlToValidate = "txtF" + f.FieldName;
                            rfv.Display = ValidatorDisplay.Dynamic;
                            rfv.EnableViewState = true;
                        }
                    }
                    if (t.TypeID == 5)
                    {
                        
                        // The "txtDate" class is how the page's date-time picker script can find
                        // date fields.
                        TextBox txt = new TextBox { ID = "txtF" + f.FieldName, CssClass = "txtF psform-control txtDate" };
                        txt.Attributes.Add("class", "psform-control");

                        if (f.Required == true)
                        {
                            RequiredFieldValidator rfv = new RequiredFieldValidator();
                            rfv.ErrorMessage = "Required"; rfv.CssClass = "requiredField"; rfv.ValidationGroup = "btnNext";
                            rfv.ControlToValidate = "txtF" + f.FieldName;
                            rfv.Display = ValidatorDisplay.Dynamic; rfv.EnableViewState = true;
                        }

                    }
                    //Text
                    if (t.TypeID == 1)
                    {
                        TextBox txt = new TextBox();
                        txt.ID = "txtF" + f.FieldName;
                        txt.CssClass = "form-control";
                        RegularExpressionValidator regv = new RegularExpressionValidator();//Number only validator
                        regv.ErrorMessage = "Please enter a valid " + f.FieldName;
                        regv.ValidationGroup = "btnNext";
                        regv.ControlToValidate = "txtF" + f.FieldName;
                        regv.SetFocusOnError = true;
                        // A RegularExpressionValidator must match the whole value, so "42" passes
                        // and "4a2" fails. It does not check empty input, which is why required
                        // fields also get a RequiredFieldValidator.
                        regv.ValidationExpression = "[0-9]+";
                        regv.Display = ValidatorDisplay.Dynamic; regv.EnableViewState = true;

                        if (f.Required == true)
                        {
                            RequiredFieldValidator rfv = new RequiredFieldValidator();
                            rfv.ErrorMessage = "Required"; rfv.CssClass = "requiredField"; rfv.ValidationGroup = "btnNext";
                            rfv.ControlToValidate = "txtF" + f.FieldName; rfv.SetFocusOnError = true;
                            rfv.Display = ValidatorDisplay.Dynamic;
                            rfv.EnableViewState = true;
                        }
                    }
                    //Shrt Text
                    if (t.TypeID == 2)
                    {
                        TextBox txt = new TextBox();
                        txt.ID = "txtF" + f.FieldName;
                        txt.CssClass = "form-control";
                        txt.Width = System.Web.UI.WebControls.Unit.Percentage(100.0);
                        if (f.Required == true)
                        {
                            RequiredFieldValidator rfv = new RequiredFieldValidator();
                            rfv.ErrorMessage = "Required"; rfv.CssClass = "requiredField"; rfv.ValidationGroup = "btnNext";
                            rfv.ControlToValidate = "txtF" + f.FieldName; rfv.SetFocusOnError = true;
                            rfv.Display = ValidatorDisplay.Dynamic;
                            rfv.EnableViewState = true;
                        }
                    }
                    //CheckBox
                    if (t.TypeID == 0)
                    {
                        CheckBox check = new CheckBox { ID = "txtF" + f.FieldName };
                        // A checked box posts "Yes" as its value.
                        check.InputAttributes.Add("Value", "Yes");
                        check.InputAttributes.Add("Class", "txtF");
                    }
                    //Image
                    if (t.TypeID == 3)
                    {
                        Page.LoadControl("~/controls/URLControl.ascx");
                        var img = Page.LoadControl("~/controls/filepickeruploader.ascx") as DotNetNuke.Web.UI.WebControls.DnnFilePickerUploader;
                        img.ID = "txtF" + f.FieldName;
                        // Limits the picker to these image extensions.
                        img.FileFilter = "jpg,jpeg,gif,png";
                        img.Attributes.Add("Class", "txtF");
                    }

                    if (t.TypeID == 6)
                    {
                        Page.LoadControl("~/controls/URLControl.ascx");
                        var img = Page.LoadControl("~/controls/filepickeruploader.ascx") as DotNetNuke.Web.UI.WebControls.DnnFilePickerUploader;
                        img.ID = "txtF" + f.FieldName;
                        img.FileFilter = "jpg,jpeg,gif,png";
                        img.Attributes.Add("Class", "txtF");
                    }

                    i++;
                }
            }
        }

        /// <summary>
        /// Last step before display options. It takes the field set id from the "saved" query
        /// parameter, loads that set, writes the default list and detail templates for the current
        /// content type, and redirects to DisplayOptions. Exceptions go to DNN's module error
        /// handling instead of breaking the page.
        /// </summary>
        protected void BNextShow_Click(object sender, EventArgs e)
        {
            try
            {

                string FieldSetID = Request["saved"];
                galdeno.Modules.ContentPro.Components.FieldSetController fieldSetContr = new galdeno.Modules.ContentPro.Components.FieldSetController();
                galdeno.Modules.ContentPro.Components.FieldSet t = new galdeno.Modules.ContentPro.Components.FieldSet();
                // A missing "saved" parameter gives null, which Convert.ToInt32 turns into 0. A
                // non-numeric value throws FormatException, which the catch below handles.
                t = fieldSetContr.GetFieldSetID(Convert.ToInt32(FieldSetID));


                // When no field set has this id, nothing happens and the user stays on the current
                // step.
                if (t != null)
                {

                    pnlStepCategories.Visible = pnlStepAddArt.Visible = false;
                    pnlStepShow.Visible = true;
                    selectTemplatelbl.Visible = DDTemplate.Visible = BFinish.Visible = false;
                    SelectTempListlbl.Visible = BSelectTemplate.Visible = DDTemplateList.Visible = false;
                    TreeOnelbl.Visible = TreeAlllbl.Visible = SelectSamePage.Visible = SamePage.Visible = OtherPage.Visible = false;
                    SelectTabID.Visible = TabID.Visible = SelectArticlelbl.Visible = DDSelectArticle.Visible = false;

                    // The name from the loaded record goes into the template names, and hdnType
                    // selects which default files are used.
                    CreateTemplate(Convert.ToInt32(FieldSetID), t.FieldSetName, hdnType.Value);
                    hdnPass.Value = "False";

                    base.Response.Redirect(Globals.NavigateURL("DisplayOptions", "mid=" + this.ModuleId + "&fieldsetid=" + FieldSetID + "&firstpage=true"));
                }
            }
            catch (Exception ex)
            {
                // ProcessModuleLoadException logs the exception and shows DNN's module error
                // message.
                Exceptions.ProcessModuleLoadException(this, ex);
            }

        }

        /// <summary>
        /// Adds a comma after every value, trailing one included: {1,2} becomes "1,2," and an empty
        /// array becomes "".
        /// </summary>
        private static string ConvertStringArrayToString(int[] array)
        {
            // Use StringBuilder to concatenate string values.
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
            foreach (int value1 in array)
            {
                builder.Append(value1);
                builder.Append(',');
            }
            return builder.ToString();
        }


        /// <summary>
        /// Copies the default Razor templates for a content type into the module. It reads the list
        /// text (and, for blog, news, article and event, the detail text) from
        /// DesktopModules\ContentPro\DefaultTemplates. Each template is saved as a database record
        /// linked to FieldSetID and written as a .cshtml file under Folder. An unmatched Type still
        /// creates a list record with empty content and the name "-" plus the set name plus
        /// "-List". A null Type throws.
        /// </summary>
        protected void CreateTemplate(Int32 FieldSetID, string FieldSetName, string Type)
        {

            string listContents = "";
            string detailContents = "";
            string tempName = "";
            string tempNameDetails = "";

            // ToLower makes the match case-insensitive, so the "Blog", "News" and similar values
            // the Create*FSet methods put in hdnType all reach their case.
            switch (Type.ToLower())
            {
                case "blog":
                    tempName = "BlogList"; tempNameDetails = "BlogDetail";
                    // Server.MapPath("~") is the application root on disk. A missing default file
                    // throws FileNotFoundException from OpenText.
                    System.IO.StreamReader srBlogDetail = System.IO.File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\Blog.txt");
                    detailContents = srBlogDetail.ReadToEnd();
                    srBlogDetail.Close();
                    System.IO.StreamReader srBlog = System.IO.File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\BlogList.txt");
                    listContents = srBlog.ReadToEnd();
                    srBlog.Close();
                    break;
                case "gallery":
                    // Gallery and simple slider have only a list template; the empty detail name
                    // skips the second record below.
                    tempName = "Gallery"; tempNameDetails = "";
                    System.IO.StreamReader srGallery = System.IO.File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\Gallery.txt");
                    listContents = srGallery.ReadToEnd();
                    srGallery.Close();
                    break;
                case "simpleslider":
                    tempName = "SimpleSlider"; tempNameDetails = "";
                    System.IO.StreamReader srSimpleSlider = System.IO.File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\SimpleSlider.txt");
                    listContents = srSimpleSlider.ReadToEnd();
                    srSimpleSlider.Close();
                    break;
                case "news":
                    tempName = "NewsList"; tempNameDetails = "NewsDetail";
                    System.IO.StreamReader srNewsDetail = System.IO.File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\News.txt");
                    detailContents = srNewsDetail.ReadToEnd();
                    srNewsDetail.Close();
                    System.IO.StreamReader srNews = System.IO.File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\NewsList.txt");
                    listContents = srNews.ReadToEnd();
                    srNews.Close();
                    break;
                case "article":
                    tempName = "ArticleList"; tempNameDetails = "ArticleDetail";
                    System.IO.StreamReader srArticleDetail = System.IO.File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\Article.txt");
                    detailContents = srArticleDetail.ReadToEnd();
                    srArticleDetail.Close();
                    System.IO.StreamReader srArticle = System.IO.File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\ArticleList.txt");
                    listContents = srArticle.ReadToEnd();
                    srArticle.Close();
                    break;
                case "event":
                    tempName = "EventList"; tempNameDetails = "EventDetail";
                    System.IO.StreamReader srEventDetail = System.IO.File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\Event.txt");
                    detailContents = srEventDetail.ReadToEnd();
                    srEventDetail.Close();
                    System.IO.StreamReader srEvent = System.IO.File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\EventList.txt");
                    listContents = srEvent.ReadToEnd();
                    srEvent.Close();
                    break;
            }


            string text = listContents;

                        galdeno.Modules.ContentPro.Components.TemplatesController templateController = new galdeno.Modules.ContentPro.Components.TemplatesController();
                        galdeno.Modules.ContentPro.Components.Templates t = new galdeno.Modules.ContentPro.Components.Templates();

                        t.FieldSetID = FieldSetID;
                        // Only spaces are changed to hyphens. For example, list name "BlogList"
                        // with set "My Blog" gives "BlogList-My-Blog-List".
                        t.TemplateName = tempName + "-" + FieldSetName.Replace(" ","-") + "-List";
                        t.TemplateContent = text;
                        t.CreatedByUser = this.UserInfo.UserID;
                        t.LastModifiedByUser = this.UserInfo.UserID;
                        // Timestamps use server local time.
                        t.CreatedDT = DateTime.Now;
                        t.LastModifiedDT = DateTime.Now;
            t.TemplateTypeID = TemplateTypes.List;


                        // The database record is saved before the file is written, so a failure
                        // while writing leaves the record in place without its file.
                        templateController.CreateTemplate(t);

                        string r1 = "";

                        // The file name gets an underscore and a .cshtml extension, giving
                        // "_BlogList-My-Blog-List.cshtml" for the example above.
                        r1 = CreateTemplateFile(t.TemplateName, text);

            if (tempNameDetails != "")
            {
                text = detailContents;
                galdeno.Modules.ContentPro.Components.Templates t1 = new galdeno.Modules.ContentPro.Components.Templates();
                t1.FieldSetID = FieldSetID;
                // Detail names have no suffix. For example, "BlogDetail" with "My Blog" gives
                // "BlogDetail-My-Blog".
                t1.TemplateName = tempNameDetails + "-" + FieldSetName.Replace(" ", "-");
                t1.TemplateContent = text;
                t1.CreatedByUser = this.UserInfo.UserID;
                t1.LastModifiedByUser = this.UserInfo.UserID;
                t1.CreatedDT = DateTime.Now;
                t1.LastModifiedDT = DateTime.Now;
                t1.TemplateTypeID = TemplateTypes.Details;


                templateController.CreateTemplate(t1);


                r1 = CreateTemplateFile(t1.TemplateName, text);
            }
        }

        /// <summary>
        /// Each content-type button follows the same order: hide step one, record the type in
        /// H_Type, create the default field set and fields, then show the naming step. The Create
        /// call also fills hdnFieldSetId, H_FSet and hdnType, which the later steps read.
        /// </summary>
        protected void BBlog_Click(object sender, EventArgs e)
        {
            pnlStepOne.Visible = false;
            H_Type.Value = "Blog";
            CreateBlogFSet();
            pnlStepFieldSet.Visible = true;
        }

        protected void BNews_Click(object sender, EventArgs e)
        {
            pnlStepOne.Visible = false;
            H_Type.Value = "News";
            // CreateNewFSet builds the News field set.
            CreateNewFSet();
            pnlStepFieldSet.Visible = true;
            pnlStepOne.Visible = false;
        }

        protected void BArticle_Click(object sender, EventArgs e)
        {
            pnlStepOne.Visible = false;
            H_Type.Value = "Article";
            CreateArticleFSet();
            pnlStepFieldSet.Visible = true;
        }

        protected void btnGallery_Click(object sender, EventArgs e)
        {
            pnlStepOne.Visible = false;
            H_Type.Value = "Gallery";
            CreateGalleryFSet();
            pnlStepFieldSet.Visible = true;
        }

        protected void btnSimpleSlider_Click(object sender, EventArgs e)
        {
            pnlStepOne.Visible = false;
            H_Type.Value = "SimpleSlider";
            CreateSimpleSliderFSet();
            pnlStepFieldSet.Visible = true;
        }

        protected void BEvent_Click(object sender, EventArgs e)
        {
            pnlStepOne.Visible = false;
            H_Type.Value = "Event";
            CreateEventFSet();
            pnlStepFieldSet.Visible = true;
            pnlStepOne.Visible = false;
        }
        /// <summary>
        /// Creates a field set named "Gallery Content" with two image fields. CreateFieldSet must
        /// leave the new id on f, because the loop looks the set up again by f.FieldSetID. The same
        /// Field object is reused, and each pass overwrites every property before CreateField saves
        /// it.
        /// </summary>
        public void CreateGalleryFSet()
        {
            galdeno.Modules.ContentPro.Components.FieldSetController fieldsetController = new galdeno.Modules.ContentPro.Components.FieldSetController();
            galdeno.Modules.ContentPro.Components.FieldsController fieldsController = new galdeno.Modules.ContentPro.Components.FieldsController();
            galdeno.Modules.ContentPro.Components.Field field = new galdeno.Modules.ContentPro.Components.Field();
            galdeno.Modules.ContentPro.Components.FieldSet f = new galdeno.Modules.ContentPro.Components.FieldSet();
            galdeno.Modules.ContentPro.Components.FieldSet f1 = new galdeno.Modules.ContentPro.Components.FieldSet();

            f.FieldSetName = "Gallery Content";
            f.FieldSetDescription = "Gallery Content created by auto-configure";
            // Every auto-created set starts with type 1. BNextFieldSet_Click replaces this with
            // FSetType.blog when the set is renamed.
            f.FSetTypeID = 1;
            fieldsetController.CreateFieldSet(f);

            // The types array runs parallel to names, one entry per field by index. The loop is
            // bounded by names, so types needs at least as many entries. Type 3 is an image field.
            string[] types = { "3", "3" };
            string[] names = { "Small Image", "Large Image" };
            for (int i = 0; i < names.Length; i++)
            {
                field.FieldName = names[i];
                field.TypeID = Convert.ToInt16(types[i]);
                // The set is looked up again on each pass, and its id is copied into the hidden
                // fields that the later wizard steps read.
                f1 = fieldsetController.GetFieldSetByID(f.FieldSetID);
                field.FieldSetID = f1.FieldSetID;
                H_FSet.Value = f1.FieldSetID.ToString();
                hdnFieldSetId.Value = f1.FieldSetID.ToString();
                hdnType.Value = "Gallery";
                // Every field gets sort 0, so this code sets no order among them.
                field.Sort = 0;
                field.Required = false;

                fieldsController.CreateField(field);
            }
        }
        /// <summary>
        /// Creates the "Simple Slider Content" field set with a rich text Intro field and an Image
        /// field, using the same pattern as CreateGalleryFSet.
        /// </summary>
        protected void CreateSimpleSliderFSet()
        {
            galdeno.Modules.ContentPro.Components.FieldSetController fieldsetController = new galdeno.Modules.ContentPro.Components.FieldSetController();
            galdeno.Modules.ContentPro.Components.FieldsController fieldsController = new galdeno.Modules.ContentPro.Components.FieldsController();
            galdeno.Modules.ContentPro.Components.Field field = new galdeno.Modules.ContentPro.Components.Field();
            galdeno.Modules.ContentPro.Components.FieldSet f = new galdeno.Modules.ContentPro.Components.FieldSet();
            galdeno.Modules.ContentPro.Components.FieldSet f1 = new galdeno.Modules.ContentPro.Components.FieldSet();

            f.FieldSetName = "Simple Slider Content";
            f.FieldSetDescription = "Simple Slider Content created by auto-configure";
            f.FSetTypeID = 1;
            fieldsetController.CreateFieldSet(f);

            // Type 4 is rich text and type 3 is an image, matching the controls built in
            // createcontrols.
            string[] types = { "4", "3" };
            string[] names = { "Intro", "Image" };
            for (int i = 0; i < names.Length; i++)
            {
                field.FieldName = names[i];
                field.TypeID = Convert.ToInt16(types[i]);
                f1 = fieldsetController.GetFieldSetByID(f.FieldSetID);
                field.FieldSetID = f1.FieldSetID;
                H_FSet.Value = f1.FieldSetID.ToString();
                hdnFieldSetId.Value = f1.FieldSetID.ToString();
                hdnType.Value = "SimpleSlider";
                field.Sort = 0;
                field.Required = false;

                fieldsController.CreateField(field);
            }
        }
        /// <summary>
        /// Creates the "Blog Content" field set with rich text Extract and Body fields and an Image
        /// field, then stores its id and the "Blog" type in the hidden fields.
        /// </summary>
        public void CreateBlogFSet()
        {
            galdeno.Modules.ContentPro.Components.FieldSetController fieldsetController = new galdeno.Modules.ContentPro.Components.FieldSetController();
            galdeno.Modules.ContentPro.Components.FieldsController fieldsController = new galdeno.Modules.ContentPro.Components.FieldsController();
            galdeno.Modules.ContentPro.Components.Field field = new galdeno.Modules.ContentPro.Components.Field();
            galdeno.Modules.ContentPro.Components.FieldSet f = new galdeno.Modules.ContentPro.Components.FieldSet();
            galdeno.Modules.ContentPro.Components.FieldSet f1 = new galdeno.Modules.ContentPro.Components.FieldSet();

            f.FieldSetName = "Blog Content";
            f.FieldSetDescription = "Blog created by auto-configure";
            f.FSetTypeID = 1;
            fieldsetController.CreateFieldSet(f);

            string[] types = { "4", "4", "3" };
            string[] names = { "Extract", "Body", "Image" };
            for (int i = 0; i < names.Length; i++)
            {
                field.FieldName = names[i];
                field.TypeID = Convert.ToInt16(types[i]);
                f1 = fieldsetController.GetFieldSetByID(f.FieldSetID);
                field.FieldSetID = f1.FieldSetID;
                H_FSet.Value = f1.FieldSetID.ToString();
                hdnFieldSetId.Value = f1.FieldSetID.ToString();
                hdnType.Value = "Blog";
                field.Sort = 0;
                field.Required = false;

                fieldsController.CreateField(field);
            }
        }
        /// <summary>
        /// Creates the default article set with rich text Extract and Body, a short text Author and
        /// an Image. It finds the new set by id, as the gallery, slider and blog methods do.
        /// </summary>
        public void CreateArticleFSet()
        {
            galdeno.Modules.ContentPro.Components.FieldSetController fieldsetController = new galdeno.Modules.ContentPro.Components.FieldSetController();
            galdeno.Modules.ContentPro.Components.FieldsController fieldsController = new galdeno.Modules.ContentPro.Components.FieldsController();
            galdeno.Modules.ContentPro.Components.Field field = new galdeno.Modules.ContentPro.Components.Field();
            galdeno.Modules.ContentPro.Components.FieldSet f = new galdeno.Modules.ContentPro.Components.FieldSet();
            galdeno.Modules.ContentPro.Components.FieldSet f1 = new galdeno.Modules.ContentPro.Components.FieldSet();
            // Article, News and Event all use the name "FieldSet Default".
            f.FieldSetName = "FieldSet Default";

            f.FSetTypeID = 1;
            f.FieldSetDescription = "FieldSetName - Default Article";
            fieldsetController.CreateFieldSet(f);

            // Type 2 is short text, so Author gets a single-line text box.
            string[] types = { "4", "4", "2", "3" };
            string[] names = { "Extract", "Body", "Author", "Image" };
            for (int i = 0; i < names.Length; i++)
            {
                field.FieldName = names[i];
                field.TypeID = Convert.ToInt16(types[i]);
                f1 = fieldsetController.GetFieldSetByID(f.FieldSetID);
                field.FieldSetID = f1.FieldSetID;
                H_FSet.Value = f1.FieldSetID.ToString();
                hdnFieldSetId.Value = f1.FieldSetID.ToString();
                hdnType.Value = "Article";
                field.Sort = 0;
                field.Required = false;

                fieldsController.CreateField(field);

            }
        }

        /// <summary>
        /// Creates the default News set with rich text Body, short text Author and an Image, with
        /// no Extract field. Unlike the article method, it finds the new set through
        /// GetFieldSetByName.
        /// </summary>
        public void CreateNewFSet()
        {
            galdeno.Modules.ContentPro.Components.FieldSetController fieldsetController = new galdeno.Modules.ContentPro.Components.FieldSetController();
            galdeno.Modules.ContentPro.Components.FieldTypeController fieldtypeController = new galdeno.Modules.ContentPro.Components.FieldTypeController();
            galdeno.Modules.ContentPro.Components.FieldsController fieldsController = new galdeno.Modules.ContentPro.Components.FieldsController();
            galdeno.Modules.ContentPro.Components.Field field = new galdeno.Modules.ContentPro.Components.Field();
            galdeno.Modules.ContentPro.Components.FieldSet f = new galdeno.Modules.ContentPro.Components.FieldSet();
            f.FieldSetName = "FieldSet Default";

            f.FSetTypeID = 1;
            f.FieldSetDescription = "FieldSetName - Default New";
            fieldsetController.CreateFieldSet(f);

            // Index by index, Body is 4, Author is 2 and Image is 3.
            string[] types = { "4", "2", "3" };
            string[] names = { "Body", "Author", "Image" };
            for (int i = 0; i < names.Length; i++)
            {
                field.FieldName = names[i];
                field.TypeID = Convert.ToInt16(types[i]);
                // GetFieldSetByName filters on FieldSetID, so the new set is found by the id
                // CreateFieldSet left on f.
                foreach (galdeno.Modules.ContentPro.Components.FieldSet f1 in fieldsetController.GetFieldSetByName(f.FieldSetID.ToString()))
                {
                    field.FieldSetID = f1.FieldSetID;
                    H_FSet.Value = f1.FieldSetID.ToString();
                    hdnFieldSetId.Value = f1.FieldSetID.ToString();
                    hdnType.Value = "News";
                }
                field.Sort = 0;
                field.Required = false;

                fieldsController.CreateField(field);

            }
        }
        /// <summary>
        /// Creates the default Event set with rich text Body, short text Location and an Image,
        /// finding the new set the same way as CreateNewFSet.
        /// </summary>
        public void CreateEventFSet()
        {
            galdeno.Modules.ContentPro.Components.FieldSetController fieldsetController = new galdeno.Modules.ContentPro.Components.FieldSetController();
            galdeno.Modules.ContentPro.Components.FieldTypeController fieldtypeController = new galdeno.Modules.ContentPro.Components.FieldTypeController();
            galdeno.Modules.ContentPro.Components.FieldsController fieldsController = new galdeno.Modules.ContentPro.Components.FieldsController();
            galdeno.Modules.ContentPro.Components.Field field = new galdeno.Modules.ContentPro.Components.Field();
            galdeno.Modules.ContentPro.Components.FieldSet f = new galdeno.Modules.ContentPro.Components.FieldSet();
            f.FSetTypeID = 1;
            f.FieldSetName = "FieldSet Default";
            f.FieldSetDescription = "FieldSetName - Default Event";
            fieldsetController.CreateFieldSet(f);

            string[] types = { "4", "2", "3" };
            string[] names = { "Body", "Location", "Image" };
            for (int i = 0; i < names.Length; i++)
            {
                field.FieldName = names[i];
                field.TypeID = Convert.ToInt16(types[i]);
                // If the lookup returns nothing, field.FieldSetID keeps its value from the
                // previous pass (the Field's initial value on the first pass) and the hidden
                // fields are left unchanged.
                foreach (galdeno.Modules.ContentPro.Components.FieldSet f1 in fieldsetController.GetFieldSetByName(f.FieldSetID.ToString()))
                {
                    field.FieldSetID = f1.FieldSetID;
                    H_FSet.Value = f1.FieldSetID.ToString();
                    hdnType.Value = "Event";
                    hdnFieldSetId.Value = f1.FieldSetID.ToString();
                }

                field.Sort = 0;
                field.Required = false;

                fieldsController.CreateField(field);

            }
        }
        /// <summary>
        /// Writes template text to a .cshtml file in the portal's template folder and returns the
        /// file name it used. The name gets the same underscore and extension steps as getPath, and
        /// then characters not allowed in file names are removed. An existing file with that name
        /// is left untouched, so running the wizard again with the same set name keeps the earlier
        /// file.
        /// </summary>
        public string CreateTemplateFile(string name, string contents)
        {

            if (!name.StartsWith("_"))
            {
                name = string.Concat("_", name);
            }
            if (Path.GetExtension(name) != ".cshtml")
            {

                name = string.Concat(name, ".cshtml");
            }

            string profileName = name;
            // Removes ? : / * " < > | from the name. For example, "_A:B.cshtml" becomes
            // "_AB.cshtml".
            profileName = Regex.Replace(profileName, @"[?:\/*""<>|]", "");

            // Folder ends with a slash, so Path.Combine appends the file name with no extra
            // separator. MapPath then turns the virtual path into a disk path.
            string filePath = Path.Combine(Location, Folder);
            filePath = Path.Combine(filePath, profileName);
            string physicalFilePath = System.Web.HttpContext.Current.Server.MapPath(filePath);

            if (!File.Exists(physicalFilePath))
            {
                // StreamWriter over a stream writes UTF-8 without a byte order mark. Close also
                // closes the file stream that File.Create opened.
                var streamWriter = new StreamWriter(File.Create(physicalFilePath));
                streamWriter.Write(contents);
                streamWriter.Flush();
                streamWriter.Close();
            }

            return profileName;
        }
        /// <summary>
        /// Builds the content XML that getxmlrazor reads back: an Article root with a FieldSetID
        /// attribute, and one Field element per item in t that carries FieldID, FieldName and
        /// TypeID attributes and whose text is a[i] by position. For example, two fields give
        /// &lt;Article FieldSetID="7"&gt;&lt;Field FieldID=".." FieldName="Body"
        /// TypeID="4"&gt;text&lt;/Field&gt;...&lt;/Article&gt;. The array a needs at least as many
        /// entries as t has fields.
        /// </summary>
        protected string createxml(Int32 FieldSetID, IEnumerable<galdeno.Modules.ContentPro.Components.Field> t, string[] a)
        {
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;

            StringBuilder sb = new StringBuilder();

            using (XmlWriter writer = XmlWriter.Create(sb, settings))
            {
                // Passing true writes standalone="yes". Because the writer targets a
                // StringBuilder, the declaration states utf-16.
                writer.WriteStartDocument(true);
                writer.WriteStartElement("Article");
                writer.WriteAttributeString("FieldSetID", Convert.ToString(FieldSetID));
                int i = 0;
                foreach (galdeno.Modules.ContentPro.Components.Field item in t)
                {
                    if (item.FieldID == item.FieldID)
                    {
                        writer.WriteStartElement("Field");
                        writer.WriteAttributeString("FieldID", Convert.ToString(item.FieldID));
                        writer.WriteAttributeString("FieldName", Convert.ToString(item.FieldName));
                        writer.WriteAttributeString("TypeID", Convert.ToString(item.TypeID));
                        // WriteString escapes markup characters in the value, so HTML from an
                        // editor is stored as text.
                        writer.WriteString(a[i]);
                        writer.WriteEndElement();
                        i++;
                    }
                    else
                    {
                        writer.WriteStartElement("Field");
                        writer.WriteAttributeString("FieldID", Convert.ToString(item.FieldID));
                        writer.WriteAttributeString("FieldName", Convert.ToString(item.FieldName));
                        writer.WriteAttributeString("TypeID", Convert.ToString(item.TypeID));
                        writer.WriteString(a[i]);
                        writer.WriteEndElement();
                        i++;
                    }
                }
                writer.WriteEndElement();
                writer.WriteEndDocument();
                writer.Close();
            }

            return sb.ToString();
        }

        /// <summary>
        /// Saves the module's view from the display step, then marks the first-run wizard as done
        /// and goes back to the page. Article mode ties the view to one content item and one
        /// template. List mode ties it to the wizard's field set, a list template and a detail
        /// template, plus the page where details open.
        /// </summary>
        protected void BFinish_Click(object sender, EventArgs e)
        {
            galdeno.Modules.ContentPro.Components.ViewController vc = new galdeno.Modules.ContentPro.Components.ViewController();
            galdeno.Modules.ContentPro.Components.Views v = new galdeno.Modules.ContentPro.Components.Views();
            galdeno.Modules.ContentPro.Components.Views v1 = new galdeno.Modules.ContentPro.Components.Views();

           
                v1 = vc.GetViewModule(ModuleId);

            if (RBListArt.SelectedValue == "Article")
            {
                galdeno.Modules.ContentPro.Components.Views vArt = new galdeno.Modules.ContentPro.Components.Views();

                vArt.ViewName = "FieldSet - " + hdnFieldSetName.Value;
                galdeno.Modules.ContentPro.Components.TemplatesController ct = new galdeno.Modules.ContentPro.Components.TemplatesController();
                // Templates are looked up by their displayed name; the last match's id wins, and
                // with no match TemplateID keeps its initial value.
                foreach (galdeno.Modules.ContentPro.Components.Templates temp in ct.GetTemplatesName(DDTemplate.SelectedValue.ToString()))
                {
                    vArt.TemplateID = temp.TemplateID;
                }
                galdeno.Modules.ContentPro.Components.ContentController ca = new galdeno.Modules.ContentPro.Components.ContentController();
                // The article drop-down is bound with DataTextField "Url" and no value field, so
                // each item's value equals its Url text. That text is the key used for this
                // lookup.
                foreach (galdeno.Modules.ContentPro.Components.ContentData cont in ca.GetArticlesNameArt(DDSelectArticle.SelectedValue.ToString()))
                {
                    vArt.ContentID = cont.ContentID;
                }
                vArt.CreatedDT = DateTime.Now;
                vArt.CreatedByUser = this.UserInfo.UserID;
                vArt.LastModifiedByUser = this.UserInfo.UserID;
                vArt.LastModifiedDT = DateTime.Now;
                vArt.ModuleID = this.ModuleId;
                // Null list field set and null detail template mark this view as showing a single
                // item.
                vArt.ListFieldSetID = null;
                vArt.SamePage = true;
                vArt.TabID = TabId.ToString();
                vArt.TemplateDetailsID = null;
                vArt.Dynamic = false;
                vc.CreateView(vArt);

            }
            else
            {
                v.ViewName = "FieldSet - " + hdnFieldSetName.Value;
                galdeno.Modules.ContentPro.Components.TemplatesController ct = new galdeno.Modules.ContentPro.Components.TemplatesController();
                foreach (galdeno.Modules.ContentPro.Components.Templates temp in ct.GetTemplatesName(DDTemplate.SelectedValue.ToString()))
                {
                    v.TemplateID = temp.TemplateID;
                }
                
                // Content id 0 means the view lists the whole field set, not one item.
                v.ContentID = 0;
                v.CreatedDT = DateTime.Now;
                v.CreatedByUser = this.UserInfo.UserID;
                v.LastModifiedByUser = this.UserInfo.UserID;
                v.LastModifiedDT = DateTime.Now;
                v.ModuleID = this.ModuleId;

                // Convert.ToInt32 throws if hdnFieldSetId is empty, so the field set steps must
                // have run first.
                v.ListFieldSetID = Convert.ToInt32(hdnFieldSetId.Value);
                // Neither box checked is treated like SamePage. With OtherPage, TabID is the page
                // picked in TabID.
                if (SamePage.Checked)
                {
                    v.SamePage = true;
                    v.TabID = TabId.ToString();
                }
                else if (OtherPage.Checked)
                {
                    v.SamePage = false;
                    // TabID is the page drop-down; it differs from the TabId property of the
                    // current page only by letter case.
                    v.TabID = TabID.SelectedValue;
                }
                else
                {
                    v.SamePage = true;
                    v.TabID = TabId.ToString();
                }
                galdeno.Modules.ContentPro.Components.TemplatesController ct1 = new galdeno.Modules.ContentPro.Components.TemplatesController();
                // The detail template is chosen by name from DDTemplateList; the last match's id
                // wins.
                foreach (galdeno.Modules.ContentPro.Components.Templates temp1 in ct1.GetTemplatesName(DDTemplateList.SelectedValue.ToString()))
                {
                    v.TemplateDetailsID = temp1.TemplateID;
                }
             
                v.Dynamic = false;
                vc.CreateView(v);
            }

            // TabModuleId is passed because the setting is stored per tab-module instance.
            FirstTime(TabModuleId);
            base.Response.Redirect(Globals.NavigateURL());
        }
        /// <summary>
        /// Stores "Key" = "True" in the tab module settings for the given tab-module id. The
        /// parameter receives TabModuleId even though it is named ModuleId.
        /// </summary>
        public static void FirstTime(int ModuleId)
        {
            ModuleController objModules = new ModuleController();
            objModules.UpdateTabModuleSetting(ModuleId, "Key", "True");
        }

        /// <summary>
        /// The text returned is the same fixed Razor header that getrazor returns, and ArtID does
        /// not change it. The item's XML is still loaded and parsed first, so an id with no content
        /// or malformed XML makes this throw.
        /// </summary>
        public string getrazorArt(int ArtID)
        {
            galdeno.Modules.ContentPro.Components.ContentController ca = new galdeno.Modules.ContentPro.Components.ContentController();
            galdeno.Modules.ContentPro.Components.ContentData a = ca.GetArticlesN(ArtID);
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml(a.ContentXML);
            XmlNodeList endNodes = doc.GetElementsByTagName("Field");

            return "@inherits DotNetNuke.Web.Razor.DotNetNukeWebPage<galdeno.Modules.ContentPro.Components.RazorModel>\n " +
                     "@foreach (var Item in Model.Content.List){ ";
        }

        /// <summary>
        /// Returns the opening lines of a Razor template: it inherits DotNetNukeWebPage over
        /// RazorModel and starts a foreach over Model.Content.List. The brace is left open, so the
        /// caller must append the item markup and the closing brace.
        /// </summary>
        public string getrazor()
        {
            return "@inherits DotNetNuke.Web.Razor.DotNetNukeWebPage<galdeno.Modules.ContentPro.Components.RazorModel>\n " +
                 "@foreach (var Item in Model.Content.List){ ";
        }
        /// <summary>
        /// Makes the two page check boxes act like one choice by clearing OtherPage, and keeps the
        /// display panel open.
        /// </summary>
        protected void SamePage_CheckedChanged(object sender, EventArgs e)
        {
            OtherPage.Checked = false;
            pnlStepShow.Visible = true;
        }

        /// <summary>
        /// Clears SamePage, then shows and fills the page drop-down with the portal's pages so
        /// BFinish_Click can take the target page from it.
        /// </summary>
        protected void OtherPage_CheckedChanged(object sender, EventArgs e)
        {
            SamePage.Checked = false;
            pnlStepShow.Visible = true;
            SelectTabID.Visible = TabID.Visible = true;
            TabID.DataSource = DotNetNuke.Entities.Tabs.TabController.GetPortalTabs(PortalId, 0, true, true);
            TabID.DataBind();
        }

        /// <summary>
        /// Second action of the display step, after a mode and template are chosen. List mode shows
        /// the same-page or other-page choice and fills DDTemplateList with the detail templates
        /// for hdnFieldSetId. Article mode finds the field set of the chosen template and fills the
        /// article drop-down with its items. Both modes make BFinish visible.
        /// </summary>
        protected void BSelectTemplate_Click(object sender, EventArgs e)
        {
            pnlStepShow.Visible = true;
            SelectTabID.Visible = TabID.Visible = false;
            if (RBListArt.SelectedValue == "List")
            {
                BFinish.Visible = true;
                SelectTempListlbl.Visible = DDTemplateList.Visible = false; ;
                TreeOnelbl.Visible = TreeAlllbl.Visible = SelectSamePage.Visible = OtherPage.Visible = SamePage.Visible = true;
                SelectTabID.Visible = TabID.Visible = false;
                SelectArticlelbl.Visible = DDSelectArticle.Visible =  false;
                galdeno.Modules.ContentPro.Components.TemplatesController tempContr = new galdeno.Modules.ContentPro.Components.TemplatesController();
                DDTemplateList.DataSource = tempContr.GetTemplateViewNo(TemplateTypes.Details, Convert.ToInt32(hdnFieldSetId.Value));
                DDTemplateList.DataTextField = "TemplateName";
                DDTemplateList.DataBind();
            }
            else
            {
                DDSelectArticle.Visible = SelectArticlelbl.Visible = BFinish.Visible = true;
                TreeOnelbl.Visible = TreeAlllbl.Visible = SelectSamePage.Visible = OtherPage.Visible = SamePage.Visible = false;
                galdeno.Modules.ContentPro.Components.TemplatesController tempContr = new galdeno.Modules.ContentPro.Components.TemplatesController();
                // SelectedItem.ToString returns the item's text, which is the template name. An
                // empty drop-down has no selected item, and this line then throws.
                string tempname = DDTemplate.SelectedItem.ToString();
                int fieldsetId = 0;
                // The last matching template's FieldSetID is kept; with no match the articles of
                // set 0 are requested.
                foreach (galdeno.Modules.ContentPro.Components.Templates templ in tempContr.GetTemplatesName(tempname))
                {

                    fieldsetId = templ.FieldSetID;
                }
                galdeno.Modules.ContentPro.Components.ContentController ca = new galdeno.Modules.ContentPro.Components.ContentController();
                DDSelectArticle.DataSource = ca.GetArticlesDel(fieldsetId);
                DDSelectArticle.DataTextField = "Url";
                DDSelectArticle.DataBind();
            }
        }

        /// <summary>
        /// Goes to AddContent for the wizard's field set. This handler uses hdnFieldSetId, which
        /// holds the same id that the other handlers read from H_FSet.
        /// </summary>
        protected void AddArticle_Click(object sender, EventArgs e)
        {

            Response.Redirect(Globals.NavigateURL("AddContent", "mid=" + this.ModuleId + "&fieldsetid=" + hdnFieldSetId.Value + "&firstpage=true&type=" + hdnType.Value));
        }

        /// <summary>
        /// Resets the display step whenever the mode changes. It rebinds DDTemplate for the new
        /// mode, hides everything that belongs to later choices, and shows only the template picker
        /// and its button. BFinish stays hidden until BSelectTemplate_Click has run.
        /// </summary>
        protected void RBListArt_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (RBListArt.SelectedValue == "List")
            {
                selectTemplatelbl.Visible = DDTemplate.Visible = BFinish.Visible = false;
                galdeno.Modules.ContentPro.Components.TemplatesController tempContr = new galdeno.Modules.ContentPro.Components.TemplatesController();
                
                // The template lists differ by mode, GetTemplateViewYes for List and
                // GetTemplateViewNo for Article, both with Details and the current field set.
                DDTemplate.DataSource = tempContr.GetTemplateViewYes(TemplateTypes.Details, Convert.ToInt32(hdnFieldSetId.Value));
                DDTemplate.DataTextField = "TemplateName";
                DDTemplate.DataBind();

                pnlStepShow.Visible = true;
                selectTemplatelbl.Visible = DDTemplate.Visible = BSelectTemplate.Visible = true;
                BFinish.Visible = false;

                TreeOnelbl.Visible = TreeAlllbl.Visible = SelectSamePage.Visible = OtherPage.Visible = SamePage.Visible = SelectTempListlbl.Visible = false;
                SelectTabID.Visible = TabID.Visible = false;
                SelectArticlelbl.Visible= DDSelectArticle.Visible = DDTemplateList.Visible =  false;
            }
            if (RBListArt.SelectedValue == "Article")
            {
                selectTemplatelbl.Visible = DDTemplate.Visible = BFinish.Visible = false;
                galdeno.Modules.ContentPro.Components.TemplatesController tempContr = new galdeno.Modules.ContentPro.Components.TemplatesController();
                galdeno.Modules.ContentPro.Components.ContentController ca = new galdeno.Modules.ContentPro.Components.ContentController();
                DDTemplate.DataSource = tempContr.GetTemplateViewNo(TemplateTypes.Details, Convert.ToInt32(hdnFieldSetId.Value));
                DDTemplate.DataTextField = "TemplateName";
                DDTemplate.DataBind();

                // Convert.ToInt16 throws OverflowException for field set ids above 32767, although
                // DDTemplate above uses Convert.ToInt32.
                DDSelectArticle.DataSource = ca.GetArticlesDel(Convert.ToInt16(hdnFieldSetId.Value));
                DDSelectArticle.DataTextField = "Url";
                DDSelectArticle.DataBind();

                pnlStepShow.Visible = true;
                selectTemplatelbl.Visible = DDTemplate.Visible = BSelectTemplate.Visible = true;
                BFinish.Visible = SelectArticlelbl.Visible = DDSelectArticle.Visible = false;
                TreeOnelbl.Visible = TreeAlllbl.Visible = SelectSamePage.Visible = OtherPage.Visible = SamePage.Visible = DDTemplateList.Visible = SelectTempListlbl.Visible = false;
                SelectTabID.Visible = TabID.Visible = false;
            }
        }

        /// <summary>
        /// Leaves the wizard for the module's ImportData control.
        /// </summary>
        protected void FPImport_Click(object sender, EventArgs e)
        {
            string url = Globals.NavigateURL("ImportData", "mid=" + ModuleId);
            Response.Redirect(url);
        }

        /// <summary>
        /// Skips straight to DisplayOptions without a field set id, keeping the firstpage flag.
        /// </summary>
        protected void BDisplaySetttings_Click(object sender, EventArgs e)
        {
            base.Response.Redirect(Globals.NavigateURL("DisplayOptions", "mid=" + this.ModuleId + "&firstpage=true"));
        }

        /// <summary>
        /// Returns to the module's page without saving anything further.
        /// </summary>
        protected void btnCancel_Click(object sender, EventArgs e)
        {
            Response.Redirect(Globals.NavigateURL());
        }
    }
}
