/*
 * Builds the add/edit form for one content item in a DotNetNuke module, with one input control per
 * field of the item's field set, then saves the posted values back. Page_Init picks the mode from
 * the query string: no "fieldsetid" means edit of the item in "id", any "fieldsetid" (even empty)
 * means add. createcontrolsAdd fills the PHArticle placeholder with a label, an input and maybe a
 * validator per field, and in edit mode loads stored values into them. BAddArt_Click walks
 * PHArticle's controls in that same order to gather values by position, and createxml pairs them
 * with the field list by index. The save then creates or updates the item, keeps a capped version
 * history on update, rewrites its category, tag and social-role links, and redirects. Hidden
 * fields such as H_FSet, AddEdit and hdnSortOrder carry state across the postback.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Linq;
using System.Xml;
using System.IO;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.UI.UserControls;
using DotNetNuke.Security.Roles;
using DotNetNuke.Security.Roles.Internal;
using DotNetNuke.Web.Client.ClientResourceManagement;
using System.Collections.Generic;
using DotNetNuke.Web.UI.WebControls;
using DotNetNuke.Services.Exceptions;
using galdeno.Modules.ContentPro.Components;
using System.Xml.Linq;
using System.Web.UI.WebControls.Expressions;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Services.Localization;
using Version = galdeno.Modules.ContentPro.Components.Version;

namespace galdeno.Modules.ContentPro
{
    public partial class AddContent : ContentProModuleBase
    {

        #region Page Events
        /// <summary>
        /// Dynamic field controls are built here rather than in Page_Load because ASP.NET restores
        /// view state and posted values only for controls that exist by the end of Init. Without
        /// this, BAddArt_Click would find the fields empty or missing. This method runs on every
        /// request, postbacks included, so the form is rebuilt identically before the click handler
        /// reads it.
        /// </summary>
        protected void Page_Init(object sender, EventArgs e)
        {
            //CSS and Scripts
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, this.ControlPath + "includes/bootstrap/css/bootstrap.min.css");
            // All paths are relative to ControlPath, so the includes and Scripts folders must sit
            // beside this control.
            ClientResourceManager.RegisterScript(this.Parent.Page, this.ControlPath + "includes/bootstrap/js/bootstrap.min.js");
            ClientResourceManager.RegisterScript(this.Parent.Page, this.ControlPath + "includes/DateTimePicker/jquery.datetimepicker.full.js");
            ClientResourceManager.RegisterScript(this.Parent.Page, this.ControlPath + "Scripts/moment.js");
            
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, this.ControlPath + "admin.css");
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, this.ControlPath + "includes/switchery/switchery.css");
            ClientResourceManager.RegisterScript(this.Parent.Page, this.ControlPath + "includes/switchery/switchery.js");
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, this.ControlPath + "includes/chosen/chosen.css");
            ClientResourceManager.RegisterScript(this.Parent.Page, this.ControlPath + "includes/chosen/chosen.jquery.js");
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, this.ControlPath + "includes/DateTimePicker/jquery.datetimepicker.min.css");
            ClientResourceManager.RegisterScript(this.Parent.Page, this.ControlPath + "includes/tooltipster/js/tooltipster.bundle.min.js");
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, this.ControlPath + "includes/tooltipster/css/tooltipster.bundle.min.css");
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, this.ControlPath + "includes/tooltipster/css/plugins/tooltipster/sideTip/themes/tooltipster-sideTip-light.min.css");
            ClientResourceManager.RegisterScript(this.Parent.Page, this.ControlPath + "scripts/tooltip-init.js");


            //Localization
            Titlelbl.Text = Localization.GetString("Titlelbl", this.LocalResourceFile);
            // Each label is looked up under its own name in the control's resource file, except
            // CActiveLabel, which uses the key "CActive". AddArtHeadlbl is set later, per mode.
            Catlbl.Text = Localization.GetString("Catlbl", this.LocalResourceFile);
            SocialGlbl.Text = Localization.GetString("SocialGlbl", this.LocalResourceFile);
            urllbl.Text = Localization.GetString("urllbl", this.LocalResourceFile);
            startdtlbl.Text = Localization.GetString("startdtlbl", this.LocalResourceFile);
            enddtlbl.Text = Localization.GetString("enddtlbl", this.LocalResourceFile);
            CActiveLabel.Text = Localization.GetString("CActive", this.LocalResourceFile);
            BAddArt.Text = Localization.GetString("BAddArt", this.LocalResourceFile);
            BRAddArticle.Text = Localization.GetString("BRAddArticle", this.LocalResourceFile);
            this.taglbl.Text = Localization.GetString("taglbl", this.LocalResourceFile);
            this.lblMetadataDescription.Text = Localization.GetString("lblMetadataDescription", this.LocalResourceFile);
            this.lblMetadataKeywords.Text = Localization.GetString("lblMetadataKeywords", this.LocalResourceFile);
            this.lblMetadataTitle.Text = Localization.GetString("lblMetadataTitle", this.LocalResourceFile);


            // hdnType keeps the incoming "type" value so both redirects can pass it back to the
            // FirstPage view.
            hdnType.Value = Request["type"];
            // Every tag is listed with its CatID as the item value. This has to happen before the
            // edit branch, because that branch selects tags by value.
            CategoriesController tagController = new CategoriesController();
            //Render the tags
            foreach (Categories c in tagController.GetTags())
            {
                this.DDtags.Items.Add(new ListItem(c.CatName, c.CatID.ToString()));
            }
            // Mode is decided by whether the "fieldsetid" key is present at all. For example,
            // "?fieldsetid=" still means add mode, with an empty field set.
            if (Request["fieldsetid"] == null)
            {
                //EDIT MODE
                int articleId;

                // A missing or non-numeric id returns from the whole of Page_Init. No fields,
                // trees, dates or date format are set up in that case.
                if (!int.TryParse(Request["id"], out articleId))
                    return;

                AddArtHeadlbl.Text = Localization.GetString("EditArtHeadlbl", this.LocalResourceFile);
                // H_FSet briefly holds the item ID. createcontrolsAdd then overwrites it with the
                // item's stored field set ID. For example, id 42 in field set 3 leaves H_FSet as
                // "3", which is what the save reads.
                H_FSet.Value = articleId.ToString();
                AddEdit.Value = "Edit";
                ContentId.Value = articleId.ToString();
                // In edit mode the field controls are built from the stored item and filled with
                // its saved values.
                createcontrolsAdd(Convert.ToInt32(articleId), true);

                ContentCategoriesController ccc = new ContentCategoriesController();
                CategoriesController cc = new CategoriesController();
                // Tags and categories share the content-category link rows. A link is treated as a
                // tag only if GetTagByID still finds it, so links to non-tag categories are not
                // selected in the list.
                var cate = ccc.GetContentCategory(Convert.ToInt32(ContentId.Value));
                //only rende the tags that are still stored in the tags folder
                foreach (ContentCategories ci in cate)
                {
                    var tag = cc.GetTagByID(ci.CatID);
                    if (tag != null)
                    {
                        // Selects the list item whose value equals the linked CatID, found through
                        // FindByValue and then its index.
                        DDtags.Items[DDtags.Items.IndexOf(DDtags.Items.FindByValue((ci.CatID).ToString()))].Selected = true;
                    }                    
                }
            }
            else
            {
                AddEdit.Value = "Add";
                //ADD MODE
                AddArtHeadlbl.Text = Localization.GetString("AddArtHeadlbl", this.LocalResourceFile);
                // In add mode H_FSet takes the field set from the query string. If that value is
                // empty, it falls back to the field set of the template used by this module's
                // view.
                H_FSet.Value = Request["fieldsetid"];
                if (H_FSet.Value == "")
                {
                    ViewController vc = new ViewController();
                    TemplatesController tc = new TemplatesController();
                    Views v = new Views();
                    // When the module has no view, H_FSet stays empty and createcontrolsAdd
                    // receives that empty value.
                    v = vc.GetViewModule(this.ModuleId);
                    if (v != null)
                    {
                        Templates template = tc.GetTemplate(v.TemplateID);
                        H_FSet.Value = template.FieldSetID.ToString();
                    }

                }

                createcontrolsAdd(0, false);
                // New items start out active.
                CActiveAdd.Checked = true;
            }

            this.pnlStepOne.Visible = true;

            // fSet stays 0 in add mode. In edit mode it becomes the item's field set and is stored
            // in MyGlobals.FSet below.
            int fSet = 0;
            if (Request["fieldsetid"] == null)
            {
                H_ModuleID.Value = this.ModuleId.ToString();

                ContentController dc = new ContentController();
                // Reloads the item by the "id" query value to fill the metadata, title and date
                // boxes.
                ContentData dr = dc.GetArticlesID(Convert.ToInt32(Request["id"]));

                //Metadata
                this.txtMetadataTitle.Text = dr.MetaTitle;
                this.txtMetadataDescription.Text = dr.MetaDescription;
                this.txtMetadataKeywords.Text = dr.MetaKeywords;
                this.txtRedirectURL.Text = dr.RedirectURL;
                this.txtCanonicalURL.Text = dr.CanonicalURL;

                fSet = dr.FieldSetID;
                Titletxt.Text = dr.Title;
                DateTime sDate;
                DateTime? a;

                // sDate and eDate fall back to today only so they have a value. The nullable
                // copies decide whether a box is written, so a null stored date leaves its box
                // empty.
                if (dr.StartDT == null)
                {
                    sDate = DateTime.Today;
                    a = null;
                }
                else
                {
                    sDate = Convert.ToDateTime(dr.StartDT);
                    a = Convert.ToDateTime(dr.StartDT);
                }

                DateTime eDate;
                DateTime? b;

                if (dr.EndDT == null)
                {
                    eDate = DateTime.Today;
                    b = null;
                }
                else
                {
                    eDate = Convert.ToDateTime(dr.EndDT);
                    b = Convert.ToDateTime(dr.EndDT);
                }

                if (b != null)
                {
                    // Dates are written with the server's current culture format. The save parses
                    // them back with Convert.ToDateTime under the same culture.
                    this.txtDateEnd.Text = Convert.ToDateTime(eDate).ToString();
                }
                if (a != null)
                {
                    this.txtDateStart.Text = Convert.ToDateTime(sDate).ToString();
                }
            }
            else
            {
                // A new item's start date is prefilled with today at midnight. The end date is
                // left empty.
                this.txtDateStart.Text = DateTime.Today.ToString();
            }

            // This runs whenever "id" is present, whatever the mode, and sets the metadata boxes
            // again from the stored item.
            if (Request["id"] != null)
            {
                ContentController dc = new ContentController();
                ContentData dr = dc.GetArticlesID(Convert.ToInt32(Request["id"]));
                //Metadata
                this.txtMetadataTitle.Text = dr.MetaTitle;
                this.txtMetadataDescription.Text = dr.MetaDescription;
                this.txtMetadataKeywords.Text = dr.MetaKeywords;
                this.txtRedirectURL.Text = dr.RedirectURL;
                this.txtCanonicalURL.Text = dr.CanonicalURL;
            }


            MyGlobals.FSet = fSet;
            H_ModuleID.Value = this.ModuleId.ToString();

            ContentCategoriesController ccc1 = new ContentCategoriesController();
            CategoriesController cc1 = new CategoriesController();
            // Only top-level categories (parent ID 0) are read here. Helper.AddChildnodes attaches
            // each one's child categories beneath it.
            IEnumerable<Categories> categories = cc1.GetCategoriesParent(0);
            TreeView1.ShowCheckBoxes = TreeNodeTypes.All;
            TreeSocialRoles.ShowCheckBoxes = TreeNodeTypes.All;
            foreach (Categories ca in categories)
            {
                TreeNode MenuItem1 = new TreeNode(ca.CatName, ca.CatID.ToString());
                var childCategory = cc1.GetCategoriesChild(ca.CatID);
                Helper.AddChildnodes(MenuItem1, childCategory, false);
                // With SelectAction None, clicking a node's text does not post back. Choice is
                // made only through the node check boxes enabled just above.
                MenuItem1.SelectAction = TreeNodeSelectAction.None;
                TreeView1.Nodes.Add(MenuItem1);
            }

            //Categories
            if (categories.Count() == 0)
            {
                TreeView1.Visible = false;
                Catlbl.Visible = false;
                CategoriesListCon.Visible = false;
            }

            //Social Roles
            RoleController rc = new RoleController();
            rc.GetRoles();

            // Lists every portal role whose security mode is not a plain security role. Node text
            // is the role name and node value is the role ID.
            foreach (RoleInfo role in TestableRoleController.Instance.GetRoles(this.PortalId, r => r.SecurityMode != SecurityMode.SecurityRole))
            {
                TreeNode MenuItem1 = new TreeNode(role.RoleName, role.RoleID.ToString());
                MenuItem1.SelectAction = TreeNodeSelectAction.None;
                TreeSocialRoles.Nodes.Add(MenuItem1);
            }

            //Social Roles
            if (TreeSocialRoles.Nodes.Count == 0)
            {
                SocialDiv.Visible = false;
            }
            else
            {
                SocialDiv.Visible = true;
            }

            // Checks every tree node, at any depth, whose value matches a category linked to this
            // item. Top-level nodes are compared here, and CheckChilds handles deeper levels.
            if (AddEdit.Value == "Edit" || Request["id"] != null)
            {
                var catdel = ccc1.GetContentCategoryDel(Convert.ToInt32(Request["id"]));
                foreach (ContentCategories cat in catdel)
                {
                    var cater = cc1.GetCategoriesName(cat.CatID);
                    foreach (Categories cate in cater)
                    {
                        foreach (TreeNode tn in TreeView1.Nodes)
                        {
                            if (tn.Value == (cate.CatID).ToString())
                            { tn.Checked = true; }
                            if (tn.ChildNodes.Count > 0)
                            {
                                CheckChilds(tn.ChildNodes, cate.CatID);
                            }
                        }
                    }
                }

                ContentSocialGroupController csgc1 = new ContentSocialGroupController();
                var catdel1 = csgc1.GetSocialGroupbyContent(Convert.ToInt32(Request["id"]));
                foreach (SocialGroup csg in catdel1)
                {
                    // Stored social roles are matched to tree nodes by role name, not by ID. The
                    // save also stores roles by name, through GetRoleByName.
                    RoleInfo role = rc.GetRole(csg.RoleID, PortalId);
                    foreach (TreeNode tn in TreeSocialRoles.Nodes)
                    {
                        if (tn.Text == role.RoleName)
                        {
                            tn.Checked = true;
                        }
                    }
                }
            }

            //Render the date
            string datePattern = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
            string timePattern = "HH:mm";
            DateTimeFormat.Value = datePattern.ToUpper() + " " + timePattern;

            // If the date pattern contains an AM/PM designator, it is stripped, since the time
            // part is already 24-hour.
            if (DateTimeFormat.Value.Contains("TT"))
            {
                DateTimeFormat.Value = DateTimeFormat.Value.Replace("TT", "");
            }
        }

        /// <summary>
        /// All setup happens in Page_Init, so that dynamic controls exist before postback data is
        /// applied.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Depth-first walk over a node collection. It checks every node whose value equals CatID
        /// and does not stop at the first match, so duplicate IDs at several levels are all
        /// checked.
        /// </summary>
        private void CheckChilds(TreeNodeCollection child, int CatID)
        {
            foreach (TreeNode tn2 in child)
            {
                if (tn2.Value == CatID.ToString())
                { tn2.Checked = true; }
                if (tn2.ChildNodes.Count > 0)
                {
                    CheckChilds(tn2.ChildNodes, CatID);
                }
            }
        }


        #endregion

        #region Methods

        /// <summary>
        /// This method create the controls based on the field set that has been chosen
        /// by the user
        /// </summary>
        /// <param name="articleId"></param>
        /// <param name="editMode"></param>
        public void createcontrolsAdd(int articleId, bool editMode = false)
        {
            // fields decides which controls get built and in what order. BAddArt_Click and
            // createxml both rely on that order.
            FieldsController fc = new FieldsController();
            ContentController dc = new ContentController();
            IEnumerable<Field> fields;
            // Holds the control built for the current field. It is typed as object, so the code
            // reaches its ID, Text and other members through dynamic.
            object control = "";
            // Stays null in add mode. It is read only when editMode is true.
            Dictionary<int, string> articleValues=null;
            string fieldData = "";
            // New items get sort order 200. In edit mode it is replaced with the stored Sort value
            // and posted back through this hidden field.
            hdnSortOrder.Value = "200";

            if (editMode)
            {
                //EDIT MODE
                ContentData d = dc.GetArticlesAct(articleId);
                this.txtUrlName.Text = d.Url;
                 
                H_FSet.Value = d.FieldSetID.ToString();
                 
                // Utilities.getFieldsFromXml turns the stored ContentXML into a map from field ID
                // to its saved string value.
                articleValues = Utilities.getFieldsFromXml(d.ContentXML, d.FieldSetID);

                // In edit mode the field list comes from the item's own stored field set, not from
                // the query string.
                fields = fc.GetFields(d.FieldSetID);
                hdnSortOrder.Value = d.Sort.ToString();
                // Creation date and author are kept in hidden fields on the form. The save copies
                // them from the stored row instead.
                DateCreated.Value = Convert.ToDateTime(d.CreatedDT).ToString();
                CreatedBy.Value = d.CreatedBy.ToString();
                if (d.Active == 1)
                {
                    CActiveAdd.Checked = true;
                }
                else
                {
                    CActiveAdd.Checked = false;
                }
                this.txtMetadataTitle.Text = d.MetaTitle;
                this.txtMetadataKeywords.Text = d.MetaKeywords;
                this.txtMetadataDescription.Text = d.MetaDescription;
                this.txtRedirectURL.Text = d.RedirectURL;
                this.txtCanonicalURL.Text = d.CanonicalURL;

            }
            else
            {
                //ADD MODE
                fields = fc.GetFields(Convert.ToInt32(H_FSet.Value));
            }


            // Each field becomes an opening wrapper div, a label, one input control, an optional
            // validator and a closing div. The save counts only the input controls, in this exact
            // sequence.
            foreach (Field f in fields)
            {
                //Field Container
                PHArticle.Controls.Add(new LiteralControl("<div class=\"psform-group\"><div class=\"col-xs-12\">"));

                //ok so let s try a default label control that works with the DNNcontrol
                Label customLabel = new Label();



                // The label gets the bare field ID and the input gets "txtF" plus that ID, so the
                // two stay distinct. Field 12, for example, yields label "12" and input "txtF12".
                customLabel.ID = f.FieldID.ToString();
                customLabel.Text = f.FieldName;
                customLabel.CssClass = "pslabel";

                FieldTypeController ftc = new FieldTypeController();
                // The inner loop runs once per returned type record. If no type record is found,
                // the field gets only its wrapper divs and no label or input.
                var ft = ftc.GetTypesID(f.TypeID);

                // fieldData is refreshed for every field. A field missing from the stored XML gets
                // "", so it starts blank instead of showing the previous field's value.
                if (editMode)
                {
                    
                    if (articleValues.ContainsKey(f.FieldID))
                    {
                        fieldData = articleValues[f.FieldID];
                    }
                    else
                    {
                        fieldData = "";
                    }
                }
               
                // Type IDs map to controls as follows: 0 check box, 1 number, 2 text, 3 image
                // picker, 4 rich text, 5 date, 6 media picker, 7 link, 8 drop-down, 9 multi-line
                // text, 10 check-box list, 11 radio list.
                foreach (FieldType field in ft)
                {
                    //RTE
                    if (field.TypeID == 4)
                    {
                        // The rich text editor is loaded from the host's texteditor.ascx and sized
                        // to full width and 550 pixels high.
                        TextEditor txt = (TextEditor)(LoadControl("~/controls/texteditor.ascx"));
                        txt.ID = "txtF" + f.FieldID.ToString();
                        txt.Width = Unit.Percentage(100);
                        txt.Height = Unit.Pixel(550);
                        control = txt;
                    }

                    //Date
                    if (field.TypeID == 5)
                    {
                        TextBox txt = new TextBox();
                        txt.ID = "txtF" + f.FieldID.ToString();
                        txt.CssClass = "txtF psform-control txtDate";
                        txt.Attributes.Add("class", "psform-control");

                        control = txt;
                    }

                    //Int
                    if (field.TypeID == 1)
                    {
                        TextBox txt = new TextBox();
                        txt.ID = "txtF" + f.FieldID.ToString();
                        txt.CssClass = "txtF psform-control";
                        // The number type only affects browser input. The server still receives
                        // and stores the value as text.
                        txt.Attributes.Add("type","number");
                        control = txt;
                    }

                    //Text
                    if (field.TypeID == 2)
                    {
                        TextBox txt = new TextBox();
                        txt.ID = "txtF" + f.FieldID.ToString();
                        txt.CssClass = "txtF psform-control";
                        control = txt;
                    }

                    //Bool
                    if (field.TypeID == 0)
                    {
                        CheckBox cb = new CheckBox();
                        cb.ID = "txtF" + f.FieldID.ToString();
                        // The save stores "Yes" or "No" from Checked, and the edit load checks for
                        // "Yes". Any other stored text leaves the box unchecked.
                        cb.InputAttributes.Add("Value", "Yes");
                        cb.InputAttributes.Add("Class", "txtF checkbox js-switch");
                        control = cb;
                    }

                    //Image
                    if (field.TypeID == 3)
                    {
                        Control ctrl = this.Page.LoadControl("~/controls/URLControl.ascx");
                        // Image fields use the file picker limited to jpg, jpeg, gif and png
                        // files. The stored value is the chosen file's ID.
                        DnnFilePickerUploader dpu = this.Page.LoadControl("~/controls/filepickeruploader.ascx") as DnnFilePickerUploader;
                        dpu.ID = "txtF" + f.FieldID.ToString();
                        dpu.FileFilter = "jpg,jpeg,gif,png";
                        control = dpu;
                    }

                    //Media
                    if (field.TypeID == 6)
                    {
                        Control ctrl = this.Page.LoadControl("~/controls/URLControl.ascx");
                        // Media fields use the same picker with no file filter.
                        DnnFilePickerUploader dpu = this.Page.LoadControl("~/controls/filepickeruploader.ascx") as DnnFilePickerUploader;
                        dpu.ID = "txtF" + f.FieldID.ToString();
                        control = dpu;
                    }

                    //Link
                    if (field.TypeID == 7)
                    {
                        Control ctrl = this.Page.LoadControl("~/controls/URLControl.ascx");
                        DnnFilePickerUploader dpu = this.Page.LoadControl("~/controls/filepickeruploader.ascx") as DnnFilePickerUploader;
                        // The link field shows only page and URL choices. Only the UrlControl is
                        // added to the form, and its Url property is what gets stored.
                        UrlControl url = ctrl as UrlControl;
                        url.ShowFiles = false;
                        url.ShowNone = false;
                        url.ShowTabs = true;
                        url.ShowUrls = true;
                        url.ShowLog = false;
                        url.ShowTrack = false;
                        url.ShowUpLoad = false;
                        url.ShowNewWindow = false;
                        url.ShowImages = false;
                        url.ID = "txtF" + f.FieldID.ToString();
                        dpu.ID = "txtF" + f.FieldID.ToString();
                        control = url;
                    }

                    //Select
                    if (field.TypeID == 8)
                    {
                        DropDownList txt = new DropDownList();
                        txt.CssClass = "txtF psform-control";
                        txt.ID = "txtF" + f.FieldID.ToString();
                        FieldOptionsController foc = new FieldOptionsController();
                        // Options come from FieldOptions for this field. Text is shown and Value
                        // is what gets stored and matched on load.
                        var fo = foc.GetFieldOptionsByField(f.FieldID);
                        foreach (FieldOptions selVal in fo)
                        {
                            ListItem li = new ListItem();
                            li.Text = selVal.Text;
                            li.Value = selVal.Value;
                            txt.Items.Add(li);
                        }
                        control = txt;
                    }

                    //TextArea
                    if (field.TypeID == 9)
                    {
                        TextBox txt = new TextBox();
                        txt.ID = "txtF" + f.FieldID.ToString();
                        txt.TextMode = TextBoxMode.MultiLine;
                        txt.CssClass = "txtF psform-control";
                        control = txt;
                    }

                    //Checkboxlist
                    if (field.TypeID == 10)
                    {
                        // Its options are loaded like the drop-down's. The save joins the selected
                        // values with commas.
                        CheckBoxList txt = new CheckBoxList();
                        txt.ID = "txtF" + f.FieldID.ToString();
                        txt.RepeatDirection = RepeatDirection.Vertical;
                        txt.CssClass = "txtF checkbox js-switch";
                        FieldOptionsController foc = new FieldOptionsController();
                        var fo = foc.GetFieldOptionsByField(f.FieldID);
                        foreach (FieldOptions selVal in fo)
                        {
                            ListItem li = new ListItem();
                            li.Text = selVal.Text;
                            li.Value = selVal.Value;
                            txt.Items.Add(li);
                        }
                        control = txt;
                    }

                    //Radiobuttonlist
                    if (field.TypeID == 11)
                    {
                        RadioButtonList txt = new RadioButtonList();
                        txt.ID = "txtF" + f.FieldID.ToString();
                        txt.RepeatDirection = RepeatDirection.Vertical;
                        txt.CssClass = "txtF checkbox";
                        FieldOptionsController foc = new FieldOptionsController();
                        var fo = foc.GetFieldOptionsByField(f.FieldID);
                        foreach (FieldOptions selVal in fo)
                        {
                            ListItem li = new ListItem();
                            li.Text = selVal.Text;
                            li.Value = selVal.Value;
                            txt.Items.Add(li);
                        }
                        control = txt;
                    }

                    // AssociatedControlID makes the label render as a label for the input. The
                    // label is added before its control, keeping label-then-input order inside the
                    // wrapper.
                    customLabel.AssociatedControlID = ((dynamic)control).ID;
                    PHArticle.Controls.Add(customLabel);
                    PHArticle.Controls.Add((dynamic)control);

                    // Values are applied only after the control is in PHArticle, because the rich
                    // text case finds the editor through PHArticle.FindControl.
                    if (editMode)
                    {

                        // A failing conversion is logged and leaves that field at its default, and
                        // the rest of the form is still built. Examples are unparsable date text,
                        // a non-numeric image ID, or a SelectedValue that is not among the
                        // options, which throws.
                        try
                        {
                            switch (field.TypeID)
                            {
                                case 4:
                                    { ((TextEditor)PHArticle.FindControl("txtF" + f.FieldID.ToString())).RichText.Text = fieldData; break; }
                                case 5:
                                    { if (fieldData != "") { ((dynamic)control).Text = Convert.ToDateTime(fieldData).ToString(); } break; }
                                case 1:
                                case 2:
                                    { ((dynamic)control).Text = fieldData; break; }
                                case 0:
                                    { if (fieldData == "Yes") { ((dynamic)control).Checked = true; } else { ((dynamic)control).Checked = false; } break; }
                                // An empty image value leaves the picker unset. Any other value
                                // must parse as an integer file ID, or the catch above logs it.
                                case 3:
                                    { if (fieldData != "") { ((dynamic)control).FileID = Convert.ToInt32(fieldData); } break; }
                                case 7:
                                    { ((dynamic)control).Url = fieldData; break; }
                                // Media values that are not integers are skipped without an error.
                                case 6:
                                    { int r;if (int.TryParse(fieldData, out r)) { ((dynamic)control).FileID = Convert.ToInt32(fieldData); } break; }
                                case 8:
                                    { ((dynamic)control).SelectedValue = fieldData; break; }
                                    //TEXTAREA
                                case 9:
                                    { ((dynamic)control).Text = fieldData; break; }
                                //CHeckboxlist
                                case 10:
                                    {
                                        CheckBoxList cbc = (CheckBoxList)control;
                                        // A stored "a,c" selects the items whose values are "a"
                                        // and "c". Any other items stay unselected.
                                        string[] cbcSplit = fieldData.Split(',');
                                        foreach (ListItem li in cbc.Items)
                                        {
                                            for (int ii = 0; ii < cbcSplit.Count(); ii++)
                                            {
                                                if (cbcSplit[ii] == li.Value)
                                                { li.Selected = true; }
                                            }
                                        }
                                        control = cbc;
                                        break;
                                    }
                                //Radiobuttonlist
                                case 11:
                                    {
                                        FieldOptionsController foc = new FieldOptionsController();
                                        ((dynamic)control).SelectedValue = fieldData;
                                        break;
                                    }

                            }
                        }
                        catch (Exception ex)
                        {
                            Exceptions.LogException(ex);
                        }
                    }

                    // Picker and URL controls take their own Required flag; a check box or
                    // check-box list takes no validator; every other required input gets a
                    // validator in the "psForm" group, which the save button is expected to validate.
                    if (f.Required == true)
                    {
                        if (field.TypeID == 3 || field.TypeID == 6 || field.TypeID == 7)
                        {
                            ((dynamic)control).Required = true;
                        }
                        else if (field.TypeID != 0 && field.TypeID != 10)
                        {
                            // The validator is added right after its input, inside the same
                            // wrapper div, so its message renders beside the field.
                            RequiredFieldValidator rfv1 = new RequiredFieldValidator();

                            // The error text comes from the "requiredFieldLabel.Text" resource
                            // key.
                            rfv1.ErrorMessage = Localization.GetString("requiredFieldLabel.Text", this.LocalResourceFile);
                            rfv1.CssClass = "psValField";
                            rfv1.ValidationGroup = "psForm";
                            rfv1.ControlToValidate = ((dynamic)control).ID;
                            rfv1.Display = ValidatorDisplay.Dynamic;
                            rfv1.EnableViewState = true;
                            rfv1.SetFocusOnError = true;
                            PHArticle.Controls.Add(rfv1);
                        }
                    }
                }
                // Closes the two wrapper divs opened for this field.
                PHArticle.Controls.Add(new LiteralControl("</div></div>"));
            }
        }

        #endregion


        #region Button Events

        /// <summary>
        /// Leaves the form without saving. With firstpage=true it returns to the FirstPage view
        /// with the type; otherwise it goes to the Admin view with the field set ID in "saved".
        /// </summary>
        protected void BRAddArticle_Click(object sender, EventArgs e)
        {
            if (Request["firstpage"] == "true")
            {
                Response.Redirect(Globals.NavigateURL("FirstPage", "mid=" + this.ModuleId + "&firstpage=true&type=" + hdnType.Value));
            }
            else
            {
                Response.Redirect(Globals.NavigateURL("Admin", "mid=" + this.ModuleId + "&saved=" + H_FSet.Value));
            }

        }

        /// <summary>
        /// Everything in the save runs inside one try. Any exception is logged, no redirect is
        /// issued, and the user stays on the posted form.
        /// </summary>
        protected void BAddArt_Click(object sender, EventArgs e)
        {
            try
            {
                int contentId=0;
                ContentController dc = new ContentController();
                ContentData d = new ContentData();
                FieldsController fc = new FieldsController();
                // H_FSet holds the field set ID here in both modes, because createcontrolsAdd
                // replaced the item ID with it during Init.
                var fields = fc.GetFields(Convert.ToInt32(H_FSet.Value));
                //Create a list of an appropriate size
                string[] fieldsFilled = new string[fc.Count(Convert.ToInt32(H_FSet.Value))];
                DateTime sDateVal;
                string txtDateStartFormatted = "";
                string loginStartConcate;

                // The raw posted value is read instead of the TextBox. An empty value gets a
                // placeholder date, but txtDateStartFormatted stays "", so StartDT ends up null
                // below and the placeholder is never saved.
                var sDate = Request.Form[txtDateStart.UniqueID];
                if (sDate == "")
                {
                    txtDateStartFormatted = Request.Form[txtDateStart.UniqueID];
                    sDateVal = Convert.ToDateTime("01/01/1800");
                }
                else
                {
                    sDateVal = Convert.ToDateTime(Request.Form[txtDateStart.UniqueID]);
                    txtDateStartFormatted = Request.Form[txtDateStart.UniqueID];

                }
                
                //EndDate
                DateTime eDateVal;
                string txtDateEndFormatted = "";
                string loginEndConcate;

                // The end date follows the same rule as the start date: empty posted text leads to
                // a null EndDT.
                var eDate = Request.Form[txtDateEnd.UniqueID];
                if (eDate == "")
                {
                    txtDateEndFormatted = Request.Form[txtDateEnd.UniqueID];
                    eDateVal = Convert.ToDateTime("01/01/2055");
                }
                else
                {
                    eDateVal = Convert.ToDateTime(Request.Form[txtDateEnd.UniqueID]);
                    txtDateEndFormatted = Request.Form[txtDateEnd.UniqueID];
                }

                // i is the position in fieldsFilled. Each input control advances it once, while
                // labels, literals and validators match no branch and are skipped. For example,
                // fields Text, Bool, Select fill positions 0, 1 and 2 with the text, "Yes" or
                // "No", and the selected value.
                int i = 0;
                foreach (Control c in PHArticle.Controls)
                {
                    if (c is TextBox)
                    {
                        fieldsFilled[i] = ((TextBox)(c)).Text;
                        i++;
                    }
                    if (c is TextEditor)
                    {
                        fieldsFilled[i] = ((TextEditor)(c)).RichText.Text;
                        i++;
                    }
                    if (c is CheckBox)
                    {
                        if (((CheckBox)(c)).Checked == true)
                        {
                            fieldsFilled[i] = "Yes";
                            i++;
                        }
                        else
                        {
                            fieldsFilled[i] = "No";
                            i++;
                        }
                    }
                    if (c is DnnFilePickerUploader)
                    {
                        // Stores the picker's file ID as text, which createcontrolsAdd parses back
                        // into FileID on edit.
                        fieldsFilled[i] = ((DnnFilePickerUploader)(c)).FileID.ToString();
                        string fileIdText = "";
                        fileIdText = fieldsFilled[i];
                        //here is how you replace
                        fileIdText = fileIdText.Replace("FileID=", "");

                        fieldsFilled[i] = fileIdText;
                        i++;
                    }
                    if (c is UrlControl)
                    {
                        fieldsFilled[i] = ((UrlControl)(c)).Url;
                        i++;
                    }
                    if (c is DropDownList)
                    {
                        fieldsFilled[i] = ((DropDownList)(c)).SelectedValue;
                        i++;
                    }
                    if (c is CheckBoxList)
                    {
                        // Selected values are joined with commas, with no leading comma. Selecting
                        // a and c gives "a,c". If nothing is selected the entry stays null, and
                        // createxml writes that field with no text.
                        bool first = true;
                        // Loop through the collection.
                        foreach (ListItem li in ((CheckBoxList)(c)).Items)
                        {
                            // For selected items write to the writer.
                            if (li.Selected)
                            {
                                if (first == true)
                                {
                                    fieldsFilled[i] = fieldsFilled[i] + li.Value;
                                    first = false;
                                }
                                else
                                {
                                    fieldsFilled[i] = fieldsFilled[i] + "," + li.Value;
                                }
                            }
                        }
                        i++;
                    }
                    if (c is RadioButtonList)
                    {
                        fieldsFilled[i] = ((RadioButtonList)(c)).SelectedValue;
                        i++;
                    }
                }

                // CActiveAdd is an HTML check box, so its state maps directly to Active 1 or 0.
                if (CActiveAdd.Checked == true)
                {
                    d.Active = 1;
                }
                else
                {
                    d.Active = 0;
                }

                //for when starting date is empty
                //Start Date
                if (txtDateStartFormatted == "")
                {
                    d.StartDT = null;
                }
                else
                {
                    // The date is rebuilt from its short date plus H:m:s and parsed back in the
                    // current culture, which drops fractions of a second. A time of 14:07:09.5
                    // becomes "14:7:9" and parses as 14:07:09.
                    string sDateString = sDateVal.ToShortDateString();
                    string startTimeString = sDateVal.Hour.ToString() + ":" + sDateVal.Minute.ToString() + ":" + sDateVal.Second.ToString();
                    loginStartConcate = sDateString + " " + startTimeString;
                    var fromHour = sDateVal.Hour.ToString();
                    if (fromHour.ToString() == "")
                    {
                        d.StartDT = null;
                    }
                    else
                    {
                        d.StartDT = Convert.ToDateTime(loginStartConcate);
                    }
                }
                //for when end date is empty
                //End Date
                if (txtDateEndFormatted == "")
                {
                    d.EndDT = null;
                }
                else
                {
                    string eDateString = eDateVal.ToShortDateString();
                    string endTimeString = eDateVal.Hour.ToString() + ":" + eDateVal.Minute.ToString() + ":" + eDateVal.Second.ToString();
                    loginEndConcate = eDateString + " " + endTimeString;
                    var fromHour = eDateVal.Hour.ToString();
                    if (fromHour.ToString() == "")
                    {
                        d.EndDT = null;
                    }
                    else
                    {
                        d.EndDT = Convert.ToDateTime(loginEndConcate);
                    }
                }
                // The portal ID comes from the current portal settings, not from the module.
                d.PortalID = PortalController.GetCurrentPortalSettings().PortalId;

                d.LastModifiedBy = this.UserInfo.UserID;
                d.LastModifiedDT = System.DateTime.Now;
                d.FieldSetID = Convert.ToInt32(H_FSet.Value);

                // createxml pairs each field with fieldsFilled by the same index, so control order
                // must match the field list order from GetFields.
                d.ContentXML = createxml(Convert.ToInt32(H_FSet.Value), fields, fieldsFilled);
                string url = "";
                // Builds the URL slug. Trimming comes first; then every character except digits,
                // ASCII letters, whitespace and hyphens is removed, while a literal "{0}" is kept
                // by the capture group. The text is lower-cased and spaces become hyphens, so
                // "Hello, World 2" becomes "hello-world-2".
                url = txtUrlName.Text.TrimEnd().TrimStart();
                url = System.Text.RegularExpressions.Regex.Replace(url, @"(\{0})|[^0-9a-zA-Z\s\-]", "$1");
                url = url.ToLower().Replace(" ", "-");

                d.Url = url;
                d.ModuleID = this.ModuleId;
                d.Title = Titletxt.Text;
                // hdnSortOrder holds 200 for new items or the stored Sort value in edit mode.
                d.Sort = Convert.ToInt32(hdnSortOrder.Value);

                //Categories
                string[] Nodes = new string[TreeView1.CheckedNodes.Count];
                var NodesGet = "";
                i = 0;
                if (TreeView1.CheckedNodes.Count > 0)
                {
                    foreach (TreeNode tn in TreeView1.CheckedNodes)
                    {
                        Nodes[i] = tn.Value.ToString();
                        NodesGet = NodesGet + tn.Text + ",";
                        i++;
                    }
                }

                //Social Roles
                string[] NodesSocialRoles = new string[TreeSocialRoles.CheckedNodes.Count];
                var NodesGetSocialRoles = "";
                i = 0;
                if (TreeSocialRoles.CheckedNodes.Count > 0)
                {
                    foreach (TreeNode tn in TreeSocialRoles.CheckedNodes)
                    {
                        // Social roles are collected by display name. They are turned back into
                        // role IDs with GetRoleByName when the links are written.
                        NodesSocialRoles[i] = tn.Text;
                        NodesGetSocialRoles = NodesGetSocialRoles + tn.Text + ",";
                        i++;
                    }
                }

                //Metadata
                d.MetaDescription = this.txtMetadataDescription.Text;
                d.MetaKeywords = this.txtMetadataKeywords.Text;
                d.MetaTitle = this.txtMetadataTitle.Text;
                d.RedirectURL = this.txtRedirectURL.Text;
                d.CanonicalURL = this.txtCanonicalURL.Text;

                //CREATE ARTICLE
                if (Request["fieldsetid"] == null)
                {
                    d.ContentID = Convert.ToInt32(Request["id"]);
                    ContentData stored = dc.GetArticlesID(d.ContentID);
                    d.CreatedDT = stored.CreatedDT;
                    d.CreatedBy = stored.CreatedBy;
                    FieldSetController fscVersion = new FieldSetController();
                    ContentController versionControl = new ContentController();
                    // The version cap comes from the field set and defaults to 5 when unset.
                    int? version = fscVersion.GetFieldSetByID(d.FieldSetID).Version;
                    version = (version == null ? 5 : version);
                    var currentversions = versionControl.GetVersionsByContentID(d.ContentID);

                    Version createVersion = new Version();
                    // The new version record is filled from d by Helper.MatchVersionContent, so it
                    // records the content being saved now.
                    createVersion = Helper.MatchVersionContent(createVersion, d);

                    // The code treats the first entry as the newest and the last as the one to
                    // drop. With a cap of 5 and versions 5 to 1 stored, the new version is 6 and
                    // the last entry is deleted first.
                    if (currentversions.Count() >= version)
                    {
                        Version removedVersion = currentversions.Last();
                        createVersion.VersionNum = currentversions.First().VersionNum + 1;
                        versionControl.DeleteVersion(removedVersion);
                        versionControl.CreateVersion(createVersion);
                    }
                    else
                    {
                        // The first version of an item is numbered 1. Later ones are one more than
                        // the first entry's number.
                        if (currentversions.Count() == 0)
                        {
                            createVersion.VersionNum = 1;
                        }
                        else
                        {
                            createVersion.VersionNum = currentversions.First().VersionNum + 1;
                        }
                        
                        versionControl.CreateVersion(createVersion);
                    }
                    // The item row is updated only after its version record is written.
                    dc.UpdateArticles(d);
                }
                else
                {
                    // Add path: stamped with the current time and user. The item ID needed for the
                    // links below comes from CreateArticles.
                    d.CreatedDT = DateTime.Now;
                    d.CreatedBy = this.UserInfo.UserID;
                    //INSERT CREATED CONTENT INTO CONTENT DB
                    dc.CreateArticles(d);
                }

                CategoriesController cc = new CategoriesController();
                ContentCategoriesController ccc = new ContentCategoriesController();
                // CatIDs and CatID are each a single instance reused for every insert below. Each
                // CreateContentCategory call therefore receives the values set just before it.
                ContentCategories CatIDs = new ContentCategories();
                ContentCategories CatID = new ContentCategories();
                int artId = 0;
                // On edit, existing social-role and category links are deleted and then rebuilt
                // from the current form, so unchecked choices disappear.
                if (Request["fieldsetid"] == null)
                {
                    RoleController rc = new RoleController();

                    //SOCIAL ROLES
                    ContentSocialGroupController csgc = new ContentSocialGroupController();
                    SocialGroup csgd;
                    var catdel = csgc.GetSocialGroupbyContent(d.ContentID);
                    foreach (SocialGroup csg in catdel)
                    {
                        csgc.DeleteSocialGroup(csg.ContentSocialGroupID);
                    }
                    csgd = new SocialGroup();
                    // One SocialGroup instance is reused, and each checked role name is resolved
                    // to its ID in this portal before insert.
                    for (int ed = 0; ed < NodesSocialRoles.Length; ed++)
                    {
                        csgd.ContentID = d.ContentID;
                        RoleInfo role = rc.GetRoleByName(PortalId, NodesSocialRoles[ed]);

                        csgd.RoleID = role.RoleID;
                        csgc.CreateSocialGroup(csgd);
                    }

                    //CATEGORIES
                    artId = d.ContentID;

                    // Tags and tree categories are both written as content-category links, so the
                    // links returned here are cleared before both sets are re-added.
                    var deleteCat = ccc.GetContentCategory(artId);
                    foreach (ContentCategories catDelete in deleteCat)
                    {
                        ccc.DeleteContentCategory(catDelete.ContentCategoriesID);
                    }

                    //Adding the tags
                    foreach (ListItem li in DDtags.Items)
                    {
                        if(li.Selected)
                        {                        
                            CatIDs.CatID = Convert.ToInt32(li.Value);
                            CatIDs.ContentID = artId;
                            ccc.CreateContentCategory(CatIDs);
                        }
                    }

                    for (int c2 = 0; c2 < Nodes.Length; c2++)
                    {
                        CatID.ContentID = artId;
                        CatID.CatID = Convert.ToInt32(Nodes[c2]);
                        ccc.CreateContentCategory(CatID);
                    }
                    // MyGlobals.FSet is set to the saved item's field set after an update.
                    MyGlobals.FSet = d.FieldSetID;
                }
                else
                {
                    // Add path: the new item has no links yet, so social roles, tags and
                    // categories are only inserted.
                    RoleController rc = new RoleController();
                    ContentSocialGroupController csgc = new ContentSocialGroupController();
                    SocialGroup csgd = new SocialGroup();
                    for (int c5 = 0; c5 < NodesSocialRoles.Length; c5++)
                    {
                        csgd.ContentID = d.ContentID;
                        RoleInfo role = rc.GetRoleByName(PortalId, NodesSocialRoles[c5]);
                        csgd.RoleID = role.RoleID;
                        csgc.CreateSocialGroup(csgd);
                    }

                    // CreateArticles wrote the new item's ID back into d.
                    artId = d.ContentID;
                    //Adding the tags
                    foreach (ListItem li in DDtags.Items)
                    {
                        if (li.Selected)
                        {
                            CatIDs.CatID = Convert.ToInt32(li.Value);
                            CatIDs.ContentID = artId;
                            ccc.CreateContentCategory(CatIDs);
                        }
                    }

                    for (int c4 = 0; c4 < Nodes.Length; c4++)
                    {
                        CatID.ContentID = artId;
                        CatID.CatID = Convert.ToInt32(Nodes[c4]);
                        ccc.CreateContentCategory(CatID);
                    }

                }


                // Redirects the same way as the cancel button, adding the field set ID in "saved"
                // on both routes.
                if (Request["firstpage"] == "true")
                {
                    Response.Redirect(Globals.NavigateURL("FirstPage", "mid=" + this.ModuleId + "&firstpage=true&saved=" + H_FSet.Value + "&type=" + hdnType.Value));
                }
                else
                {
                    Response.Redirect(Globals.NavigateURL("Admin", "mid=" + this.ModuleId + "&saved=" + H_FSet.Value));
                }
            }
            catch (Exception ex)
            {
                Exceptions.LogException(ex);
            }
        }
        #endregion

        #region Create XML

        /// <summary>
        /// Serialises posted values into the stored ContentXML format, which getFieldsFromXml reads
        /// back on edit. The array a must hold at least as many entries as fs has fields, in the
        /// same order. For example, field set 3 with field 12 "Title", type 2 and value "Hi" gives
        /// an Article element with FieldSetID 3 holding one Field element with those attributes and
        /// the text Hi.
        /// </summary>
        protected static string createxml(int FieldSetID, IEnumerable<Field> fs, string[] a)
        {
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            
            
           
            //write this to xml and return xml
            StringBuilder output = new StringBuilder();

            using (XmlWriter xw = XmlWriter.Create(output, settings))
            {
                      

                // Writes the XML declaration with standalone set to yes. Because the writer
                // targets a StringBuilder, the declaration states UTF-16 encoding.
                xw.WriteStartDocument(true);
                xw.WriteStartElement("Article");
                xw.WriteAttributeString("FieldSetID", Convert.ToString(FieldSetID));
                int valueIndex = 0;
                foreach (Field f in fs)
                {
                    
                if (f.FieldID == f.FieldID)
                {
                    xw.WriteStartElement("Field");
                    xw.WriteAttributeString("FieldID", Convert.ToString(f.FieldID));
                    xw.WriteAttributeString("FieldName", f.FieldName);
                    xw.WriteAttributeString("TypeID", Convert.ToString(f.TypeID));
                    // WriteString escapes markup characters, so rich text HTML is stored as
                    // escaped text inside the Field element.
                    xw.WriteString(a[valueIndex]);
                    xw.WriteEndElement();
                    valueIndex++;
                }
                else
                {
                    xw.WriteStartElement("Field");
                    xw.WriteAttributeString("FieldID", Convert.ToString(f.FieldID));
                    xw.WriteAttributeString("FieldName", f.FieldName);
                    xw.WriteAttributeString("TypeID", Convert.ToString(f.TypeID));
                    xw.WriteString(a[valueIndex]);
                    xw.WriteEndElement();
                    valueIndex++;
                }
                }


                xw.WriteEndElement(); //Article
                xw.WriteEndDocument(); // All DONE!
                xw.Close();

            }
            // The string is read after the using block, so the writer has been flushed and closed
            // and the output is complete.
            return output.ToString();
        }
        #endregion

        protected void TreeView1_SelectedNodeChanged(object sender, EventArgs e)
        {
        }
        protected void TreeSocialRoles_SelectedNodeChanged(object sender, EventArgs e)
        {
        }
    }
}
