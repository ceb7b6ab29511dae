/*
 * Runs the admin screen of a content module, where an administrator manages field sets, designs
 * their fields, and lists, activates, deletes and filters the items stored under a set. Each
 * screen is a pnlStep panel; handlers hide some panels, show one, and rebind its grid or form,
 * while some buttons leave the control through Response.Redirect to the Versions, AddContent or
 * AddOptions views. The current field set, field and item travel between postbacks in the hidden
 * fields H_ID, H_Field and H_Content, which the grid command handlers fill from the clicked row's
 * data key before the Edit, Delete, Update or Cancel handlers read them. List options travel in
 * hdnShowInactive and hdnShowChanges, and MyGlobals.FSet and the "saved" query value carry the
 * current set across a redirect.
 */
#region "Usings"

using System;
using DotNetNuke;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;
using DotNetNuke.Security;
using DotNetNuke.Security.Roles;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;
using DotNetNuke.UI.Utilities;
using DotNetNuke.Entities.Users.Membership;
using DotNetNuke.Entities.Host;
using DotNetNuke.Framework;
using DotNetNuke.Services.Search.Entities;
using System.Web.UI.WebControls;
using System.Web.UI;
using DotNetNuke.Common;
using System.Linq;
using DotNetNuke.UI.WebControls;
using DotNetNuke.Web.UI.WebControls;
using DotNetNuke.Services.FileSystem;
using DotNetNuke.UI.UserControls;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using System.Xml;
using System.Web;

#endregion

namespace galdeno.Modules.ContentPro
{
    using Components;

    public partial class Admin : ContentProModuleBase
    {

        #region Enums

        /// <summary>
        /// Names the screens that CurrentCheckoutStep keeps in ViewState and LoadStep switches on.
        /// LoadStep has cases only for StepOne to StepFive, so StepSix, StepSeven and StepEight
        /// leave every step panel hidden.
        /// </summary>
        private enum CheckoutStep
        {
            StepOne,
            StepTwo,
            StepThree,
            StepFour,
            StepFive,
            StepSix,
            StepSeven,
            StepEight
        }

        #endregion

    #region Members

    /// <summary>
    /// Folder for templates under the portal's home directory, with a trailing slash so the path
    /// can be joined straight onto HomeDirectoryMapPath.
    /// </summary>
    public const string Folder = "ContentProTemplates/";

    /// <summary>
    /// The stylesheets and the script for the multi-select category list are registered on every
    /// request, postbacks included. Everything else, including the panel layout and the grid
    /// binding, is done only on the first GET, and later requests keep it through view state.
    /// </summary>
    protected void Page_Load(System.Object sender, System.EventArgs e)
    {
        // Register Styles and Scripts
        DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/MultiDropdown/bootstrap-multiselect.css");
        DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/MultiDropdown/bootstrap-multiselect.js");
        DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "admin.css");

        if (!Page.IsPostBack)
        {

            // Multiple lets the administrator pick several categories, which BCategories_Click
            // then turns into one filter.
            DDCategories.Multiple = true;

            CategoriesController CatC = new CategoriesController();
            List<CategoriesTree> LCT = new List<CategoriesTree>();
            IEnumerable<CategoriesTree> ICT = null;

            // Superusers get CategoryTreeDash(0) and other users CategoryTreeDash(1), so the two
            // see different category trees.
            if (DotNetNuke.Entities.Portals.PortalSettings.Current.UserInfo.IsSuperUser)
            {
                ICT = CatC.CategoryTreeDash(0);
            }
            else
            {
                ICT = CatC.CategoryTreeDash(1);
            }

            // Each name gets one dash per tree level followed by a space, so the indentation shows
            // the nesting in a flat dropdown. For example, LEVEL 2 with "News" gives "-- News",
            // and LEVEL 0 gives " News".
            foreach (CategoriesTree CT in ICT)
            {
                string strDash = "";
                for (int r = 1; r <= CT.LEVEL; r++)
                {
                    if (CT.LEVEL != 0)
                    {
                        strDash += "-";
                    }
                }

                CT.CatName = strDash + " " + CT.CatName;
                LCT.Add(CT);
            }

            DDCategories.DataSource = LCT;
            DDCategories.DataTextField = "CatName";
            DDCategories.DataValueField = "CatID";
            DDCategories.DataBind();

            // Directory.CreateDirectory does nothing when the folder already exists, so calling it
            // on every first load is harmless.
            Directory.CreateDirectory(PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath + Folder);

            DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/bootstrap/css/bootstrap.min.css");
            DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/bootstrap/js/bootstrap.min.js");
            DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/tooltipster/js/tooltipster.bundle.min.js");
            DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/tooltipster/css/tooltipster.bundle.min.css");
            DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/tooltipster/css/plugins/tooltipster/sideTip/themes/tooltipster-sideTip-light.min.css");

            #region "Language settings"

            AdminArtHeadlbl.Text = Localization.GetString("AdminArtHeadlbl", LocalResourceFile);
            BAdd.Text = Localization.GetString("BAdd", LocalResourceFile);
            BCategories.Text = Localization.GetString("BCategories", LocalResourceFile);
            Categorieslbl.Text = Localization.GetString("Categorieslbl", LocalResourceFile);
            BReturn.Text = Localization.GetString("BReturn", LocalResourceFile);
            NewFSHeadlbl.Text = Localization.GetString("NewFSHeadlbl", LocalResourceFile);

            NewFSNamelbl.Text = Localization.GetString("NewFSNamelbl", LocalResourceFile);
            NewFSDesclbl.Text = Localization.GetString("NewFSDesclbl", LocalResourceFile);

            BAddFS.Text = Localization.GetString("BAddFS", LocalResourceFile);
            BRMakeAct.Text = Localization.GetString("BRMakeAct", LocalResourceFile);
            Act.Text = Localization.GetString("Act", LocalResourceFile);
            MakeActHeadlbl.Text = Localization.GetString("MakeActHeadlbl", LocalResourceFile);
            DesignHeadlbl.Text = Localization.GetString("DesignHeadlbl", LocalResourceFile);

            AddField.Text = Localization.GetString("AddField", LocalResourceFile);
            BRDesign.Text = Localization.GetString("BRDesign", LocalResourceFile);
            BAddField.Text = Localization.GetString("BAddField", LocalResourceFile);
            BRAddField.Text = Localization.GetString("BRAddField", LocalResourceFile);
            AddFieldTypelbl.Text = Localization.GetString("AddFieldTypelbl", LocalResourceFile);

            AddFieldNamelbl.Text = Localization.GetString("AddFieldNamelbl", LocalResourceFile);
            ReqC.Text = Localization.GetString("ReqC", LocalResourceFile);
            AddFieldHeadlbl.Text = Localization.GetString("AddFieldHeadlbl", LocalResourceFile);
            EditFieldHeadlbl.Text = Localization.GetString("EditFieldHeadlbl", LocalResourceFile);
            EditFieldNamelbl.Text = Localization.GetString("EditFieldNamelbl", LocalResourceFile);

            EditFieldTypelbl.Text = Localization.GetString("EditFieldTypelbl", LocalResourceFile);
            BREditField.Text = Localization.GetString("BREditField", LocalResourceFile);
            BEditField.Text = Localization.GetString("BEditField", LocalResourceFile);
            ReqEditC.Text = Localization.GetString("ReqEditC", LocalResourceFile);

            ActiveC.Text = Localization.GetString("ActiveC", LocalResourceFile);
            BAddArtN.Text = Localization.GetString("BAddArtN", LocalResourceFile);
            BRShowArt.Text = Localization.GetString("BRShowArt", LocalResourceFile);
                        
            ArtHeadlbl.Text = Localization.GetString("ArtHeadlbl", LocalResourceFile);

            SortC.Text = Localization.GetString("SortC", LocalResourceFile);

            #endregion

            // Sets FirstTime in the Settings collection held by this control. Grid_DeleteCommand,
            // Grid_ShowArtCommand, Grid_DesignCommand and BAddArt_Click go through
            // Utilities.FirstTime with the tab module id instead.
            Settings["FirstTime"] = "True";

            FieldSetController FSC = new FieldSetController();


            // Starts with every step panel except pnlStepOne hidden, so the field set list is the
            // first screen shown.
            pnlStepShowArticle.Visible = pnlStepAddArtN.Visible = pnlStepEditField.Visible = pnlStepAddField.Visible = pnlStepDesign.Visible = pnlStepAdd.Visible = false;

            DataGrid1.DataSource = FSC.GetFieldSet();
            DataGrid1.DataBind();

            // hdnShowInactive holds the opposite of ActiveC. An unchecked box stores "true", which
            // sends LoadStepShowArt and DGArt_PageIndexChanging down the active-only branch.
            if (!ActiveC.Checked)
            {
                hdnShowInactive.Value = "true";
            }
            else
            {
                hdnShowInactive.Value = "false";
            }

            // BRMakeAct_Click redirects back here with saved set to the field set id, for example
            // saved=4. That reopens the item list of set 4 and skips the set list.
            string FSetSave = Request["saved"];

            if (FSetSave != null)
            {
                pnlStepShowArticle.Visible = true;
                LoadStepShowArt();

                pnlStepOne.Visible = false;
                // H_ID gets the set id after LoadStepShowArt has run. This does no harm because
                // LoadStepShowArt reads "saved" from the request itself, and later postbacks then
                // find the set in H_ID.
                H_ID.Value = FSetSave;
            }

            // Reloads the item list when hdnShowChanges is "true", which ActiveC_CheckedChanged
            // sets. LoadStepOne and BRShowArt_Click set it back to "false".
            if (pnlStepShowArticle.Visible)
            {
                if (hdnShowChanges.Value == "true")
                {
                    LoadStepShowArt();
                }
            }
        }
    }

    #endregion
    #region Navigation Buttons

    protected void BAdd_Click(object sender, EventArgs e)
    {
        // HideSteps also hides pnlStepOne, so the add form is the only step visible.
        HideSteps();
        pnlStepAdd.Visible = true;
        // An earlier edit left its captions, which BAddArt_Click reads as the mode.
        NewFSHeadlbl.Text = Localization.GetString("NewFSHeadlbl", LocalResourceFile);
        BAddFS.Text = Localization.GetString("BAddFS", LocalResourceFile);
    }

    /// <summary>
    /// Leaves the admin view and goes back to the module's page with no control key.
    /// </summary>
    protected void btnExit(object sender, EventArgs e)
    {
        Response.Redirect(Globals.NavigateURL(TabId));
    }

    /// <summary>
    /// Sets Visible to false on the seven step panels. The second line repeats part of the first
    /// and also covers pnlStepOne.
    /// </summary>
    private void HideSteps()
    {
        pnlStepShowArticle.Visible = pnlStepAddArtN.Visible = pnlStepEditField.Visible = pnlStepAddField.Visible = pnlStepDesign.Visible = pnlStepAdd.Visible = false;
        pnlStepOne.Visible = (pnlStepAdd.Visible = (pnlStepDesign.Visible = (pnlStepAddField.Visible = (pnlStepEditField.Visible = false))));

    }

    /// <summary>
    /// Shows the panel for CurrentCheckoutStep once HideSteps has cleared them all. StepOne rebinds
    /// the field set grid and StepThree the design grid. StepFour and StepFive only set panels to
    /// false, so nothing is visible after them.
    /// </summary>
    private void LoadStep()
    {
        HideSteps();

        switch (CurrentCheckoutStep)
        {
            case CheckoutStep.StepOne:
                pnlStepOne.Visible = true;
                pnlStepShowArticle.Visible = pnlStepAddArtN.Visible = false;
                pnlStepDesign.Visible = (pnlStepEditField.Visible = false);

                LoadStepOne();
                break;

            case CheckoutStep.StepTwo:

                pnlStepShowArticle.Visible = pnlStepAddArtN.Visible = false;

                pnlStepOne.Visible = (pnlStepEditField.Visible = false);
                pnlStepAdd.Visible = true;
                break;
            case CheckoutStep.StepThree:
                pnlStepOne.Visible = false;
                pnlStepShowArticle.Visible = pnlStepAddArtN.Visible = false;
                pnlStepAdd.Visible = (pnlStepEditField.Visible = false);

                pnlStepDesign.Visible = true;

                LoadStepDesign();
                break;

            case CheckoutStep.StepFour:
                pnlStepOne.Visible = false;
                pnlStepAdd.Visible = false;
                pnlStepShowArticle.Visible = pnlStepAddArtN.Visible = false;
                pnlStepDesign.Visible = (pnlStepEditField.Visible = false);
                break;

            case CheckoutStep.StepFive:

                pnlStepOne.Visible = false;
                pnlStepAdd.Visible = false;
                pnlStepShowArticle.Visible = pnlStepAddArtN.Visible = false;
                pnlStepDesign.Visible = (pnlStepEditField.Visible = false);
                pnlStepShowArticle.Visible = false;
                pnlStepAddField.Visible = false;
                break;
        }
    }

    /// <summary>
    /// The step is kept in ViewState as the enum name, so StepThree is stored as "StepThree" and
    /// parsed back with Enum.Parse. If nothing is stored yet, the step is StepOne. A stored string
    /// that is not an enum name would make Enum.Parse throw ArgumentException.
    /// </summary>
    private CheckoutStep CurrentCheckoutStep
    {
        get
        {
            if (ViewState["checkoutStep"] == null)
            {
                return CheckoutStep.StepOne;
            }

            return (CheckoutStep)Enum.Parse(typeof(CheckoutStep), ViewState["checkoutStep"].ToString());
        }
        set
        {
            ViewState["checkoutStep"] = value.ToString();
        }
    }

    /// <summary>
    /// Shows the item list of the current set. No other panel is hidden here, so any panel already
    /// visible stays on screen.
    /// </summary>
    protected void BREditContentField_Click(object sender, EventArgs e)
    {
        pnlStepShowArticle.Visible = true;
        LoadStepShowArt();

    }

    /// <summary>
    /// Same as BREditContentField_Click: the item list is reloaded and shown, and the other panels
    /// are left as they are.
    /// </summary>
    protected void BREditFields_Click(object sender, EventArgs e)
    {
        pnlStepShowArticle.Visible = true;
        LoadStepShowArt();
    }

    //******************** ADD FIELD SET ********************
    protected void BReturn_Click(object sender, EventArgs e)
    {
        // Goes back from the add/edit set form to the set list, which LoadStepOne rebinds so a set
        // just saved appears.
        pnlStepAdd.Visible = false;
        pnlStepOne.Visible = true;

        LoadStepOne();
    }
    //******************** DESIGN FIELD SET ********************
    protected void BRDesign_Click(object sender, EventArgs e)
    {
        // Leaves the field designer for the set list and hides the item list in case it was
        // showing too.
        pnlStepDesign.Visible = false;
        pnlStepOne.Visible = true;
        pnlStepShowArticle.Visible = false;

        LoadStepOne();
    }
    //******************** ADD FIELD ********************
    protected void BRAddField_Click(object sender, EventArgs e)
    {
        // Goes back from the add field form to the field designer, rebound for the set in H_ID.
        pnlStepOne.Visible = false;
        pnlStepAdd.Visible = false;
        pnlStepDesign.Visible = true;
        pnlStepAddField.Visible = false;
        pnlStepShowArticle.Visible = false;
        LoadStepDesign();
    }
    //******************** MAKE ACTIVE ********************
    protected void BRMakeAct_Click(object sender, EventArgs e)
    {
        // Switches the item in H_Content between active and inactive according to the Act
        // checkbox. It then redirects so the item list of that set reloads from scratch.
        ContentController CC = new ContentController();

        ContentData CD = CC.GetArticlesAct(Convert.ToInt32(H_Content.Value));

        // The stored row is updated, so title, sort, metadata and links are kept.
        ContentData CD1 = CD;
        // MyGlobals.FSet remembers the current set. ActiveC_CheckedChanged falls back to it when
        // H_ID is empty.
        MyGlobals.FSet = CD.FieldSetID;

        // CD1 and CD are the same object, so the copies down to FieldSetID assign each property
        // its own value. Only LastModifiedBy, LastModifiedDT, ModuleID and Active actually change.
        CD1.ContentID = Convert.ToInt32(H_Content.Value);

        CD1.ContentXML = CD.ContentXML;
        CD1.StartDT = CD.StartDT;
        CD1.EndDT = CD.EndDT;
        CD1.PortalID = CD.PortalID;
        CD1.CreatedDT = CD.CreatedDT;
        CD1.CreatedBy = CD.CreatedBy;
        CD1.LastModifiedBy = UserInfo.UserID;
        CD1.LastModifiedDT = DateTime.Now;
        CD1.FieldSetID = CD.FieldSetID;
        CD1.Url = CD.Url;
        CD1.ModuleID = ModuleId;


        if (Act.Checked)
        {
            CD1.Active = 1;
        }
        else
        {
            CD1.Active = 0;
        }

        CC.UpdateArticles(CD1);

        // Sends the set id as saved. With module 12 and set 4 the query is mid=12&saved=4, and
        // Page_Load then opens the list of set 4.
        Response.Redirect(Globals.NavigateURL("Admin", "mid=" + ModuleId + "&saved=" + MyGlobals.FSet));
    }

    protected void BRAddArticle_Click(object sender, EventArgs e)
    {
        // Shows the item list again, for example after BAddArticle_Click has created an item.
        pnlStepShowArticle.Visible = true;
        LoadStepShowArt();
    }

    protected void BREditField_Click(object sender, EventArgs e)
    {
        // Goes back from the edit field form to the field designer, rebinding it so a renamed
        // field shows its new name.
        pnlStepOne.Visible = false;
        pnlStepAdd.Visible = false;
        pnlStepDesign.Visible = true;
        pnlStepEditField.Visible = false;
        pnlStepShowArticle.Visible = false;
        LoadStepDesign();
    }

    protected void BRShowArt_Click(object sender, EventArgs e)
    {

        // The panel and hidden field changes are thrown away by the redirect. The new request
        // carries no saved value, so Page_Load shows the set list.
        pnlStepOne.Visible = true;
        LoadStepOne();
        pnlStepShowArticle.Visible = false;
        hdnShowChanges.Value = "false";
        Response.Redirect(Globals.NavigateURL("Admin", "mid=" + ModuleId));

    }

    protected void BRArtN_Click(object sender, EventArgs e)
    {
        // Closes the item field editor opened by DGArticle_CancelCommand and goes back to the set
        // list.
        pnlStepAddArtN.Visible = false;
        pnlStepOne.Visible = true;

        LoadStepOne();
    }

    #endregion

    #region Grids

    /// <summary>
    /// Stores the clicked set's id in H_ID, where Grid_UpdatingCommand, Grid_DeleteCommand,
    /// Grid_ShowArtCommand and Grid_DesignCommand find it. CommandArgument must be an integer row
    /// index on the current page, or int.Parse throws FormatException.
    /// </summary>
    protected void DataGrid1_ItemCommand(object source, GridViewCommandEventArgs e)
    {
        int RowIndex = int.Parse(e.CommandArgument.ToString());
        int key = (int)DataGrid1.DataKeys[RowIndex].Value;
        H_ID.Value = Convert.ToString(key);
    }

    /// <summary>
    /// Stores the clicked field's id in H_Field for DGDesign_EditCommand, DGDesign_DeleteCommand
    /// and BEditField_Click. The row index works the same way as in DataGrid1_ItemCommand.
    /// </summary>
    protected void DGDesign_ItemCommand(object source, GridViewCommandEventArgs e)
    {
        int RowIndex = int.Parse(e.CommandArgument.ToString());
        int key = (int)DGDesign.DataKeys[RowIndex].Value;
        H_Field.Value = Convert.ToString(key);
    }

    /// <summary>
    /// The grid's Update command is used to open the set form in edit mode. LoadStepFSet fills it
    /// and changes the captions, so BAddArt_Click then updates the set instead of creating one.
    /// </summary>
    protected void Grid_UpdatingCommand(object sender, GridViewUpdateEventArgs e)
    {
        pnlStepAdd.Visible = true;
        pnlStepOne.Visible = false;
        pnlStepShowArticle.Visible = false;

        LoadStepFSet();
    }

    /// <summary>
    /// Opens the Versions view for the item in H_Content, which DGArticle_RowCommand filled from
    /// the clicked row.
    /// </summary>
    protected void DGArticle_UpdatingCommand(object sender, GridViewUpdateEventArgs e)
    {
        Response.Redirect(Globals.NavigateURL("Versions", "mid=" + ModuleId + "&id=" + H_Content.Value));
    }

    protected void DGArticle_RowCommand(object source, GridViewCommandEventArgs e)
    {

        // Only row commands with an integer row index set H_Content. Edit, Delete, Update and Cancel
        // run before DGArticle_EditCommand, DGArticle_DeleteCommand, DGArticle_UpdatingCommand and
        // DGArticle_CancelCommand. Any other command leaves the previous content id in place.
        if ((e.CommandName == "Edit") || (e.CommandName == "Delete") || (e.CommandName == "Update") || (e.CommandName == "Cancel"))
        {
            int RowIndex = int.Parse(e.CommandArgument.ToString());
            int key = (int)DGArt.DataKeys[RowIndex].Value;
            H_Content.Value = Convert.ToString(key);
        }
    }

    protected void DGFieldsContent_ItemCommand(object source, DataGridCommandEventArgs e)
    {
    }

    /// <summary>
    /// Deletes the set in H_ID along with everything that hangs off it, children before parents.
    /// That order is comments, then each item, then each field's options, then the fields, then
    /// each view's settings, then the views, and finally the set row. The null checks skip a child
    /// list when its lookup returns null.
    /// </summary>
    protected void Grid_DeleteCommand(object source, GridViewDeleteEventArgs e)
    {

        int FieldSetID = Convert.ToInt32(H_ID.Value);

        FieldSetController FSC = new FieldSetController();
        ContentController CC = new ContentController();

        FieldsController FC = new FieldsController();
        CommentsController CMC = new CommentsController();
        FieldOptionsController FOC = new FieldOptionsController();

        ViewController VC = new ViewController();
        ViewSettingController VSC = new ViewSettingController();

        IEnumerable<ContentData> ICD = CC.GetArticlesDel(FieldSetID);

        foreach (ContentData CD1 in ICD)
        {
            // An item's comments are removed before the item itself.
            IEnumerable<Comments> CM = CMC.GetCommentsByContent(CD1.ContentID);

            foreach (Comments C in CM)
            {
                CMC.DeleteComments(C);
            }

            CC.DeleteArticles(CD1.ContentID);
        }
        // Delete All the Fields that have the FieldSet ID;

        IEnumerable<Field> IFC = FC.GetFields(FieldSetID);

        foreach (Field F in IFC)
        {
            // GetFieldOptionsByField is called once for the null test and again to loop over the
            // options.
            if (FOC.GetFieldOptionsByField(F.FieldID) != null)
            {
                IEnumerable<FieldOptions> FO = FOC.GetFieldOptionsByField(F.FieldID);
                foreach (FieldOptions F1 in FO)
                {
                    FOC.DeleteFieldOptions(F1);
                }
            }

            FC.DeleteFields(F.FieldID);
        }

        if (VC.GetViewsByFSet(FieldSetID) != null)
        {
            IEnumerable<Views> IV = VC.GetViewsByFSet(FieldSetID);

            foreach (Views V in IV)
            {
                if (VSC.GetViewSettingByView(V.ViewID) != null)
                {
                    IEnumerable<ViewSetting> IVS = VSC.GetViewSettingByView(V.ViewID);
                    foreach (ViewSetting VS in IVS)
                    {
                        VSC.DeleteViewSetting(VS);
                    }
                }

                VC.DeleteView(V);

            }
        }

        FSC.DeleteFieldSet(FieldSetID);

        // Rebinds the set list so the deleted set disappears. pnlStepOne is shown because the set
        // it came from no longer exists.
        pnlStepOne.Visible = true;
        LoadStepOne();
        Utilities.FirstTime(TabModuleId);
    }

    /// <summary>
    /// The set grid's Cancel command is used to open the item list of the set in H_ID.
    /// </summary>
    protected void Grid_ShowArtCommand(object source, GridViewCancelEditEventArgs e)
    {
        pnlStepShowArticle.Visible = true;
        pnlStepOne.Visible = false;

        LoadStepShowArt();
        Utilities.FirstTime(TabModuleId);
    }

    /// <summary>
    /// The set grid's Edit command is used to open the field designer of the set in H_ID.
    /// </summary>
    protected void Grid_DesignCommand(object source, GridViewEditEventArgs e)
    {
        pnlStepDesign.Visible = true;
        pnlStepOne.Visible = false;
        pnlStepShowArticle.Visible = false;

        LoadStepDesign();
        Utilities.FirstTime(TabModuleId);
    }

    /// <summary>
    /// Fills the edit field form for the field in H_Field with its name, Required flag, type and
    /// linked metadata, and shows only that panel.
    /// </summary>
    protected void DGDesign_EditCommand(object source, GridViewEditEventArgs e)
    {
        pnlStepOne.Visible = false;
        pnlStepAdd.Visible = false;
        pnlStepDesign.Visible = false;
        pnlStepAddField.Visible = false;
        pnlStepEditField.Visible = true;
        pnlStepShowArticle.Visible = false;

        int FieldID = Convert.ToInt32(H_Field.Value);

        Field F = new Field();
        FieldsController FEc = new FieldsController();
        F = FEc.GetFieldsd(FieldID);

        txtEditFieldName.Text = F.FieldName;
        if (F.Required)
        {
            ReqEditC.Checked = true;
        }
        else
        {
            ReqEditC.Checked = false;
        }

        FieldTypeController FTC = new FieldTypeController();
        FieldType FT = FTC.GetTypesArt(F.TypeID);

        // No DataValueField is set, so each item's value is its TypeName and the type is selected
        // by name. BEditField_Click reads SelectedIndex, so the position in this list becomes the
        // TypeID it saves.
        DDEditField.DataSource = FTC.GetTypes();
        DDEditField.DataTextField = "TypeName";
        DDEditField.DataBind();
        DDEditField.SelectedValue = FT.TypeName;
        lblMetadataEdit.Text = Localization.GetString("lblMetadataEdit", LocalResourceFile);

        MetadataController MDC = new MetadataController();
        MetadataFieldsController MDFC = new MetadataFieldsController();

        MetadataField MDF = MDFC.GetField(F.FieldID);
        Metadata MD = null;

        // A field with no metadata link leaves MD null, and the "0" placeholder inserted below
        // stays selected.
        if (MDF != null)
        {
            MD = MDC.GetMetadata(MDF.MetadataID);
        }

        DDMetadataEdit.DataSource = MDC.GetMetadatas();
        DDMetadataEdit.DataTextField = "Name";
        DDMetadataEdit.DataValueField = "MetadataID";
        DDMetadataEdit.DataBind();
        // The placeholder goes in after DataBind, because binding would clear items added before
        // it.
        DDMetadataEdit.Items.Insert(0, new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0"));

        if (MD != null)
        {
            DDMetadataEdit.SelectedValue = MD.MetadataID.ToString();
        }

    }

    /// <summary>
    /// Opens the AddContent view to edit the item in H_Content.
    /// </summary>
    protected void DGArticle_EditCommand(object source, GridViewEditEventArgs e)
    {
        Response.Redirect(Globals.NavigateURL("AddContent", "mid=" + ModuleId + "&id=" + H_Content.Value));
    }

    /// <summary>
    /// The item grid's Cancel command is used to open the pnlStepAddArtN panel, prepared by
    /// LoadEditArticleFields for the item in H_Content.
    /// </summary>
    protected void DGArticle_CancelCommand(object source, GridViewCancelEditEventArgs e)
    {
        LoadEditArticleFields();
        pnlStepAddArtN.Visible = true;
        pnlStepShowArticle.Visible = false;
    }

    /// <summary>
    /// Removes the item's search index entry before the item row. The entry is keyed by the id as
    /// text, so item 42 uses UniqueKey "42".
    /// </summary>
    protected void DGArticle_DeleteCommand(object source, GridViewDeleteEventArgs e)
    {
        int idArticle = Convert.ToInt32(H_Content.Value);
        ContentController CC = new ContentController();

        var document = new SearchDocument { UniqueKey = idArticle.ToString() };
        ServiceLocator<DotNetNuke.Services.Search.Internals.IInternalSearchController, DotNetNuke.Services.Search.Internals.InternalSearchController>.Instance.DeleteSearchDocument(document);

        CC.DeleteArticles(idArticle);

        pnlStepShowArticle.Visible = true;
        LoadStepShowArt();
    }

    /// <summary>
    /// Deletes the field in H_Field. The metadata link goes first, then ContentController gets the
    /// field id and set id, then the field row is deleted, and finally the designer is rebound.
    /// </summary>
    protected void DGDesign_DeleteCommand(object source, GridViewDeleteEventArgs e)
    {
        int FieldID = Convert.ToInt32(H_Field.Value);

        FieldsController FC = new FieldsController();
        ContentController CC = new ContentController();

        Field F = FC.GetFieldsd(FieldID);

        List<Field> FI = new List<Field>() { };

        foreach (Field F1 in FC.GetFields(F.FieldSetID))
        {
            if (F1.FieldName != F.FieldName)
            {
                FI.Add(F1);
            }
        }

        IEnumerable<ContentData> ICD1 = CC.GetArticlesFSet(F.FieldSetID);

        MetadataController MDC = new MetadataController();
        MetadataFieldsController MDFC = new MetadataFieldsController();

        MetadataField MDF = MDFC.GetField(F.FieldID);

        if (MDF != null)
        {
            MDFC.DeleteMetadataField(MDF);
        }

        CC.DeleteField(FieldID, F.FieldSetID);

        FC.DeleteFields(FieldID);

        pnlStepDesign.Visible = true;
        LoadStepDesign();

        pnlStepEditField.Visible = false;
    }
    #endregion

    #region Load Steps

    /// <summary>
    /// Reads the XML of the item in H_Content and passes it to Utilities.updatexml with the set id.
    /// The array sized from FC.Count is replaced by the array that call returns.
    /// </summary>
    protected void LoadStepEditContentField()
    {
        FieldsController FC = new FieldsController();

        string[] strF = new string[FC.Count(Convert.ToInt32(H_ID.Value))];
        ContentController CC = new ContentController();
        int ContentID = Convert.ToInt32(H_Content.Value);
        string strXML = CC.GetArticlesAct(ContentID).ContentXML;

        strF = Utilities.updatexml(strXML, Convert.ToInt32(H_ID.Value));
    }

    /// <summary>
    /// Sets Act from the item's Active flag and builds one input control per field type for the
    /// item in H_Content. Type 0 is a checkbox, 1 a multi-line box, 2 a text box, 3 an image
    /// picker, 4 the text editor, 5 a date box and 6 a file picker. The number built ends up in
    /// H_Count.
    /// </summary>
    protected void LoadEditArticleFields()
    {
        FieldsController FC = new FieldsController();
        ContentController CC = new ContentController();
        ContentData CD1 = CC.GetArticlesAct(Convert.ToInt32(H_Content.Value));

        if (CD1.Active == 1)
        {
            Act.Checked = true;
        }
        else
        {
            Act.Checked = false;
        }


        string[] strF = new string[FC.Count(Convert.ToInt32(H_ID.Value))];
        // strF holds the stored values by position, and i walks it in the same order the loops
        // below produce entries. If there are more entries than values, strF[i] throws
        // IndexOutOfRangeException.
        strF = Utilities.updatexml(CD1.ContentXML, Convert.ToInt32(H_ID.Value));

        IEnumerable<Field> field = FC.GetFields(Convert.ToInt32(H_ID.Value));
        int n = 0;
        int i = 0;

        foreach (Field Fields in field)
        {

            Label lnLabel = new Label();
            // Control IDs are built from the field name, so a field named "Price" gets the label
            // ID "Price" and the input ID "txtFPrice". The validators find their control through
            // that same string.
            lnLabel.ID = Fields.FieldName;

            lnLabel.Text = Fields.FieldName;
            lnLabel.Font.Bold = true;

            foreach (Field Fields1 in FC.GetFieldsTypeID(Fields.FieldID))
            {
                if (Fields1.TypeID == 0)
                {
                    CheckBox CheckBox1 = new CheckBox();
                    CheckBox1.ID = "txtF" + Fields.FieldName;

                    // A checkbox is ticked only when the stored value is exactly "Yes", the same
                    // value it posts back.
                    if (strF[i] == "Yes")
                    {
                        CheckBox1.Checked = true;
                    }
                    else
                    {
                        CheckBox1.Checked = false;
                    }

                    CheckBox1.InputAttributes.Add("Value", "Yes");
                    CheckBox1.InputAttributes.Add("Class", "txtF");
                }

                if (Fields1.TypeID == 1)
                {
                    TextBox txtCType = new TextBox();
                    txtCType.ID = "txtF" + Fields.FieldName;
                    txtCType.CssClass = "txtF";
                    txtCType.Width = Unit.Pixel(500);
                    txtCType.Height = Unit.Pixel(75);
                    txtCType.TextMode = TextBoxMode.MultiLine;
                    txtCType.Text = strF[i];


                    RegularExpressionValidator regEx = new RegularExpressionValidator();
                    regEx.ErrorMessage = "Please enter a valid " + Fields.FieldName;
                    regEx.ValidationGroup = "btnNext";
                    regEx.ControlToValidate = "txtF" + Fields.FieldName;
                    regEx.SetFocusOnError = true;
                    // RegularExpressionValidator has to match the whole value. "123" passes and
                    // "12a" fails, while an empty box is left to the RequiredFieldValidator.
                    regEx.ValidationExpression = @"[0-9]+";
                    regEx.Display = ValidatorDisplay.Dynamic;
                    regEx.EnableViewState = true;

                    if (Fields.Required)
                    {
                        RequiredFieldValidator reqField = new RequiredFieldValidator();
                        reqField.ErrorMessage = "Required";
                        reqField.CssClass = "requiredField";
                        reqField.ValidationGroup = "btnNext";
                        reqField.ControlToValidate = "txtF" + Fields.FieldName;
                        reqField.Display = ValidatorDisplay.Dynamic;
                        reqField.EnableViewState = true;
                    }
                }

                if (Fields1.TypeID == 2)
                {

                    TextBox txtCType3 = new TextBox();
                    txtCType3.ID = "txtF" + Fields.FieldName;
                    txtCType3.CssClass = "txtF";

                    if (Fields.Required)
                    {
                        RequiredFieldValidator reqField = new RequiredFieldValidator();
                        reqField.ErrorMessage = "Required";
                        reqField.CssClass = "requiredField";
                        reqField.ValidationGroup = "btnNext";
                        reqField.ControlToValidate = "txtF" + Fields.FieldName;
                        reqField.SetFocusOnError = true;
                        reqField.Display = ValidatorDisplay.Dynamic;
                        reqField.EnableViewState = true;
                    }
                }

                if (Fields1.TypeID == 3)
                {
                    DnnFilePickerUploader txtCType4 = Page.LoadControl("~/controls/filepickeruploader.ascx") as DnnFilePickerUploader;
                    txtCType4.ID = "txtF" + Fields.FieldName;
                    // Type 3 is limited to image extensions. Type 6 further down sets no filter.
                    txtCType4.FileFilter = "jpg,jpeg,gif,png";
                    txtCType4.Attributes.Add("Class", "txtF");
                }

                if (Fields1.TypeID == 4)
                {
                    var ctl = (TextEditor)LoadControl("~/controls/texteditor.ascx");
                    ctl.ID = "txtF" + Fields.FieldName;

                    if (Fields.Required)
                    {
                        RequiredFieldValidator reqField = new RequiredFieldValidator();
                        reqField.ErrorMessage = "Required";
                        reqField.CssClass = "requiredField";
                        reqField.ValidationGroup = "btnNext";
                        reqField.ControlToValidate = "txtF" + Fields.FieldName;
                        reqField.Display = ValidatorDisplay.Dynamic;
                        reqField.EnableViewState = true;
                        reqField.SetFocusOnError = true;
                    }
                }

                if (Fields1.TypeID == 5)
                {
                    TextBox txtCType6 = new TextBox();
                    txtCType6.ID = "txtF" + Fields.FieldName;
                    txtCType6.CssClass = "txtF psform-control txtDate";
                    txtCType6.Attributes.Add("class", "psform-control");

                    if (Fields.Required)
                    {
                        RequiredFieldValidator reqField = new RequiredFieldValidator();
                        reqField.ErrorMessage = "Required";
                        reqField.CssClass = "requiredField";
                        reqField.ValidationGroup = "btnNext";
                        reqField.ControlToValidate = "txtF" + Fields.FieldName;
                        reqField.Display = ValidatorDisplay.Dynamic;
                        reqField.EnableViewState = true;
                    }
                }

                if (Fields1.TypeID == 6)
                {
                    DnnFilePickerUploader txtCType7 = Page.LoadControl("~/controls/filepickeruploader.ascx") as DnnFilePickerUploader;
                    txtCType7.ID = "txtF" + Fields.FieldName;
                    txtCType7.Attributes.Add("Class", "txtF");
                }

                // n and i both go up once per entry, so H_Count ends up with the number of entries
                // returned for all fields.
                n = n + 1;
                i = i + 1;
            }
        }

        H_Count.Value = n.ToString();
    }

    /// <summary>
    /// Binds DGDesign to the fields of the set in H_ID in the order GetFieldsTypeArtOrder returns.
    /// Paging and every change made in the designer call this to refresh.
    /// </summary>
    private void LoadStepDesign()
    {
        FieldsController FC = new FieldsController();
        int FieldSetID = Convert.ToInt32(H_ID.Value);
        IEnumerable<Field> IEF = FC.GetFieldsTypeArtOrder(FieldSetID);

        DGDesign.DataSource = IEF;
        DGDesign.DataBind();
    }

    /// <summary>
    /// Loads the set in H_ID into the add form and switches the heading and button to edit wording.
    /// BAddArt_Click chooses add or update by whether BAddFS.Text contains "Add", so the localized
    /// add caption has to contain that word.
    /// </summary>
    private void LoadStepFSet()
    {
        FieldSetController FSC = new FieldSetController();
        int FieldSetID = Convert.ToInt32(H_ID.Value);
        NewFSHeadlbl.Text = " Edit Field Set";

        FieldSet FS = FSC.GetFieldSetByID(FieldSetID);

        textName.Text = FS.FieldSetName;
        txtDescription.Text = FS.FieldSetDescription;
        txtNumberVersions.Text = FS.Version.ToString();

        BAddFS.Text = "Edit Content Set";
    }

    /// <summary>
    /// Clears and rebinds the set grid and hides the design, add field and add set panels. It does
    /// not show pnlStepOne itself, so callers set that.
    /// </summary>
    private void LoadStepOne()
    {
        FieldSetController FSC = new FieldSetController();

        DataGrid1.DataSource = null;
        DataGrid1.DataBind();

        pnlStepDesign.Visible = pnlStepAddField.Visible = false;
        pnlStepAdd.Visible = false;
        DataGrid1.DataSource = FSC.GetFieldSet();
        DataGrid1.DataBind();
        hdnShowChanges.Value = "false";
    }
    #endregion

    #region Field Options
    protected void FieldOptions_RowDataBound(object sender, GridViewRowEventArgs e)
    {
        // The lookups go by fixed cell positions. The hidden type id sits in cell 2 and the
        // AddOptions link in cell 1.
        HiddenField hdnRowTypeID = e.Row.Cells[2].FindControl("RowTypeID") as HiddenField;

        if (hdnRowTypeID != null)
        {


            // Only field types 8, 10 and 11 show the link to add options. Header and footer rows
            // have no RowTypeID control, so hdnRowTypeID is null there.
            if (hdnRowTypeID.Value == "8" || hdnRowTypeID.Value == "10" || hdnRowTypeID.Value == "11")
            {
                LinkButton lnkAddOptions = e.Row.Cells[1].FindControl("AddOptions") as LinkButton;
                lnkAddOptions.Visible = true;
            }
        }
    }

    /// <summary>
    /// Opens the AddOptions view for the field whose id the link carries as its CommandArgument.
    /// </summary>
    protected void AddOptions_Click(object sender, EventArgs e)
    {
        string fieldId = ((LinkButton)sender).CommandArgument;
        Response.Redirect(Globals.NavigateURL("AddOptions", "mid=" + ModuleId + "&FieldID=" + fieldId));
    }
    #endregion
    /// <summary>
    /// Binds DGArt to the items of the current set. The set comes from the saved query value, for
    /// example saved=7 gives set 7 whatever H_ID holds; when saved is missing or empty, H_ID is
    /// used. If H_ID is empty too, Convert.ToInt32("") throws FormatException.
    /// </summary>
    private void LoadStepShowArt()
    {
        ContentController CC = new ContentController();
        string FSet = Request["saved"];
        int FSetID;

        if (FSet == null || FSet == "")
        {
            FSetID = Convert.ToInt32(H_ID.Value);
        }
        else
        {
            FSetID = Convert.ToInt32(FSet);
        }

        // ActiveC_CheckedChanged falls back to this value when H_ID is empty.
        MyGlobals.FSet = FSetID;

        // "false" lists inactive items as well, newest first. Otherwise only active items are
        // listed, either in their stored sort order with the first column shown or newest first
        // with that column hidden.
        if (hdnShowInactive.Value == "false")
        {
            DGArt.DataSource = CC.GetArticlesNonActiveSort(FSetID, "DESC");
            DGArt.DataBind();
        }
        else
        {
            pnlStepShowArticle.Visible = true;

            if (SortC.Checked)
            {
                DGArt.DataSource = CC.GetArticlesActive(FSetID);
                //Sorted
                DGArt.Columns[0].Visible = true;
            }
            else
            {
                DGArt.DataSource = CC.GetArticlesActiveSort(FSetID, "DESC");
                //No Sorting
                DGArt.Columns[0].Visible = false;
            }

            DGArt.DataBind();
        }

        DGArt.DataBind();
    }
    #region Field

    /// <summary>
    /// Opens the add field form with fresh type and metadata lists. The type placeholder's value is
    /// "-1" and the metadata placeholder's is "0", which BAddField_Click treats as "no metadata".
    /// </summary>
    protected void AddField_Click(object sender, EventArgs e)
    {
        pnlStepOne.Visible = false;
        pnlStepAdd.Visible = false;
        pnlStepDesign.Visible = false;
        pnlStepAddField.Visible = true;
        pnlStepShowArticle.Visible = false;

        FieldTypeController FTC = new FieldTypeController();

        DDAddField.DataSource = FTC.GetTypes();
        DDAddField.DataTextField = "TypeName";
        DDAddField.DataValueField = "TypeID";
        DDAddField.DataBind();
        DDAddField.Items.Insert(0, new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "-1"));
        lblMetadata.Text = Localization.GetString("lblMetadata", LocalResourceFile);

        MetadataController MDC = new MetadataController();

        DDMetadata.DataSource = MDC.GetMetadatas();
        DDMetadata.DataTextField = "Name";
        DDMetadata.DataValueField = "MetadataID";
        DDMetadata.DataBind();
        DDMetadata.Items.Insert(0, new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0"));

        txtNameAddField.Text = "";
    }

    /// <summary>
    /// Adds a field named txtNameAddField to the set in H_ID unless that set already has a field
    /// with the same name. In that case nothing is saved and focus goes back to the name box; for
    /// example, a second "Title" is refused.
    /// </summary>
    protected void BAddField_Click(object sender, EventArgs e)
    {
        ContentController CC = new ContentController();
        FieldsController FC = new FieldsController();
        Field F = new Field();

        if (txtNameAddField.Text != FC.GetFieldByName(txtNameAddField.Text, Convert.ToInt32(H_ID.Value)).FieldName)
        {
            F.FieldName = txtNameAddField.Text;
            F.TypeID = Convert.ToInt32(DDAddField.SelectedValue);
            F.FieldSetID = Convert.ToInt32(H_ID.Value);
            if (ReqC.Checked)
            {
                F.Required = true;
            }
            else
            {
                F.Required = false;
            }

            // CC.AddField and the metadata link run after CreateField and take F.FieldID from F.
            FC.CreateField(F);
            CC.AddField(F.FieldID, F.FieldName, F.TypeID, null, F.FieldSetID);

            // A metadata link is created only when a real metadata entry was picked. "0" is the
            // placeholder.
            if (DDMetadata.SelectedItem.Value != "0")
            {
                MetadataFieldsController MDFC = new MetadataFieldsController();
                MetadataController MDC = new MetadataController();
                Metadata MD = MDC.GetMetadata(Convert.ToInt32(DDMetadata.SelectedItem.Value));
                MetadataField MDF = new MetadataField();
                MDF.FieldID = F.FieldID;
                MDF.MetadataID = MD.MetadataID;
                MDFC.CreateMetadataField(MDF);
            }

            pnlStepDesign.Visible = true;
            LoadStepDesign();

            pnlStepAddField.Visible = false;
        }
        else
        {
            txtNameAddField.Focus();
        }
    }
    #endregion

    #region FSet

    /// <summary>
    /// Creates a new set or updates the one in H_ID, depending on the caption LoadStepFSet leaves
    /// on BAddFS. Both paths save the set with FSetType.blog. A blank version count becomes 5, and
    /// text that is not a number makes Convert.ToInt32 throw FormatException.
    /// </summary>
    protected void BAddArt_Click(object sender, EventArgs e)
    {
        FieldSetController FSC = new FieldSetController();

        if (BAddFS.Text.Contains("Add"))
        {
            FieldSet FS = new FieldSet();

            FS.FieldSetName = textName.Text;
            FS.FieldSetDescription = txtDescription.Text;
            FS.FSetTypeID = (int)FSetType.blog;
            if (txtNumberVersions.Text == "")
            {
                FS.Version = 5;
            }
            else
            {
                FS.Version = Convert.ToInt32(txtNumberVersions.Text);
            }

            FSC.CreateFieldSet(FS);
        }
        else
        {
            FieldSet FS = FSC.GetFieldSetByID(Convert.ToInt32(H_ID.Value));
            FS.FieldSetName = textName.Text;
            FS.FieldSetDescription = txtDescription.Text;
            FS.FSetTypeID = (int)FSetType.blog;
            if (txtNumberVersions.Text == "")
            {
                FS.Version = 5;
            }
            else
            {
                FS.Version = Convert.ToInt32(txtNumberVersions.Text);
            }

            FSC.UpdateType(FS);
        }

        // Goes back to the set list, rebound so the new or renamed set shows up.
        pnlStepOne.Visible = true;
        pnlStepAdd.Visible = false;

        LoadStepOne();
        Utilities.FirstTime(TabModuleId);
    }

    /// <summary>
    /// Saves the field in H_Field from a new Field object. A blank name keeps the stored one, and
    /// the set id comes from the stored field. The type is the dropdown's SelectedIndex, so the
    /// first entry is saved as TypeID 0. ContentController is updated before the field row, and the
    /// metadata link is handled after both.
    /// </summary>
    protected void BEditField_Click(object sender, EventArgs e)
    {
        FieldsController FC = new FieldsController();
        ContentController CC = new ContentController();

        Field F = new Field();
        Field F1 = FC.GetFieldsd(Convert.ToInt32(H_Field.Value));

        F.FieldID = Convert.ToInt32(H_Field.Value);

        if (txtEditFieldName.Text == "")
        {
            F.FieldName = F1.FieldName;
        }
        else
        {
            F.FieldName = txtEditFieldName.Text;
        }

        if (ReqEditC.Checked)
        {
            F.Required = true;
        }
        else
        {
            F.Required = false;
        }

        F.FieldSetID = F1.FieldSetID;

        F.TypeID = Convert.ToInt32(DDEditField.SelectedIndex);
        CC.EditField(F.FieldID, F.FieldName, F.TypeID, F.FieldSetID);

        FC.UpdateFields(F);

        MetadataFieldsController MDFC = new MetadataFieldsController();
        MetadataController MDC = new MetadataController();
        Metadata MD = MDC.GetMetadata(Convert.ToInt32(DDMetadataEdit.SelectedItem.Value));
        MetadataField MDF = null;

        // The existing link is looked up only when a metadata entry was found for the selection.
        // When GetMetadata returns null, MDF stays null and the choice goes on to the
        // create-or-delete branch.
        if (MD != null)
        {
            MDF = MDFC.GetField(F.FieldID);
        }

        MetadataField MDF1 = new MetadataField();

        // Traced cases: with no link and metadata 3 chosen, a link to 3 is created. With no link
        // and "0" chosen, the call deletes by field id. With a link and a real choice, the link is
        // pointed at the chosen metadata.
        if (MDF == null)
        {
            if (DDMetadataEdit.SelectedItem.Value != "0")
            {
                MDF1.FieldID = F.FieldID;
                MDF1.MetadataID = MD.MetadataID;
                MDFC.CreateMetadataField(MDF1);
            }
            else
            {
                MDFC.DeleteMetadataField(F.FieldID);
            }

        }
        else
        {
            MDF.FieldID = F.FieldID;
            MDF.MetadataID = MD.MetadataID;
            MDFC.UpdateMetadataFields(MDF);
        }

        pnlStepDesign.Visible = true;
        LoadStepDesign();

        pnlStepEditField.Visible = false;
        pnlStepAddField.Visible = false;
    }
    #endregion

    #region Article

    /// <summary>
    /// Hides the set list. No other panel is shown.
    /// </summary>
    protected void BAddCType_Click(object sender, EventArgs e)
    {
        pnlStepOne.Visible = false;
    }

    /// <summary>
    /// Opens the AddContent view to create a new item in the set in H_ID.
    /// </summary>
    protected void BAddArtN_Click(object sender, EventArgs e)
    {
        int FieldSetID = Convert.ToInt32(H_ID.Value);

        Response.Redirect(Globals.NavigateURL("AddContent", "mid=" + ModuleId + "&FieldSetID=" + FieldSetID));
    }

    /// <summary>
    /// Creates an inactive item with every other property left at its default, then goes back to
    /// the set list.
    /// </summary>
    protected void BAddArtName_Click(object sender, EventArgs e)
    {
        ContentController CC = new ContentController();
        ContentData CD = new ContentData();
        CD.Active = 0;
        CC.CreateArticles(CD);

        pnlStepOne.Visible = true;
        pnlStepAdd.Visible = false;

        LoadStepOne();
    }

    /// <summary>
    /// Rebinds the item list when ActiveC changes. Checked lists inactive items as well and stores
    /// "false" in hdnShowInactive, unchecked lists active items only and stores "true". Both paths
    /// use the newest-first lists and ignore SortC. An empty H_ID is refilled from MyGlobals.FSet.
    /// </summary>
    protected void ActiveC_CheckedChanged(object sender, EventArgs e)
    {
        hdnShowChanges.Value = "true";

        if (ActiveC.Checked)
        {

            DGArt.DataSource = null;

            ContentController CC = new ContentController();

            if (H_ID.Value == "")
            {
                H_ID.Value = MyGlobals.FSet.ToString();
            }

            DGArt.DataSource = CC.GetArticlesNonActiveSort(Convert.ToInt32(H_ID.Value), "DESC");

            DGArt.DataBind();

            ActiveC.Checked = true;
            hdnShowInactive.Value = "false";

        }
        else
        {
            if (H_ID.Value == "")
            {
                H_ID.Value = MyGlobals.FSet.ToString();
            }

            DGArt.DataSource = null;

            ContentController CC = new ContentController();

            int FieldSetID = Convert.ToInt32(H_ID.Value);

            DGArt.DataSource = CC.GetArticlesActiveSort(Convert.ToInt32(H_ID.Value), "DESC");

            DGArt.DataBind();

            ActiveC.Checked = false;
            hdnShowInactive.Value = "true";

        }
    }

    /// <summary>
    /// Builds the Article document for a field set, each field holding its value from strF by
    /// position. Field id 7, name Title and type 2 in set 3 with value "Hi" give &lt;Article
    /// FieldSetID="3"&gt;&lt;Field FieldID="7" FieldName="Title" TypeID="2"&gt;Hi&lt;/Field&gt;&lt;/Article&gt;.
    /// </summary>
    protected string createxml(int FieldSetID, IEnumerable<Field> IF, string[] strF)
    {
        // Indented output puts each Field element on its own line inside Article.
        XmlWriterSettings settings = new XmlWriterSettings();
        settings.Indent = true;

        StringBuilder stringXml = new StringBuilder();

        using (XmlWriter xmlWriter = XmlWriter.Create(stringXml, settings))
        {
            // WriteStartDocument(true) adds standalone="yes" to the declaration. Because the
            // writer targets a StringBuilder, the declared encoding is utf-16.
            xmlWriter.WriteStartDocument(true);
            xmlWriter.WriteStartElement("Article");
            xmlWriter.WriteAttributeString("FieldSetID", Convert.ToString(FieldSetID));

            int i = 0;

            // strF is read by position, so it needs at least one value per field in IF. Values go
            // through WriteString, which escapes them, so "a<b" is stored as "a&lt;b".
            foreach (var Fields in IF)
            {
                if (Fields.FieldID == Fields.FieldID)
                {
                    xmlWriter.WriteStartElement("Field");
                    xmlWriter.WriteAttributeString("FieldID", Convert.ToString(Fields.FieldID));
                    xmlWriter.WriteAttributeString("FieldName", Convert.ToString(Fields.FieldName));
                    xmlWriter.WriteAttributeString("TypeID", Convert.ToString(Fields.TypeID));
                    xmlWriter.WriteString(strF[i]);
                    xmlWriter.WriteEndElement();

                    i = i + 1;
                }
                else
                {
                    xmlWriter.WriteStartElement("Field");
                    xmlWriter.WriteAttributeString("FieldID", Convert.ToString(Fields.FieldID));
                    xmlWriter.WriteAttributeString("FieldName", Convert.ToString(Fields.FieldName));
                    xmlWriter.WriteString(strF[i]);
                    xmlWriter.WriteEndElement();
                    i = i + 1;
                }
            }
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndDocument();
            xmlWriter.Close();
        }
        return stringXml.ToString();
    }

    /// <summary>
    /// Creates an inactive item in the set in H_ID. StartDT is the current time and EndDT is today
    /// at midnight, so at 14:30 the item gets StartDT 14:30 and EndDT 00:00 of the same day.
    /// </summary>
    protected void BAddArticle_Click(object sender, EventArgs e)
    {
        ContentController CC = new ContentController();

        ContentData CD1 = new ContentData();

        CD1.Active = 0;
        CD1.StartDT = DateTime.Now;
        CD1.EndDT = DateTime.Today;
        CD1.PortalID = PortalAlias.PortalID;
        CD1.CreatedDT = System.DateTime.Today;
        CD1.CreatedBy = UserInfo.UserID;
        CD1.LastModifiedBy = UserInfo.UserID;
        CD1.LastModifiedDT = DateTime.Now;
        CD1.FieldSetID = Convert.ToInt32(H_ID.Value);

        CC.CreateArticles(CD1);

        pnlStepShowArticle.Visible = true;
    }



    /// <summary>
    /// Rebuilds the XML of the item in H_Content against the current fields of the set in H_ID,
    /// saves it as active and reloads the item list.
    /// </summary>
    protected void BAddEditContentField_Click(object sender, EventArgs e)
    {
        ContentController CC = new ContentController();

        string[] input = new string[] { };

        FieldsController FC = new FieldsController();

        ContentData CD1 = CC.GetArticlesAct(Convert.ToInt32(H_Content.Value));

        // The stored row is updated, so title, URL, module, sort and metadata are kept.
        ContentData CD = CD1;

        IEnumerable<Field> IF = FC.GetFields(Convert.ToInt32(H_ID.Value));
        // The item's stored values, by field, go back into the rebuilt XML.
        Dictionary<int, string> stored = CD1.ContentXML == null ? new Dictionary<int, string>() : Utilities.getFieldsFromXml(CD1.ContentXML, CD1.FieldSetID);
        // Each current field gets its stored value, or "" if it has none. With stored {7:"Hi"} and
        // fields 7 and 9, input is ["Hi", ""], and values of fields no longer in the set are
        // dropped.
        input = IF.Select(f => stored.ContainsKey(f.FieldID) ? stored[f.FieldID] : "").ToArray();

        CD.ContentID = Convert.ToInt32(H_Content.Value);

        CD.ContentXML = createxml(Convert.ToInt32(H_ID.Value), IF, input);

        CD.Active = 1;
        CD.StartDT = CD1.StartDT;
        CD.EndDT = CD1.EndDT;
        CD.PortalID = CD1.PortalID;
        CD.CreatedDT = CD1.CreatedDT;
        CD.CreatedBy = CD1.CreatedBy;
        CD.LastModifiedBy = UserInfo.UserID;
        CD.LastModifiedDT = DateTime.Now;
        CD.FieldSetID = Convert.ToInt32(H_ID.Value);

        CC.UpdateArticles(CD);

        pnlStepShowArticle.Visible = true;

        LoadStepShowArt();
    }

    protected void BSave_Click(object sender, EventArgs e)
    {
    }
    #endregion

    #region Events

    protected void DDListParent_SelectedIndexChanged(object sender, EventArgs e)
    {
        CategoriesController CC = new CategoriesController();
    }

    protected void DDListChild_SelectedIndexChanged(object sender, EventArgs e)
    {
    }
    #endregion

    #region Paging
    /// <summary>
    /// PageIndex must be set before rebinding, because the grid shows the page it holds at bind
    /// time.
    /// </summary>
    protected void DataGrid1_PageIndexChanged(object source, GridViewPageEventArgs e)
    {
        FieldSetController FSC = new FieldSetController();

        DataGrid1.PageIndex = e.NewPageIndex;
        DataGrid1.DataSource = FSC.GetFieldSet();
        DataGrid1.DataBind();
    }

    /// <summary>
    /// Rebinding through LoadStepDesign keeps the designer's data source in one place.
    /// </summary>
    protected void DGDesign_PageIndexChanged(object source, GridViewPageEventArgs e)
    {
        DGDesign.PageIndex = e.NewPageIndex;
        LoadStepDesign();
    }
    #endregion

    #region Exit Buttons
    /// <summary>
    /// Same target as btnExit: the module's page with no control key.
    /// </summary>
    protected void BExitTabID_Click(object sender, EventArgs e)
    {
        Response.Redirect(Globals.NavigateURL(TabId));
    }
    #endregion

    #region Validation

    /// <summary>
    /// Server check that a field name is not already used in the set in H_ID. It reads the edit box
    /// while the edit panel is visible and the add box otherwise. The name is valid when the field
    /// GetFieldByName returns has a different name, and != compares ordinally and case-sensitively.
    /// </summary>
    protected void TextValidate(object source, ServerValidateEventArgs args)
    {
        ContentController CC = new ContentController();
        FieldsController FC = new FieldsController();
        Field F = new Field();

        if (pnlStepEditField.Visible)
        {
            if (txtEditFieldName.Text != FC.GetFieldByName(txtEditFieldName.Text, Convert.ToInt32(H_ID.Value)).FieldName)
            {
                args.IsValid = true;
            }
            else
            {
                args.IsValid = false;
            }

        }
        else
        {
            if (txtNameAddField.Text != FC.GetFieldByName(txtNameAddField.Text, Convert.ToInt32(H_ID.Value)).FieldName)
            {
                args.IsValid = true;
            }
            else
            {
                args.IsValid = false;
            }
        }
    }

    /// <summary>
    /// Same name check as TextValidate, but it always reads the edit box.
    /// </summary>
    protected void TextValidateEdit(object source, ServerValidateEventArgs args)
    {
        ContentController CC = new ContentController();
        FieldsController FC = new FieldsController();
        Field F = new Field();

        if (txtEditFieldName.Text != FC.GetFieldByName(txtEditFieldName.Text, Convert.ToInt32(H_ID.Value)).FieldName)
        {
            args.IsValid = true;
        }
        else
        {
            args.IsValid = false;
        }
    }

    #endregion



    protected void DGArt_PageIndexChanging(object sender, GridViewPageEventArgs e)
    {
        ContentController CC = new ContentController();

        // The new page index is set and the selection cleared before the grid is rebound from the
        // same lists LoadStepShowArt uses. Here the set always comes from H_ID.
        DGArt.PageIndex = e.NewPageIndex;
        DGArt.SelectedIndex = -1;
        DGArt.DataSource = null;

        // "false" lists the inactive items too, as in LoadStepShowArt.
        if (hdnShowInactive.Value == "false")
        {
            DGArt.DataSource = CC.GetArticlesNonActiveSort(Convert.ToInt32(H_ID.Value), "DESC");
        }
        else if (!SortC.Checked)
        {
            DGArt.DataSource = CC.GetArticlesActiveSort(Convert.ToInt32(H_ID.Value), "DESC");
        }
        else
        {
            DGArt.DataSource = CC.GetArticlesActive(Convert.ToInt32(H_ID.Value));
        }

        DGArt.DataBind();
    }

    protected void DGArt_OnRowDataBound(object sender, GridViewRowEventArgs e)
    {
        // Header and footer rows are skipped, so only item rows are decoded.
        if (e.Row.RowType == DataControlRowType.DataRow)
        {

            #region Photo
            // Cells whose text contains an encoded non-breaking space are decoded back to markup
            // so the content renders as HTML. For example, "&lt;b&gt;" becomes "<b>".
            if (e.Row.Cells[0].Text.Contains("nbsp;"))
            {
                e.Row.Cells[0].Text = e.Row.Cells[0].Text.Replace("&lt;", "<").Replace("&gt;", ">").Replace("&amp;", "&");
            }
            #endregion Photo

        }
    }

    /// <summary>
    /// Rebinds the item list when SortC changes and stores the set id in MyGlobals.FSet. Without a
    /// saved query value the set comes from H_ID. When saved is present, the list that includes
    /// inactive items reads the set from saved, while the active lists read H_ID.
    /// </summary>
    protected void SortC_CheckedChanged(object sender, EventArgs e)
    {
        ContentController CC = new ContentController();

        string FSet = Request["saved"];
        if (FSet == null || FSet == "")
        {
            int FSetID = Convert.ToInt32(H_ID.Value);

            if (FSet != "")
            {
                FSet = FSetID.ToString();
            }

            if (hdnShowInactive.Value == "false")
            {
                DGArt.DataSource = CC.GetArticlesNonActiveSort(Convert.ToInt32(H_ID.Value), "DESC");
                DGArt.DataBind();
            }
            else
            {
                pnlStepShowArticle.Visible = true;

                if (SortC.Checked)
                {
                    DGArt.DataSource = CC.GetArticlesActive(Convert.ToInt32(H_ID.Value));
                    //Sorted
                    DGArt.Columns[0].Visible = true;
                }
                else
                {
                    DGArt.DataSource = CC.GetArticlesActiveSort(Convert.ToInt32(H_ID.Value), "DESC");
                    //No Sorting
                    DGArt.Columns[0].Visible = false;
                }

                DGArt.DataBind();
            }

            DGArt.DataBind();

            MyGlobals.FSet = FSetID;
        }
        else
        {

            // Page_Load copies saved into H_ID on the first load, so in this branch saved and H_ID
            // normally hold the same set id.
            if (hdnShowInactive.Value == "false")
            {

                DGArt.DataSource = CC.GetArticlesNonActive(Convert.ToInt32(FSet));
                DGArt.DataBind();
            }
            else
            {
                DGArt.DataSource = null;

                pnlStepShowArticle.Visible = true;

                if (SortC.Checked)
                {
                    DGArt.DataSource = CC.GetArticlesActive(Convert.ToInt32(H_ID.Value));
                    //Sorted
                    DGArt.Columns[0].Visible = true;
                }
                else
                {
                    DGArt.DataSource = CC.GetArticlesActiveSort(Convert.ToInt32(H_ID.Value), "DESC");
                    //No Sorting
                    DGArt.Columns[0].Visible = false;
                }

                DGArt.DataBind();
            }

            DGArt.DataBind();


            MyGlobals.FSet = Convert.ToInt32(FSet);
        }
    }
    /// <summary>
    /// Filters the item grid of the set in H_ID by the categories selected in DDCategories, showing
    /// the first column. If nothing is selected, the grid is left as it was.
    /// </summary>
    protected void BCategories_Click(object sender, EventArgs e)
    {

        string result = "";
        // One table collects the CatID of every selected category for the category filter.
        DataTable table = new DataTable();
        table.Columns.Add("CatID", typeof(int));

        foreach (ListItem item in DDCategories.Items)
        {
            if (item.Selected)
            {
                result += item.Text + " " + item.Value + "\\n";
                // The value is added as a string and DataTable converts it to the int column. A
                // value that is not a number throws when the row is added.
                table.Rows.Add(item.Value);

                ContentController CC = new ContentController();

                // The grid is rebound for each selected category, so after the loop it shows the
                // result for all the selected ones.
                DGArt.DataSource = null;
                DGArt.DataBind();

                DGArt.DataSource = CC.GetContentByCategorySortSP(true, -1, table, -1, Convert.ToInt32(H_ID.Value), 1,-1,0);
                DGArt.Columns[0].Visible = true;
                DGArt.DataBind();
            }
        }
    }
}
}
