/*
 * Runs an admin screen for creating, editing and deleting categories and tags. Both are Categories
 * records, told apart by their IsTag flag. A TreeView shows either top-level categories with their
 * children or the tag list, depending on DDTagCat. Picking a node loads that record into the form
 * and stores its ID in the hndCatID hidden field, which BAddNew_Click reads: "0" creates a record,
 * and any other ID updates that record. The tree builders append nodes without clearing, so each
 * postback handler that rebuilds the tree clears TreeView1.Nodes first, and LoadOne rebinds
 * ParentDDL after each change so the parent list stays current.
 */
#region basenamespace

using System;
using System.Data;
using System.Web;
using System.Collections.Generic;
using System.Web.UI.WebControls;
using galdeno.Modules.ContentPro.Components;
using System.Linq;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Users;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Common.Lists;
using DotNetNuke.Web.Client.ClientResourceManagement;

#endregion

#region using statements

#endregion

namespace galdeno.Modules.ContentPro
{
    public partial class Category : ContentProModuleBase
    {
        // Properties

        private string SelectedNode
        {
            // Kept in view state so the value survives postbacks; the getter returns null until a
            // value has been set.
            get { return (string)ViewState["SelectedNode"]; }
            set { ViewState["SelectedNode"] = value; }
        }

        #region Methods

        #endregion

        #region web form designer generated code

        public static class MyGlobals
        {
            /// <summary>
            /// Being static, this one value is shared by every request and user in the application
            /// domain, not kept per page or per session.
            /// </summary>
            public static int FieldSet;
        }
        
        #endregion

        #region Event handlers

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Setup runs only on the first request; on postbacks the labels, list items and tree
            // nodes come back from view state.
            if (!IsPostBack)
            {

                ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "admin.css");
                ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "/includes/bootstrap/css/bootstrap.min.css");
                ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "/includes/bootstrap/js/bootstrap.min.js");

                DeleteCat.Visible = false;
                Categoryprogress.Visible = false;
                CatUrllbl.Text = Localization.GetString("CatUrllbl", this.LocalResourceFile);
                PublicCatTaglbl.Text = Localization.GetString("PublicCatTaglbl", this.LocalResourceFile);
                BAddNew.Text = Localization.GetString("BAddNew", this.LocalResourceFile);
                IsTaglbl.Text = Localization.GetString("IsTaglbl", this.LocalResourceFile);
                AddCatParentlbl.Text = Localization.GetString("AddCatParentlbl", this.LocalResourceFile);
                AddCatNamelbl.Text = Localization.GetString("AddCatNamelbl", this.LocalResourceFile);
                AddNewCatlbl.Text = Localization.GetString("AddNewCatlbl", this.LocalResourceFile);
                lblCatDescription.Text = Localization.GetString("lblCatDescription", this.LocalResourceFile);
                AdminCatHeadlbl.Text = Localization.GetString("AdminCatHeadlbl", this.LocalResourceFile);

                CancelCat.Text = Localization.GetString("CancelBtn", this.LocalResourceFile);
                Exitbtn.Text = Localization.GetString("ExitBtn", this.LocalResourceFile);
                Label2.Visible = false;

                // "0" puts the form in create mode rather than editing an existing record.
                hndCatID.Value = "0";
                LoadOne();
                // Items are added with text only, so each value equals its text. "Categories"
                // comes first and a DropDownList selects its first item by default, so
                // FinalLoadTreeShow builds the category tree rather than the tag list.
                DDTagCat.Items.Add(new ListItem("Categories"));
                DDTagCat.Items.Add(new ListItem("Tags"));
                DDTagCat.DataBind();
                FinalLoadTreeShow(TreeView1);
                Categoryprogress.Visible = false;
            }

        }

        /// <summary>
        /// Loads the drop down list for editing categories and adding tags
        /// </summary>
        /// <param name="DD"></param>
        protected void LoadDD(DropDownList DD)
        {
            CategoriesController s = new CategoriesController();
            CategoriesController ctlCategories = new CategoriesController();
            List<CategoriesTree> Mylist = new List<CategoriesTree>();
            string padding = "";
            // CategoryTreeDash(0) gives each item's depth in LEVEL, and the name gets one dash per
            // level plus a space. For example, a LEVEL 2 item named Shoes shows as "-- Shoes" and
            // a LEVEL 0 item as " Shoes"; CatName is rewritten on the returned objects before
            // binding.
            foreach (CategoriesTree c in ctlCategories.CategoryTreeDash(0))
            {
                padding = "";
                for (int i = 1; i <= c.LEVEL; i++)
                {
                    if (c.LEVEL != 0)
                        padding = padding + "-";
                }
                c.CatName = padding + " " + c.CatName;
                Mylist.Add(c);
            }
            DD.DataSource = Mylist;
            DD.DataTextField = "CatName";
            DD.DataValueField = "CatID";
            DD.DataBind();

            // DataBind replaces the list's items, so the none entry is inserted afterwards; its
            // value "0" is the ParentID used for top-level records.
            ListItem listItem = new ListItem(Localization.GetString("ParentNone", this.LocalResourceFile), "0");
            DD.Items.Insert(0, listItem);
            DD.SelectedIndex = 0;

        }

        /// <summary>
        /// Produces an indented outline depth-first, with each item's line followed by the lines of
        /// its subtree. The lookup is indexed by parent ID, and a missing key yields an empty
        /// sequence, which ends the recursion at leaves. "-".PadLeft(indent * 4) gives "-" at
        /// indent 0, three spaces and a dash at indent 1, and seven spaces and a dash at indent 2,
        /// joined to the name with no space. The result selector (c, t) =&gt; t keeps only the
        /// strings.
        /// </summary>
        public IEnumerable<string> FormatTree(ILookup<int, Categories> lookup, int parent, int indent)
        {
            return lookup[parent].SelectMany(
                c => new[] { "-".PadLeft(indent * 4) + c.CatName }.Concat(FormatTree(lookup, c.CatID, indent + 1)),
                (c, t) => t
            );

        }

        protected static void LoadTree(TreeView n)
        {
        }

        /// <summary>
        /// Hides the tree and Label2 when there are no top-level categories but never shows them,
        /// so callers make the tree visible themselves. ParentDDL is rebound on every call so the
        /// parent list reflects the latest saves and deletes.
        /// </summary>
        protected void LoadOne()
        {
            CategoriesController ctlCategories = new CategoriesController();
            IEnumerable<Categories> topCategories = ctlCategories.GetCategoriesParent(0);
            if (topCategories.Count() == 0)
            {
                TreeView1.Visible = false;
                Label2.Visible = false;
            }
            LoadDD(ParentDDL);
        }

        /// <summary>
        /// Creates a top-level record (ParentID 0) with only the tag flag taken from the form, then
        /// reveals pnlStepOne and rebinds the parent list to include the new record.
        /// </summary>
        protected void BAddNewParent_Click(object sender, System.EventArgs e)
        {
            CategoriesController ctlCategories = new CategoriesController();
            Categories objCategory = new Categories();
            objCategory.ParentID = 0;
            if (IsTagchck.Checked == true)
                objCategory.IsTag = true;
            else
                objCategory.IsTag = false;
            ctlCategories.CreateCategory(objCategory);
            pnlStepOne.Visible = true;
            LoadOne();
        }

        protected override void OnInit(System.EventArgs e)
        {
        }

        protected void BAddNew_Click(object sender, System.EventArgs e)
        {
            // The tree builders append nodes, so the tree is emptied before FinalLoadTreeShow
            // rebuilds it below.
            TreeView1.Nodes.Clear();
            // Nothing is saved when the name box is empty.
            if (!String.IsNullOrEmpty(txtAdd.Text))
            {
                // An empty value is treated the same as "0", meaning create.
                if (hndCatID.Value == "")
                {
                    hndCatID.Value = "0";
                }
                // "0" creates a new record; any other value is the ID of the record picked in the
                // tree, which is loaded and updated.
                if (hndCatID.Value == "0")
                {
                    CategoriesController ctlCategories = new CategoriesController();
                    Categories objCategory = new Categories();
                    objCategory.CatName = txtAdd.Text;
                    objCategory.CatUrl = CatUrltxt.Text;
                    objCategory.CatDescription = txtCatDescription.Text;

                    // Index 0 is the none item inserted by LoadDD, so it maps to ParentID 0, a
                    // top-level record.
                    if (ParentDDL.SelectedIndex == 0)
                    {
                        objCategory.ParentID = 0;
                    }
                    else
                    {
                        objCategory.ParentID = Convert.ToInt32(ParentDDL.SelectedValue);
                    }

                    if (PublicCatTagChck.Checked == true)
                        objCategory.IsPublic = true;
                    else
                        objCategory.IsPublic = false;

                    if (IsTagchck.Checked == true)
                        objCategory.IsTag = true;
                    else
                        objCategory.IsTag = false;
                    ctlCategories.CreateCategory(objCategory);
                }
                else
                {
                    CategoriesController ctlCategories = new CategoriesController();
                    Categories objCategory = new Categories();
                    // The stored record is fetched first so that fields the form does not edit go
                    // back to UpdateCategories with their saved values.
                    objCategory = ctlCategories.GetCategoriesN(Convert.ToInt32(hndCatID.Value));
                    objCategory.CatName = txtAdd.Text;
                    objCategory.CatUrl = CatUrltxt.Text;
                    objCategory.CatDescription = txtCatDescription.Text;

                    if (ParentDDL.SelectedIndex == 0)
                    {
                        objCategory.ParentID = 0;
                    }
                    else
                    {
                        objCategory.ParentID = Convert.ToInt32(ParentDDL.SelectedValue);
                        
                    }

                    if (PublicCatTagChck.Checked == true)
                        objCategory.IsPublic = true;
                    else
                        objCategory.IsPublic = false;

                    if (IsTagchck.Checked == true)
                    {
                        objCategory.IsTag = true;
                    }
                    else
                    {
                        objCategory.IsTag = false;
                    }
                    ctlCategories.UpdateCategories(objCategory);
                }

                // Rebinds the parent list and resets the form, including hndCatID back to "0", so
                // the next save creates a new record.
                LoadFirstPage();

                TreeView1.Visible = true;
                Utilities.FirstTime(TabModuleId);
                BAddNew.Text = "Add category";
                FinalLoadTreeShow(TreeView1);
                Categoryprogress.Visible = true;

            }
        }

        /// <summary>
        /// Updates the URL by removing empty spaces
        /// </summary>
        protected void txtAddChanged(object sender, EventArgs e)
        {
            string SourceString;
            string NoSpacesString;

            SourceString = txtAdd.Text.Replace(" ", "-");

            // Spaces have already become hyphens, and the pattern then removes every run of
            // characters other than hyphen, underscore, comma, ASCII letters, digits and space.
            // For example, "Café & Tea" becomes "Café-&-Tea" and then "Caf--Tea".
            string pattern = @"[ ](?=[ ])|[^-_,A-Za-z0-9 ]+";
            string replacement = "";
            System.Text.RegularExpressions.RegexOptions myRegexOptions = System.Text.RegularExpressions.RegexOptions.Multiline;
            System.Text.RegularExpressions.Regex myRegex = new System.Text.RegularExpressions.Regex(pattern, myRegexOptions);
            NoSpacesString = myRegex.Replace(SourceString, replacement);
            CatUrltxt.Text = NoSpacesString;
        }

        /// <summary>
        /// Calls both of the methods to update the form after a new category has been added
        /// </summary>
        protected void LoadFirstPage()
        {
            // LoadOne rebinds ParentDDL first, so ClearFormValues then selects the none item in
            // the fresh list.
            LoadOne();
            ClearFormValues();
        }

        /// <summary>
        /// Loads each top level item with its direct children
        /// </summary>
        protected void OldLoadTreeShow(TreeView n)
        {
            CategoriesController ctlCategories = new CategoriesController();
            IEnumerable<Categories> topItems;
            // The view selector chooses between top-level categories and the tag list; only one
            // level of children is added under each top item.
            if (DDTagCat.SelectedValue=="Categories")
            {       
                topItems=ctlCategories.GetCategoriesParent(0);
            }
            else
            {
                topItems=ctlCategories.GetTags();
            }
            foreach (Categories c in topItems)
            {
                TreeNode myNode = new TreeNode(c.CatName, c.CatID.ToString());
                foreach (Categories child in ctlCategories.GetCategoriesChild(c.CatID))
                {
                    myNode.ChildNodes.Add(new TreeNode(child.CatName, child.CatID.ToString()));

                }
                TreeView1.Nodes.Add(myNode);
            }

            // When the chosen list is empty, the tree is hidden and Label2 shows a fixed message
            // in its place.
            if (topItems.Count() == 0)
            {
                n.Visible = false;
                Label2.Visible = true;
                Label2.Text = "No categories";
            }
            else
            {
                TreeView1.Visible = true;
                Label2.Visible = false;


            }
        }
        /// <summary>
        /// Loads each top level item and adds its children through the helper
        /// </summary>
        protected void FinalLoadTreeShow(TreeView n)
        {
            CategoriesController ctlCategories = new CategoriesController();
            IEnumerable<Categories> topItems;
            // "Categories" shows top-level records (parent 0) with their children; any other
            // selection shows the tag list.
            if (DDTagCat.SelectedValue == "Categories")
            {
                topItems = ctlCategories.GetCategoriesParent(0);
            }
            else
            {
                topItems = ctlCategories.GetTags();
            }
            IEnumerable<Categories> children;
            foreach (Categories c in topItems)
            {
                // The node value is the CatID as text, which TreeView1_SelectedNodeChanged
                // converts back to load the record.
                TreeNode myNode = new TreeNode(c.CatName, c.CatID.ToString());
                children = ctlCategories.GetCategoriesChild(c.CatID);
                Helper.AddChildnodes(myNode, children, true);
                // Nodes are appended to whatever TreeView1 already holds, which is why callers
                // clear it first.
                TreeView1.Nodes.Add(myNode);

            }

            // An empty list hides the tree and shows Label2 with a fixed message, the same text in
            // both views.
            if (topItems.Count() == 0)
            {
                n.Visible = false;
                Label2.Visible = true;
                Label2.Text = "No categories";
            }
            else
            {
                TreeView1.Visible = true;
                Label2.Visible = false;


            }
        }

        /// <summary>
        /// Builds a flat tree of top-level nodes only: items whose ParentID is not 0 are skipped
        /// and no children are added. The empty check counts the unfiltered list, so a list holding
        /// only child items leaves the tree visible with no nodes.
        /// </summary>
        protected void NewLoadTreeShow(TreeView n)
        {
            CategoriesController ctlCategories = new CategoriesController();
            IEnumerable<Categories> topItems;
            if (DDTagCat.SelectedValue == "Categories")
            {
                topItems = ctlCategories.GetCategoriesParent(0);
            }
            else
            {
                topItems = ctlCategories.GetTags();
            }
            foreach (Categories c in topItems)
            {
                if (c.ParentID == 0)
                {
                    TreeNode myNode2 = new TreeNode(c.CatName, c.CatID.ToString());
                    TreeView1.Nodes.Add(myNode2);
                }
            }

            if (topItems.Count() == 0)
            {
                n.Visible = false;
                Label2.Visible = true;
                Label2.Text = "No categories";
            }
            else
            {
                TreeView1.Visible = true;
                Label2.Visible = false;


            }
        }



        protected void TreeView1_SelectedNodeChanged(object sender, System.EventArgs e)
        {
            
            TreeView tView = (TreeView)sender;

            AddNewCatlbl.Text = Localization.GetString("TitleEdit", this.LocalResourceFile);


            CategoriesController ctlCategories = new CategoriesController();
            Categories objCategory = new Categories();
            // The selected node's value is the CatID written when the tree was built.
            objCategory = ctlCategories.GetCategoriesN(Convert.ToInt32(tView.SelectedNode.Value));
            txtAdd.Text = objCategory.CatName;
            CatUrltxt.Text = objCategory.CatUrl;
            txtCatDescription.Text = objCategory.CatDescription;
            // ParentID 0 selects the none item. Any other parent ID must be present in ParentDDL,
            // because the SelectedValue setter throws ArgumentOutOfRangeException for a value not
            // in the list.
            ParentDDL.SelectedValue = objCategory.ParentID.ToString();
            // Storing the ID switches the next BAddNew click from create to update.
            hndCatID.Value = objCategory.CatID.ToString();
            if (objCategory.IsTag == true)
            {
                IsTagchck.Checked = true;
                DeleteCat.Text = Localization.GetString("DeleteTagBtn", this.LocalResourceFile);
                // Tags have no parent, so the parent selector is hidden for them.
                ParentDDL.Visible = AddCatParentlbl.Visible = false;
            }
            else
            {
                IsTagchck.Checked = false;
                DeleteCat.Text = Localization.GetString("DeleteCatBtn", this.LocalResourceFile);
                ParentDDL.Visible = AddCatParentlbl.Visible = true;
            }
            if (objCategory.IsPublic == true)
                PublicCatTagChck.Checked = true;
            else
                PublicCatTagChck.Checked = false;
            BAddNew.Text = Localization.GetString("BtnSave", this.LocalResourceFile);
            // Delete becomes visible only here, so when DeleteCat_Click runs, hndCatID holds the
            // ID of a record picked in the tree.
            DeleteCat.Visible = true;

            Categoryprogress.Visible = false;
        }

        /// <summary>
        /// Deletes the record held in hndCatID, removing its ContentCategories links before the
        /// record itself. For a top-level record, each direct child has its links removed and is
        /// deleted before the parent is deleted, so none of the removed records keep links. A
        /// record with a parent is deleted on its own. Afterwards the tree is cleared and rebuilt
        /// and the form is reset.
        /// </summary>
        protected void DeleteCat_Click(object sender, System.EventArgs e)
        {
            ContentCategoriesController ctrl = new ContentCategoriesController();
            CategoriesController ctlCategories = new CategoriesController();
            Categories cat = new Categories();
            cat = ctlCategories.GetCategoriesN(Convert.ToInt32(hndCatID.Value));

            foreach (ContentCategories contCat in ctrl.GetContentCategoryID(cat.CatID))
            {
                ctrl.DeleteContentCategory(contCat);
            }
            if (cat.ParentID == 0)
            {

                foreach (Categories child in ctlCategories.GetCategoriesChild(cat.CatID))
                {
                    foreach (ContentCategories contCat in ctrl.GetContentCategoryID(child.CatID))
                    {
                        ctrl.DeleteContentCategory(contCat);
                    }
                    ctlCategories.DeleteCategories(child);
                }
                ctlCategories.DeleteCategories(cat);
            }
            else
            {
                ctlCategories.DeleteCategories(cat);
            }
            
            Categoryprogress.Visible = true;
            DeleteCat.Visible = false;
            BAddNew.Text = Localization.GetString("BAddNew", this.LocalResourceFile);
            DeleteCat.Text = "Cancel";
            LoadOne();
            TreeView1.Nodes.Clear();
            FinalLoadTreeShow(TreeView1);
            ClearFormValues();

        }

        /// <summary>
        /// Leaves the admin screen by redirecting to the page identified by TabId.
        /// </summary>
        protected void Exitbtn_Click(object sender, EventArgs e)
        {
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId));
        }

        /// <summary>
        /// Drops any loaded record and returns the screen to create mode: the tree is rebuilt for
        /// the current view and ClearFormValues sets hndCatID to "0".
        /// </summary>
        protected void CancelCat_Click(object sender, System.EventArgs e)
        {
            hndCatID.Value = "";
            DeleteCat.Visible = false;
            PublicCatTagChck.Checked = false;
            IsTagchck.Checked = false;
            BAddNew.Text = Localization.GetString("BAddNew", this.LocalResourceFile);
            LoadOne();
            TreeView1.Nodes.Clear();
            FinalLoadTreeShow(TreeView1);
            Categoryprogress.Visible = false;
            ClearFormValues();

        }

        /// <summary>
        /// Tags carry no parent, so checking the box hides the parent selector and relabels the
        /// save button for tags; unchecking restores both.
        /// </summary>
        protected void IsTagchck_CheckedChanged1(object sender, System.EventArgs e)
        {
            if (IsTagchck.Checked == true)
            {
                AddCatParentlbl.Visible = ParentDDL.Visible = false;
                BAddNew.Text = Localization.GetString("btnAddTag", this.LocalResourceFile);
            }
            else
            {
                AddCatParentlbl.Visible = ParentDDL.Visible = true;
                BAddNew.Text = Localization.GetString("BAddNew", this.LocalResourceFile);
            }
        }

        /// <summary>
        /// Switching between categories and tags rebuilds the tree for the chosen list and sets the
        /// tag box and parent selector to match. It then clears the form so an item from the other
        /// list does not stay loaded.
        /// </summary>
        protected void DDTagCat_SelectedIndexChanged1(object sender, System.EventArgs e)
        {
            if (DDTagCat.SelectedValue == "Categories")
            {
                TreeView1.Nodes.Clear();
                FinalLoadTreeShow(TreeView1);
                IsTagchck.Checked = false;
                ParentDDL.Visible = true;
                AddCatParentlbl.Visible = true;
            }
            else
            {
                TreeView1.Nodes.Clear();
                FinalLoadTreeShow(TreeView1);
                IsTagchck.Checked = true;
                ParentDDL.Visible = false;
                AddCatParentlbl.Visible = false;
            }
            ClearFormValues();
        }

        private void ClearFormValues()
        {
            // "0" returns BAddNew_Click to create mode.
            hndCatID.Value = "0";
            txtAdd.Text = "";
            CatUrltxt.Text = "";
            txtCatDescription.Text = "";
            PublicCatTagChck.Checked = false;
            // The tag box follows the list shown, so the next new item in the tags view is a tag.
            IsTagchck.Checked = DDTagCat.SelectedValue != "Categories";
            // Index 0 is LoadDD's none item, so a new record defaults to top level.
            ParentDDL.SelectedIndex = 0;
            // Stays hidden until a tree node is picked again.
            DeleteCat.Visible = false;
        }

        #endregion
    }

}
