/*
 * Manages the stored versions of one content item, whose id comes from the query string. A grid
 * lists the versions, capped by the fieldset's Version setting or by 5 when that setting is null.
 * The grid's update command previews one version's fields, its delete command removes a version,
 * and its edit command restores a version. A restore first saves the current content as a new
 * version, dropping one version when the cap is reached, and then writes the old version's values
 * over the live content. The row command handler stores the clicked version id in H_ID before
 * those handlers run. H_FSet holds a fieldset id, which is passed on when the user leaves.
 */
namespace GaldeNo.Modules.ContentPro
{
    using System;
    using System.Data;
    using System.Collections;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.HtmlControls;
    using DotNetNuke;
    using System.Collections.Generic;

    using DotNetNuke.Web.Client.ClientResourceManagement;
    using DotNetNuke.Entities.Modules.Actions;
    using DotNetNuke.Services.Exceptions;
    using DotNetNuke.Entities.Modules;
    using System.Linq;
    using galdeno.Modules.ContentPro;
    using galdeno.Modules.ContentPro.Components;
    using Version = galdeno.Modules.ContentPro.Components.Version;


    public partial class Versions : ContentProModuleBase
    {
       
        #region Event Handlers
        protected void Page_Load(object sender, EventArgs e)
        {
            // localized resources = content
            TitleNumVersionslbl.Text = DotNetNuke.Services.Localization.Localization.GetString("TitleNumVersionslbl", LocalResourceFile);
            VersionsHeadlbl.Text = DotNetNuke.Services.Localization.Localization.GetString("VersionsHeadlbl", LocalResourceFile);
            BRExit.Text = DotNetNuke.Services.Localization.Localization.GetString("BRExit", LocalResourceFile);
        
            PreviewHeadlbl.Text = DotNetNuke.Services.Localization.Localization.GetString("PreviewHeadlbl", LocalResourceFile);
            BRPreview.Text = DotNetNuke.Services.Localization.Localization.GetString("BRPreview", LocalResourceFile);

            //Register StyleSheets
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, ControlPath + "admin.css");
            //Bootstrap
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, ControlPath + "includes/bootstrap/css/bootstrap.min.css");
            ClientResourceManager.RegisterScript(this.Parent.Page, ControlPath + "includes/bootstrap/js/bootstrap.min.js");
            ClientResourceManager.RegisterScript(this.Parent.Page, ControlPath + "includes/tooltipster/js/tooltipster.bundle.min.js");
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, ControlPath + "includes/tooltipster/css/tooltipster.bundle.min.css");
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, ControlPath + "includes/tooltipster/css/plugins/tooltipster/sideTip/themes/tooltipster-sideTip-light.min.css");


            // A missing id query value converts to 0, so GetArticlesAct is then asked for content
            // 0.
            if (!IsPostBack)
            {
                int contentId = Convert.ToInt32(Request["id"]);

                ContentController c = new ContentController();
                FieldSetController fs = new FieldSetController();

                H_FSet.Value = c.GetArticlesAct(contentId).FieldSetID.ToString();
                // Version on the fieldset is the cap on how many versions are listed; null falls
                // back to 5.
                int? maxVersion = fs.GetFieldSetByID(Convert.ToInt32(H_FSet.Value)).Version;
                if (maxVersion == null)
                {
                    maxVersion = 5;
                }
                // Take keeps the first maxVersion entries in the order GetVersionsByContentID
                // returns them; with 8 stored and a cap of 3, three rows are shown.
                var versionsCollection = c.GetVersionsByContentID(contentId).Take(Convert.ToInt32(maxVersion));
                DGVersions.DataSource = versionsCollection;
                DGVersions.DataBind();

                // Each pass overwrites H_FSet, so it ends holding the fieldset of the last listed
                // version.
                foreach (Version v in versionsCollection)
                {
                    H_FSet.Value = v.FieldSetID.ToString();
                }

                if(versionsCollection.Count() != 0) {

                    // This null check reads the fieldset now in H_FSet, while the number shown is
                    // the cap computed above.
                    if (fs.GetFieldSetByID(Convert.ToInt32(H_FSet.Value)).Version == null)
                    {
                        NumVersionslbl.Text = ": " + 5;
                    }
                    else
                    {
                        NumVersionslbl.Text = ": " + maxVersion;
                    }
                }
                else
                {
                    TitleNumVersionslbl.Visible = false;
                    NumVersionslbl.Text = "No versions";
                }
                    
            }

            // Runs on every request and before any grid event handler, so the preview panel is
            // hidden unless the update handler shows it again later in the same postback.
            pnlStepPreview.Visible = false;

        }


        /// <summary>
        /// The grid's update command serves as the preview. It builds label pairs into PHPreview:
        /// the title first, then one pair for each field of the version's fieldset, in the order
        /// GetFields returns them.
        /// </summary>
        protected void DGVersions_UpdatingCommand(object sender, GridViewUpdateEventArgs e)
        {
            pnlStepPreview.Visible = true;
            pnlStepViewVersions.Visible = false;

            int versionId = Convert.ToInt32(H_ID.Value);
            int contentId = Convert.ToInt32(Request["id"]);

            ContentController c = new ContentController();
            FieldsController fc = new FieldsController();

            Version v = c.GetVersionsByID(versionId);

            Label lbl = new System.Web.UI.WebControls.Label();
            lbl.ID = "Title";
            lbl.Text = "Title: ";
            lbl.CssClass = "pslabel";
            Label lblV = new System.Web.UI.WebControls.Label();
            lblV.ID = "TitleV";
            lblV.Text = v.Title;
            lblV.CssClass = "";
            PHPreview.Controls.Add(lbl);
            PHPreview.Controls.Add(lblV);
            PHPreview.Controls.Add(new LiteralControl("<br />"));

            // Fields come from the version's own fieldset, so a version saved under another
            // fieldset is shown with that fieldset's fields.
            IEnumerable<Field> fields = fc.GetFields(v.FieldSetID);

            int i = 0;

            Dictionary<int, string> fieldDict = null;
            string content = "";
            // The version's XML is parsed into values keyed by FieldID; a field with no entry is
            // shown with an empty value.
            fieldDict = Utilities.getFieldsFromXml(v.ContentXML, v.FieldSetID);

            foreach (Field f in fields)
            {
                if (fieldDict.ContainsKey(f.FieldID))
                {
                    content = fieldDict[f.FieldID];
                }
                else
                {
                    content = "";
                }

                lbl = new System.Web.UI.WebControls.Label();
                // Control IDs are the FieldID and FieldID plus "_Value", which stay unique within
                // the placeholder as long as field ids differ.
                lbl.ID = f.FieldID.ToString();
                lbl.Text = f.FieldName + ": ";
                lbl.CssClass = "pslabel";
                lblV = new System.Web.UI.WebControls.Label();
                lblV.ID = f.FieldID + "_Value";
                lblV.Text = content;
                lblV.CssClass = "";
                // These controls are added only in this handler, so they exist for this response
                // only and are not rebuilt on later postbacks.
                PHPreview.Controls.Add(lbl);
                PHPreview.Controls.Add(lblV);
                PHPreview.Controls.Add(new LiteralControl("<br />"));

                i++;

            }



        }

        protected void DGVersions_DeleteCommand(object source, GridViewDeleteEventArgs e)
        {
            int versionId = Convert.ToInt32(H_ID.Value);
            int contentId = Convert.ToInt32(Request["id"]);

            ContentController ct = new ContentController();
            // The version to delete comes from H_ID, set by the row command handler.
            Version v = ct.GetVersionsByID(versionId);
            ct.DeleteVersion(v);

            DGVersions.DataSource = null;
            DGVersions.DataBind();
            // The rebind after a delete lists all versions, without the cap used by Page_Load.
            IEnumerable<Version> versionsCollection = ct.GetVersionsByContentID(contentId);
            DGVersions.DataSource = versionsCollection;
            DGVersions.DataBind();


            // Shows the delete notice and hides the restore notice, since both share the same
            // area.
            DeleteAlert.Visible = true;
            SuccessAlert.Visible = false;
            Utilities.FirstTime(TabModuleId);
        }

        /// <summary>
        /// The grid's edit command restores the version in H_ID. The current content is first saved
        /// as a new version, then overwritten with the chosen version's values.
        /// </summary>
        protected void DGVersions_DesignCommand(object source, GridViewEditEventArgs e)
        {

            int versionId = Convert.ToInt32(H_ID.Value);
            int contentId = Convert.ToInt32(Request["id"]);
            ContentController c = new ContentController();
            FieldSetController fsc = new FieldSetController();

            //Create a version with the data in the submitted content data
            ContentData ActData = c.GetArticlesAct(contentId);
            int? MaxVersions = fsc.GetFieldSetByID(ActData.FieldSetID).Version;
            if (MaxVersions == null)
            {
                MaxVersions = 5;
            }


            Version ActVersion = c.GetVersionsByID(versionId);
                Version NewVersion = new Version();

                // The snapshot is taken before MatchContentVersion, which writes the old version's
                // values into ActData itself.
                NewVersion = Helper.MatchVersionContent(NewVersion, ActData);

            //Check that the version count is not the max version
            var versionCountCol = c.GetVersionsByContentID(contentId).Take(Convert.ToInt32(MaxVersions));
            int versionsCount = versionCountCol.Count();
            // Count is taken over at most MaxVersions entries, so it reaches MaxVersions exactly
            // when the cap is full.
            if (versionsCount >= MaxVersions)
            {
                //Take last version
                Version v = c.GetVersionsByContentID(contentId).Take(Convert.ToInt32(MaxVersions)).Last();
                // The new number is one more than the first listed version's VersionNum.
                NewVersion.VersionNum = c.GetVersionsByContentID(contentId).Take(Convert.ToInt32(MaxVersions)).First().VersionNum + 1;
                //Delete last version
                c.DeleteVersion(v);
                //Create a version with the new data
                NewVersion.LastModifiedDT = DateTime.Now;
                c.CreateVersion(NewVersion);
            }
            else
            {
                //just create a new version
                NewVersion.VersionNum = c.GetVersionsByContentID(contentId).Take(Convert.ToInt32(MaxVersions)).First().VersionNum + 1;
                NewVersion.LastModifiedDT = DateTime.Now;
                c.CreateVersion(NewVersion);
            }

            //Insert old version into the master data controller

            ContentData CD = new ContentData();


            
            // Copies the chosen version over the current content and saves it as the live content.
            CD = MatchContentVersion(ActData, ActVersion, contentId);
            c.UpdateArticles(CD);

            DGVersions.DataSource = null;
            DGVersions.DataBind();

            // Rebinds with the same cap as Page_Load, so the new snapshot and the restored list
            // show together.
            var versionsCol = c.GetVersionsByContentID(contentId).Take(Convert.ToInt32(MaxVersions));
            DGVersions.DataSource = versionsCol;
            DGVersions.DataBind();


            SuccessAlert.Visible = true;
            DeleteAlert.Visible = false;
        }

        /// <summary>
        /// Writes a version's values onto d and returns the same instance; members not assigned
        /// here keep d's values.
        /// </summary>
        public static ContentData MatchContentVersion(ContentData d, Version NewVersion, int ContentID)
        {
            // The ContentID parameter is assigned first and then replaced by the version's own
            // ContentID, so the stored value ends as the version's.
            d.ContentID = ContentID;
            d.Active = NewVersion.Active;
            d.ContentID = NewVersion.ContentID;
            d.ContentXML = NewVersion.ContentXML;
            d.CreatedBy = NewVersion.CreatedBy;
            d.CreatedDT = NewVersion.CreatedDT;
            d.EndDT = NewVersion.EndDT;
            d.FieldSetID = NewVersion.FieldSetID;
            d.LastModifiedBy = NewVersion.LastModifiedBy;
            d.LastModifiedDT = NewVersion.LastModifiedDT;
            d.MetaDescription = NewVersion.MetaDescription;
            d.MetaKeywords = NewVersion.MetaKeywords;
            d.MetaTitle = NewVersion.MetaTitle;
            d.ModuleID = NewVersion.ModuleID;
            d.PortalID = NewVersion.PortalID;
            d.Sort = NewVersion.Sort;
            d.StartDT = NewVersion.StartDT;
            d.Title = NewVersion.Title;
            d.Url = NewVersion.Url;
            return d;
        }

        protected void DGVersions_PageIndexChanged(object source, GridViewPageEventArgs e)
        {
        }

        protected void DGVersions_ItemCommand(object source, GridViewCommandEventArgs e)
        {
            // The row index in the command argument becomes the row's data key, the version id,
            // which the update, delete and edit handlers read from H_ID.
            int index = int.Parse(e.CommandArgument.ToString());
            var VersionID = (int)this.DGVersions.DataKeys[index].Value;
            H_ID.Value = Convert.ToString(VersionID);
        }

        protected void BRExit_Click(object sender, EventArgs e)
        {
        
            // Leaves for the module's Admin control, passing the module id and the fieldset id
            // held in H_FSet as the saved value.
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL("Admin", "mid=" + ModuleId + "&saved=" + H_FSet.Value));
        }


        /// <summary>
        /// Closes the preview, shows the grid again and rebinds it to all versions, without the
        /// cap.
        /// </summary>
        protected void BRPreview_Click(object sender, EventArgs e)
        {
            int contentId = Convert.ToInt32(Request["id"]);

            ContentController c = new ContentController();
  
            pnlStepPreview.Visible = false;
            pnlStepViewVersions.Visible = true;


            DGVersions.DataSource = null;
            DGVersions.DataBind();
            IEnumerable<Version> versionsCol = c.GetVersionsByContentID(contentId);
            DGVersions.DataSource = versionsCol;
            DGVersions.DataBind();

        }


        #endregion
    }
}
