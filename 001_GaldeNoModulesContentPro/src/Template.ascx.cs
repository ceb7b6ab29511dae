/*
 * Manages the module's display templates: it lists them, adds new ones and edits or deletes
 * existing ones, moving between three panels (the list, the add form and the design editor) by
 * toggling their Visible flags. Each template lives both as a database record, through
 * TemplatesController, and as a .cshtml file in the ContentProTemplates folder under the portal
 * home directory. The row-command handler stores the chosen template ID in the H_ID hidden field,
 * and the edit, delete and save handlers read it back from there, so that handler has to run
 * before them. Location is a static field, so every request in the application domain shares it,
 * and the file helpers reassign it each time they run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.UI;
using System.Text;
using System.Web.UI.WebControls;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Common;
using galdeno.Modules.ContentPro.Components;
using System.Data;
using System.IO;
using DotNetNuke.Entities.Users;
using DotNetNuke.UI;
using System.Text.RegularExpressions;
using DotNetNuke.Web.Client.ClientResourceManagement;


namespace galdeno.Modules.ContentPro
{
    /// <summary>
    /// Lists, creates, edits and deletes the display templates
    /// </summary>
    public partial class Template : ContentProModuleBase
    {
        // declarations
        #region Declarations
        public static string Location = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath.ToString();
        /// <summary>
        /// Relative folder name appended to the portal home directory. Page_Load and
        /// getPath join it to Location, so Location has to end in a separator for
        /// the joined path to land inside the home directory.
        /// </summary>
        public const string Folder = "ContentProTemplates/";
        #endregion

        #region Page load

        /// <summary>
        /// On the first request this registers the client resources, localizes headers and labels,
        /// makes sure the template folder exists and binds the template grid and the field-set
        /// filter.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {

            // On postbacks the controls keep their text, data and visibility from view state, so
            // this setup runs only once.
            if (!IsPostBack)
            {
                // Stylesheets and scripts for Bootstrap, the tooltip plugin and the CodeMirror
                // editor are all registered against the parent page.
                ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "admin.css");
                ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/bootstrap/css/bootstrap.min.css");
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/bootstrap/js/bootstrap.min.js");
                // Tooltip
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/tooltipster/js/tooltipster.bundle.min.js");
                ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/tooltipster/css/tooltipster.bundle.min.css");
                ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/tooltipster/css/plugins/tooltipster/sideTip/themes/tooltipster-sideTip-light.min.css");
                // Code Mirror
                ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/codemirror/codemirror.css");
                // The CodeMirror core comes before the addon and mode scripts, which build on it;
                // the htmlembedded mode builds on the multiplex addon and the htmlmixed mode
                // registered above it.
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/codemirror/codemirror.js");
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/codemirror/addon/selection/selection-pointer.js");
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/codemirror/mode/xml/xml.js");
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/codemirror/mode/javascript/javascript.js");
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/codemirror/mode/css/css.js");
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/codemirror/mode/htmlmixed/htmlmixed.js");
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/codemirror/addon/mode/multiplex.js");
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/codemirror/mode/htmlembedded/htmlembedded.js");
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "scripts/tooltip-init.js");

                // Add Headings
                foreach (DataControlField Column in DGTemplates.Columns)
                {
                    // The header text set in markup serves as the resource key, so a column headed
                    // "Name" shows the string stored under "Name.Header".
                    Column.HeaderText = Localization.GetString(Column.HeaderText + ".Header", LocalResourceFile);
                }

                // Add Headings
                foreach (DataControlField Column in DGContent.Columns)
                {
                    Column.HeaderText = Localization.GetString(Column.HeaderText + ".Header", LocalResourceFile);
                }

                // Add Headings
                foreach (DataControlField Column in DGItemRazor.Columns)
                {
                    Column.HeaderText = Localization.GetString(Column.HeaderText + ".Header", LocalResourceFile);
                }

                // CreateDirectory raises no error when the folder already exists, so running it on
                // every first load is harmless.
                Directory.CreateDirectory(Location + Folder);
                // Set text
                TemplateHeadlbl.Text = Localization.GetString("TemplateHeadlbl", LocalResourceFile);
                BAddTemplate.Text = Localization.GetString("BAddTemplate", LocalResourceFile);

                AddTemplatesHeadlbl.Text = Localization.GetString("AddTemplatesHeadlbl", LocalResourceFile);

                DesignTemplatesHeadlbl.Text = Localization.GetString("DesignTemplatesHeadlbl", LocalResourceFile);

                HelpTemplatesHeadlbl.Text = Localization.GetString("HelpTemplatesHeadlbl", LocalResourceFile);
                Itemlbl.Text = Localization.GetString("Itemlbl", LocalResourceFile);
                Modellbl.Text = Localization.GetString("Modellbl", LocalResourceFile);
                BReturnAddTemplate.Text = Localization.GetString("BReturnAddTemplate", LocalResourceFile);
                FilterFSetlbl.Text = Localization.GetString("FilterFSetlbl", LocalResourceFile);

                // Show Step One default
                pnlStepOne.Visible = true;
                Settings ["FirstTime"] = "True";
                // Load grid data
                TemplatesController objTemplatesController = new TemplatesController ();
                // The first load shows every template, which matches the "all templates" entry
                // placed at index 0 of the filter.
                DGTemplates.DataSource = objTemplatesController.GetTemplateFSet();
                DGTemplates.DataBind();

                //Bind the Drop down list
                FieldSetController objFieldSetController = new FieldSetController();
                DDFilterFSet.DataSource = objFieldSetController.GetFieldSet();
                DDFilterFSet.DataTextField = "FieldSetName";
                DDFilterFSet.DataValueField = "FieldSetID";
                DDFilterFSet.DataBind();
                // The "0" entry at index 0 means no filter; LoadStepOne tests SelectedIndex > 0
                // and DDFilterFSet_SelectedIndexChanged tests for the value "0".
                DDFilterFSet.Items.Insert(0, new ListItem(Localization.GetString("AllTemplates", LocalResourceFile), "0"));

                // Hide Templates
                pnlStepAddTemplate.Visible = pnlStepDesignTemplate.Visible = false;
            }


        }
        #endregion

        // show step one / return
        protected void BRAddTemplate_Click(object sender, EventArgs e)
        {
            // Show Step One
            pnlStepOne.Visible = true;
            pnlStepAddTemplate.Visible = false;

            // Rebinding honours the current filter selection, so the list looks as it did before
            // the add step opened.
            LoadStepOne();
        }

        // save databound gridview command
        protected void DGTemplates_ItemCommand(object source, GridViewCommandEventArgs e)
        {
            // The command argument is read as the row's index; int.Parse throws if it isn't
            // numeric.
            int index = int.Parse(e.CommandArgument.ToString());
            // The grid's data key for that row is the template ID, and the cast requires the key
            // value to be an int.
            int TemplateID = (int)DGTemplates.DataKeys[index].Value;
            // The hidden field carries the ID across postbacks to the edit, delete and save
            // handlers.
            H_ID.Value = Convert.ToString(TemplateID);
        }

        // edit databound gridview command
        protected void DGTemplates_EditCommand(object source, GridViewEditEventArgs e)
        {
            // Show design step
            pnlStepDesignTemplate.Visible = true;
            pnlStepOne.Visible = false;

            // LoadStepDesignTemplate loads the template named by H_ID, which the row command set
            // earlier in the same postback.
            LoadStepDesignTemplate();

            Utilities.FirstTime(TabModuleId);
        }

        // delete databound gridview command
        protected void DGTemplates_DeleteCommand(object source, GridViewDeleteEventArgs e)
        {
            // Convert.ToInt32 throws a FormatException if H_ID is still empty, as it is when no
            // row command has run.
            int intTemplateID = Convert.ToInt32(H_ID.Value); // for Add and Edit

            TemplatesController objTemplatesController = new TemplatesController ();
            // The record is fetched before it is deleted because its name is needed afterwards to
            // find the file.
            Templates objTemplate = objTemplatesController.GetTemplate(Convert.ToInt32(H_ID.Value));
            String path = getPath(objTemplate.TemplateName);
            // perform the update
            objTemplatesController.DeleteTemplate(intTemplateID);
            Utilities.FirstTime(TabModuleId);
            // The folder check stops a name with ".." from deleting outside the home directory.
            if (IsInFolder(path, Location))
            {
                File.Delete(path);
            }

            // Show Step One
            pnlStepOne.Visible = true;
            // Rebinding removes the deleted row from the list.
            LoadStepOne();
        }


        #region Add Template
        // Load add template step
        protected void BAddTemplate_Click(object sender, EventArgs e)
        {
            // Show Step Two.
            pnlStepOne.Visible = false;
            pnlStepAddTemplate.Visible = true;

            // The field-set list is bound again on each visit, which resets its selection to the
            // placeholder.
            LoadStepAddTemplate();
        }

        // ========================== Start - Load Step One ============================
        protected void LoadStepOne()
        {
            TemplatesController objTemplatesController = new TemplatesController();

            // Index 0 is the "all templates" entry; any other entry filters by its field-set ID,
            // so picking ID 5 calls GetTemplateFSetName(5, false).
            if (DDFilterFSet.SelectedIndex > 0) 
            {
                DGTemplates.DataSource = objTemplatesController.GetTemplateFSetName(Convert.ToInt32(DDFilterFSet.SelectedValue), false);
            }
            else
            {
                DGTemplates.DataSource = objTemplatesController.GetTemplateFSet();
            }
            DGTemplates.DataBind();
        }

        // ========================== End - Load Step One ============================

        // ========================== On Load & Return Show time ===========================
        protected void LoadStepAddTemplate()
        {
            // showtime
            AddTName.Text = Localization.GetString("AddTName", LocalResourceFile);           
            // Labels are localized here rather than in Page_Load, so each visit to the add step
            // sets them again.
            AddTFieldSet.Text = Localization.GetString("AddTFieldSet", LocalResourceFile);
            BAddTemplates.Text = Localization.GetString("BAddTemplates", LocalResourceFile);
            BRAddTemplate.Text = Localization.GetString("Return", LocalResourceFile);
            FieldSetController objFieldSetController = new FieldSetController();

            DDAddTFieldSet.DataSource = objFieldSetController.GetFieldSet();
            DDAddTFieldSet.DataTextField = "FieldSetName";
            DDAddTFieldSet.DataValueField = "FieldSetID";
            DDAddTFieldSet.DataBind();
            // The placeholder's value is "0", and BAddTemplates_Click stores that as the
            // FieldSetID when no field set is chosen.
            DDAddTFieldSet.Items.Insert(0, new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0"));
        }
        // ========================== End - On Load & Return Show time ===========================

        protected void BAddTemplates_Click(object sender, EventArgs e)
        {
            // FName names the starter file for the chosen type; if it stays empty, the new
            // template file starts with no content.
            string FName = "";
            string contents = "";
            TemplatesController objTemplatesController = new TemplatesController();
            Templates objTemplates = new Templates();
            FieldSetController objFieldSet = new FieldSetController();
            // Store Path.
            var editor = (DotNetNuke.UI.UserControls.TextEditor)this.FindControl("txtContentTemplate");
            objTemplates.FieldSetID = Convert.ToInt32(DDAddTFieldSet.SelectedValue);
            objTemplates.TemplateName = txtAddTName.Text;
            // The database copy starts empty while the file gets the starter markup;
            // BEditTemplate_Click later writes the edited text to both.
            objTemplates.TemplateContent = "";
            objTemplates.CreatedByUser = UserInfo.UserID;
            objTemplates.LastModifiedByUser = UserInfo.UserID;
            objTemplates.CreatedDT = DateTime.Now;
            objTemplates.LastModifiedDT = DateTime.Now;

            // The type value picks both the template type and its starter file: for example, "2"
            // gives TemplateTypes.List and DefaultList.txt. A value outside "1" to "4" leaves the
            // type unset and FName empty.
            switch (ddlTemplateType.SelectedValue)
            {
                case "1": // Article
                    objTemplates.TemplateTypeID = TemplateTypes.Details;
                    FName = "Article.txt";
                    objTemplates.FieldSetID = Convert.ToInt32(DDAddTFieldSet.SelectedValue);
                    break;
                case "2": // List
                    objTemplates.TemplateTypeID = TemplateTypes.List;
                    FName = "DefaultList.txt";
                    objTemplates.FieldSetID = Convert.ToInt32(DDAddTFieldSet.SelectedValue);
                    break;
                case "3": // CatTag
                    objTemplates.TemplateTypeID = TemplateTypes.CatTag;
                    objTemplates.FieldSetID = Convert.ToInt32(DDAddTFieldSet.SelectedValue);
                    objTemplates.TemplateName = txtAddTName.Text;
                    FName = "DefaultCatTag.txt";
                    break;
                case "4": // Archive list
                    objTemplates.TemplateTypeID = TemplateTypes.Archive;
                    objTemplates.FieldSetID = Convert.ToInt32(DDAddTFieldSet.SelectedValue);
                    objTemplates.TemplateName = txtAddTName.Text;
                    FName = "DefaultArchiveList.txt";
                    break;
            }

            if (FName != "")
            {
                // File.OpenText throws if the starter file is missing, and that happens before any
                // file or record is written.
                StreamReader objReader = File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\"+FName);
                contents = objReader.ReadToEnd();
                objReader.Close();
            }

            // The file is written before the record, and CreateTemplateFile throws
            // ArgumentException for a name that resolves outside the folder, so then no record is
            // created. If a file of that name already exists, it keeps its old content.
            CreateTemplateFile(txtAddTName.Text, contents);

            // perform update
            objTemplatesController.CreateTemplate(objTemplates);

            // Show Step One
            pnlStepOne.Visible = true;
            pnlStepAddTemplate.Visible = false;

            //Reset to Empty
            txtAddTName.Text = "";
            // The form is cleared so that the next visit to the add step starts blank.
            ddlTemplateType.SelectedIndex = 0;
            DDAddTFieldSet.SelectedIndex = 0;
            LoadStepOne();

            Utilities.FirstTime(TabModuleId);
        }
        #endregion

        #region RIdSpace
        /// <summary>
        /// Removes spaces only, so "My Template" becomes "MyTemplate"; other characters are left as
        /// they are.
        /// </summary>
        protected string RS(string d)
        {
            return d = d.Replace(" ", "");
        }
        #endregion

        #region Design Template
        // Load design template step
        protected void LoadStepDesignTemplate()
        {
            // Get Templates
            TemplatesController objTemplatesController = new TemplatesController();
            // The template to show is the one whose ID the row command put in H_ID.
            Templates objTemplate = objTemplatesController.GetTemplate(Convert.ToInt32(H_ID.Value));

            // Both grids' visibility is first set for the article case; the branch below hides
            // them again for the other template types.
            DGContent.Visible = Modellbl.Visible = true;
            textarea.Visible = true;
            // the bits
            BEditTemplate.Text = Localization.GetString("BEditTemplates", LocalResourceFile);
            BREditTemplate.Text = Localization.GetString("Return", LocalResourceFile);
            HelpTemplateh2.InnerText = Localization.GetString("HelpTemplate", LocalResourceFile);

            HelpTemplateNamelbl.Text = Localization.GetString("HelpTemplateName", LocalResourceFile);
            HelpTemplateLocationlbl.Text = Localization.GetString("HelpTemplateLocation", LocalResourceFile);
            Urllbl.Text = Localization.GetString("Urllbl", LocalResourceFile);
            UrlExplain.Text = Localization.GetString("UrlExplain", LocalResourceFile);
            Helplbl.Text = Localization.GetString("Helplbl", LocalResourceFile);
            // The virtual folder, for MapPath; the shared Location keeps the physical path.
            string pathName = PortalController.GetCurrentPortalSettings().HomeDirectory + Folder;
            // The help label shows the template's virtual path, not its physical one.
            HelpCTemplateLocationlbl.Text = pathName + Utilities.getPath(objTemplate.TemplateName);
            HelpCTemplatelbl.Text = objTemplate.TemplateName;
            string templateFile = Server.MapPath(pathName + Utilities.getPath(objTemplate.TemplateName));
            // MapPath resolves any ".." in the name, and the check rejects a file that lands
            // outside the templates folder before anything is read.
            if (!IsInFolder(templateFile, Server.MapPath(pathName)))
            {
                throw new ArgumentException("Invalid template name.", "name");
            }
            // File.OpenText throws FileNotFoundException if the template's file has been removed
            // from disk.
            StreamReader objReader = File.OpenText(templateFile);
            string contents = objReader.ReadToEnd();
            objReader.Close();

            textarea.Text = contents;


            // Fields
            FieldsController objFieldsController = new FieldsController();
            FieldSetController objFieldSetController = new FieldSetController();

            // Each row pairs a snippet to paste (Content) with its display name (FieldName); the
            // table feeds either DGContent or DGItemRazor.
            DataTable dtValues = new DataTable();
            dtValues.Columns.Add(new DataColumn("Content"));
            dtValues.Columns.Add(new DataColumn("FieldName"));

            // The same array is reused for every row, because Rows.Add copies its values into a
            // new row.
            object [] objValues = { "", "" };

            // Article (Details) templates list their fields in DGContent; every other type lists
            // Razor snippets in DGItemRazor, chosen by the field set's type.
            if (objTemplate.TemplateTypeID != TemplateTypes.Details) // is not article
            {
                // CatTAg and List
                DGContent.Visible = Modellbl.Visible = false;
                // Type 3 gets two fixed snippets; each condition here fetches the field set again.
                if (objFieldSetController.GetFieldSetByID(objTemplate.FieldSetID).FSetTypeID == 3) // Catarchive
                {
                    StreamReader objReader2 = File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\DefaultArchive.txt");
                    string defText = objReader2.ReadToEnd();
                    objReader2.Close();

                    // Encoding the text and then turning newlines into <br/> shows the starter
                    // markup as readable text, so "<div>\n@Item" becomes "&lt;div&gt;<br/>@Item".
                    TemplateDefault2.Text = (Server.HtmlEncode(defText)).Replace("\n", "<br/>");

                    objValues[0] = "@Item.Content.ContentList";
                    objValues[1] = "ContentList";
                    dtValues.Rows.Add(objValues);
                    dtValues.AcceptChanges();

                    objValues[0] = "@Item.Content.Url";
                    objValues[1] = "Url";
                    dtValues.Rows.Add(objValues);
                    dtValues.AcceptChanges();


                    DGItemRazor.DataSource = dtValues;
                    DGItemRazor.DataBind();
                }
                else if (objFieldSetController.GetFieldSetByID(objTemplate.FieldSetID).FSetTypeID == 2) // CatTag
                {
                    StreamReader objReader2 = File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\DefaultCatTag.txt");
                    string defText = objReader2.ReadToEnd();
                    objReader2.Close();

                    TemplateDefault2.Text = (Server.HtmlEncode(defText)).Replace("\n", "<br/>");

                    objValues[0] = "@Item.Content.CatID";
                    objValues[1] = "Category ID";
                    dtValues.Rows.Add(objValues);
                    dtValues.AcceptChanges();

                    objValues[0] = "@Item.Content.CatName";
                    objValues[1] = "Category Name";
                    dtValues.Rows.Add(objValues);
                    dtValues.AcceptChanges();


                    DGItemRazor.DataSource = dtValues;
                    DGItemRazor.DataBind();
                }
                else // list
                {
                    // Any other field-set type is treated as a list, and this branch makes the
                    // item grid and its label visible.
                    DGItemRazor.Visible = Itemlbl.Visible = true;
                    //Show Default Template
                    StreamReader objReader2 = File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\DefaultList.txt");
                    string defText = objReader2.ReadToEnd();
                    objReader2.Close();

                    TemplateDefault2.Text = (Server.HtmlEncode(defText)).Replace("\n", "<br/>");

                    // There is one row per field of the field set, then four built-in names;
                    // fields "Summary" and "Image" give six rows: Summary, Image, Title, Url,
                    // StartDate and EndDate.
                    foreach (var obj in objFieldsController.GetFields(objTemplate.FieldSetID))
                    {
                        objValues[0] = obj.FieldName;
                        objValues[1] = obj.FieldName;
                        dtValues.Rows.Add(objValues);
                        dtValues.AcceptChanges();
                    }
                    String[] FieldNames = { "Title", "Url", "StartDate", "EndDate" };
                    // The bound 0 to 3 covers exactly the four entries of FieldNames.
                    for (int i = 0; i <= 3; i++)
                    {
                        objValues[0] = FieldNames[i];
                        objValues[1] = FieldNames[i];
                        dtValues.Rows.Add(objValues);
                        dtValues.AcceptChanges();
                    }


                    DGItemRazor.DataSource = dtValues;
                    DGItemRazor.DataBind();
                }
            }
            else
            {
                // Article
                DGItemRazor.Visible = Itemlbl.Visible = false;
                // Article templates show Default.txt as their example.
                StreamReader objReader2 = File.OpenText(Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\Default.txt");
                string defText = objReader2.ReadToEnd();
                objReader2.Close();

                // default article field set
                foreach (var obj in objFieldsController.GetFields(objTemplate.FieldSetID))
                {
                    objValues[0] = obj.FieldName;
                    objValues[1] = obj.FieldName;
                    dtValues.Rows.Add(objValues);
                    dtValues.AcceptChanges();
                }

                String[] FieldNames = { "Title", "Url", "StartDate", "EndDate" };
                for (int i = 0; i <= 3; i++)
                {
                    objValues[0] = FieldNames[i];
                    objValues[1] = FieldNames[i];
                    dtValues.Rows.Add(objValues);
                    dtValues.AcceptChanges();
                }


                DGContent.DataSource = dtValues;
                DGContent.DataBind();

                TemplateDefault2.Text = (Server.HtmlEncode(defText)).Replace("\n", "<br/>");
            }
        }

        // save the edited template
        protected void BEditTemplate_Click(object sender, EventArgs e)
        {
            // The editor text becomes both the file content and the database content.
            string TempCont = "";

            TempCont = textarea.Text;
            // update text

            TemplatesController objTemplatesController = new TemplatesController();
            Templates objTemplates = new Templates();
            // H_ID still holds the ID from the row command, because the hidden field survives the
            // postbacks in between.
            Templates tempTemplates = objTemplatesController.GetTemplate(Convert.ToInt32(H_ID.Value));
            // Store Path.
            var editor = (DotNetNuke.UI.UserControls.TextEditor)this.FindControl("txtContentTemplate");

            // objTemplates now refers to the loaded record, so the update keeps every field except
            // the ones set below.
            objTemplates = tempTemplates;

            objTemplates.LastModifiedByUser = UserInfo.UserID;
            objTemplates.LastModifiedDT = DateTime.Now;
            // The file is written before the record; if the name fails the folder check,
            // ArgumentException stops the handler before the database update.
            EditTemplateFile(tempTemplates.TemplateName, TempCont);
            objTemplates.TemplateContent = TempCont;

            // perform update
            objTemplatesController.UpdateTemplate(objTemplates);

            // Show Step One
            pnlStepOne.Visible = true;
            pnlStepDesignTemplate.Visible = false;
            LoadStepOne();
        }

        // Get Default Created so won't lose bits
        public string getPath(string name)
        {
            // The file CreateTemplateFile wrote: name in its "_Name.cshtml" form in the templates folder.
            Location = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath.ToString();
            // Location is read again from the current portal settings before the path is built, so
            // the path uses this request's portal home directory.
            string pathName = Location + Folder + Utilities.getPath(name);
            return pathName;
        }

        //Create a Default Template File
        public static string CreateTemplateFile(string name, string contents)
        {            
            // The name is normalised to "_Name.cshtml". LoadStepDesignTemplate later reads the
            // same form through Utilities.getPath, so this must stay in step with it. For example,
            // "News" becomes "_News.cshtml".
            if (!name.StartsWith("_"))
            {
                // A name that already has the form, such as "_News.cshtml", is left as it is,
                // while "News.txt" becomes "_News.txt.cshtml" because its extension is not
                // .cshtml.
                name = "_" + name;
            }
            if (System.IO.Path.GetExtension(name) != ".cshtml")
            {
                name = name + ".cshtml";
            }

            // The pattern strips ? : / * " < > and |, so "a:b" gives "_ab.cshtml". The result is
            // only the return value; pathName below is built from name.
            string cleanName = Regex.Replace(name, @"[?:\/*""<>|]", "");
            // This assigns the shared static Location field, which every request in the
            // application domain sees: the physical home directory path.
            Location = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath.ToString();
            // The folder name and its backslash are written out here instead of using Folder, and
            // the check below uses the same folder string.
            string pathName = Location + "ContentProTemplates\\" + name;            
            // A name such as "..\x" resolves above the folder and is rejected before the disk is
            // touched.
            if (!IsInFolder(pathName, Location + "ContentProTemplates\\"))
            {
                throw new ArgumentException("Invalid template name.", "name");
            }

            // ceate file

            if (!File.Exists(pathName))
            {
                // The file is written only if it does not exist yet; an existing file keeps its
                // content, and the cleaned name is still returned.
                var Stream = new StreamWriter(File.Create(pathName));
                Stream.Write(contents);
                Stream.Flush();
                Stream.Close();
            }


            return cleanName;
        }

        /// <summary>
        /// Uses the same name normalisation and folder check as CreateTemplateFile, but always
        /// writes the content, because File.Create truncates a file that already exists.
        /// </summary>
        public static string EditTemplateFile(string name,string contents)
        {
            if (!name.StartsWith("_"))
            {
                name = "_" + name;
            }
            if (System.IO.Path.GetExtension(name) != ".cshtml")
            {
                name = name + ".cshtml";
            }

            string cleanName = Regex.Replace(name, @"[?:\/*""<>|]", "");
            Location = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath.ToString();
            string pathName = Location + "ContentProTemplates\\" + name;
            if (!IsInFolder(pathName, Location + "ContentProTemplates\\"))
            {
                throw new ArgumentException("Invalid template name.", "name");
            }

           

            // ceate file

            if (!File.Exists(pathName))
            {
                var Stream = new StreamWriter(File.Create(pathName));
                Stream.Write(contents);
                Stream.Flush();
                Stream.Close();
            }
            else
            {
                // Either branch leaves the file holding exactly contents.
                StreamWriter Stream = new StreamWriter(File.Create(pathName));
                Stream.Write(contents);
                Stream.Flush();
                Stream.Close();

            }


            return cleanName;
        }

        // Whether the path resolves to a location within the folder
        private static bool IsInFolder(string path, string folder)
        {
            // GetFullPath resolves ".." segments, so "C:\A\T\..\x.cshtml" becomes "C:\A\x.cshtml"
            // and fails the check against "C:\A\T".
            string fullPath = System.IO.Path.GetFullPath(path);
            string root = System.IO.Path.GetFullPath(folder);
            if (!root.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
            {
                // The trailing separator makes the prefix test match a whole folder name, so
                // "C:\A\T\" does not match a file in "C:\A\TOld".
                root += System.IO.Path.DirectorySeparatorChar;
            }
            // The comparison ignores case, as Windows paths do.
            return fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }
        #endregion       

        #region Return Hide Template
        // Return to Step One from designtemplate
        protected void BREditTemplate_Click(object sender, EventArgs e)
        {
            // Show Step One
            pnlStepOne.Visible = true;
            pnlStepDesignTemplate.Visible = false;
            // Rebinding the list shows any changes saved in the design step.
            LoadStepOne();
        }

        // Return to the page from the template list
        protected void BReturnAddTemplate_Click(object sender, EventArgs e)
        {
            // Reload the page
            Response.Redirect(Globals.NavigateURL(TabId));
        }
        #endregion


        /// <summary>
        /// Rebinds the grid for the chosen field set, or all templates for "0", as soon as the
        /// filter changes.
        /// </summary>
        protected void DDFilterFSet_SelectedIndexChanged(object sender, EventArgs e)
        {
            TemplatesController objTemplatesController = new TemplatesController();
            DGTemplates.DataSource = null;
            if (DDFilterFSet.SelectedValue != "0")
            {

                // Convert.ToInt16 throws OverflowException for an ID above 32767, while
                // LoadStepOne converts the same value with Convert.ToInt32.
                DGTemplates.DataSource = objTemplatesController.GetTemplateFSetName(Convert.ToInt16(DDFilterFSet.SelectedValue), false);
            }
            else
            {
                DGTemplates.DataSource = objTemplatesController.GetTemplateFSet();
            }
            DGTemplates.DataBind();
        }

        protected void ddlTemplateType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Show Step Two.
            pnlStepOne.Visible = false;
            // Keeps the add form on screen when a change of template type posts back.
            pnlStepAddTemplate.Visible = true;
        }
    }
}
