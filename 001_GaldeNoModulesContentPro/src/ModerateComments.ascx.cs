/*
 * Moderates comments. Staff filter comments by fieldset, title option and search text, page
 * through the results, toggle approval, edit a comment's text or mark it deleted. The filtered
 * list and the edit view are two panels, and only one is visible at a time. Two hidden fields
 * carry state between postbacks: H_FSet holds the chosen fieldset id for every filter query, and
 * H_ID holds the comment id of the row last clicked. The grid's row command handler must fill H_ID
 * before the edit and delete handlers read it, and GridView raises that row command before its
 * edit and delete events.
 */
namespace GaldeNo.Modules.ContentPro
{
    using System;
    using System.Data;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.HtmlControls;
    using DotNetNuke;
    using DotNetNuke.Services.Exceptions;
    using galdeno.Modules.ContentPro;
    using galdeno.Modules.ContentPro.Components;
    using DotNetNuke.Web.Client.ClientResourceManagement;

    public partial class ModerateComments : ContentProModuleBase
    {
        #region Event Handlers

        protected void Page_Load(object sender, EventArgs e)
        {
            // Registered on every request, postbacks included, so the admin styles are always
            // present.
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, ControlPath + "admin.css");
            try
            {
                // The dropdown keeps its items in view state, so it is filled only on the first
                // load.
                if (!IsPostBack)
                {
                    FieldSetController fc = new FieldSetController();
                    DDFieldSetComments.DataSource = fc.GetFieldSet();
                    DDFieldSetComments.DataValueField = "FieldSetID";
                    DDFieldSetComments.DataTextField = "FieldSetName";
                    DDFieldSetComments.DataBind();
                    // The placeholder is inserted after DataBind so that it stays at index 0 with
                    // value "0".
                    DDFieldSetComments.Items.Insert(0, new ListItem(DotNetNuke.Services.Localization.Localization.GetString("PleaseSelect", LocalResourceFile), "0"));

                    // Generate Localized Resources
                    BSearchComment.Text = DotNetNuke.Services.Localization.Localization.GetString("BSearchComment", LocalResourceFile);
                    ModerateCommentslbl.Text =DotNetNuke.Services.Localization.Localization.GetString("ModerateCommentslbl", LocalResourceFile);

                    pnlStepEdit.Visible = false;
                    CommentsController cc = new CommentsController();
             
                    // Seeds H_FSet from the dropdown's current value, which on a fresh list is the
                    // placeholder's "0", so later Convert.ToInt32 calls on it have a number to
                    // parse.
                    if (H_FSet.Value == null || H_FSet.Value == "")
                    {
                        H_FSet.Value = DDFieldSetComments.SelectedValue;
                    }
                }
            }
             catch (Exception exc) //Module failed to load
             {
                Exceptions.LogException(exc);
             }
        }


        #endregion

        /// <summary>
        /// The row index in e is not used; the comment comes from H_ID, which the row command
        /// handler set just before this event.
        /// </summary>
        protected void Grid_DesignCommand(object source, GridViewEditEventArgs e)
        {
            EditModerateCommentslbl.Text = DotNetNuke.Services.Localization.Localization.GetString("EditModerateCommentslbl", LocalResourceFile);
            pnlStepEdit.Visible = true;
            pnlStepOne.Visible = false;

            int comID = Convert.ToInt32(H_ID.Value);


            CommentsController cc = new CommentsController();
            Comments c = cc.GetCommentsN(comID);


            // InnerText is HTML-encoded when it is rendered, while the labels below are encoded
            // explicitly with HtmlEncode.
            CommentArea.InnerText = c.Comment;
            Editlbl.Text = HttpUtility.HtmlEncode(c.Author) + " said on " + c.LastModifiedOnDate;
            EmailEdit.Text = "Email: "; EmailEditlbl.Text = HttpUtility.HtmlEncode(c.Email);
            WebsiteEdit.Text = "Website: "; WebsiteEditlbl.Text = HttpUtility.HtmlEncode(c.Website);
            IPEdit.Text = "IP Address: "; IPEditlbl.Text = HttpUtility.HtmlEncode(c.IP);

        }

        /// <summary>
        /// Marks the comment deleted by setting IsDeleted instead of removing the row, so it leaves
        /// the non-deleted list.
        /// </summary>
        protected void Grid_DeleteCommand(object source, GridViewDeleteEventArgs e)
        {
           
            int comID = Convert.ToInt32(H_ID.Value);
            CommentsController cc = new CommentsController();
            Comments c = cc.GetCommentsN(comID);
            c.IsDeleted = true;
            cc.UpdateComments(c);
            
            // Binding null first clears the grid before the fresh list is bound.
            DGModerateComment.DataSource = null;
            DGModerateComment.DataBind();

            // Rebinds to all non-deleted comments ordered by date, not to the current filter.
            DGModerateComment.DataSource = cc.GetAllCommentsOrderedByDateNotDeleted();
            DGModerateComment.DataBind();
        }

        protected void DataGrid1_ItemCommand(object source, GridViewCommandEventArgs e)
        {
            // Pager clicks carry a page argument such as "Next" rather than a row index, so they
            // are skipped before int.Parse.
            if (e.CommandName == "Page") return;
            int index = int.Parse(e.CommandArgument.ToString());
            // Turns the clicked row's index into its data key, the comment id, and stores it for
            // the edit and delete handlers.
            int comID = (int)DGModerateComment.DataKeys[index].Value;
            H_ID.Value = Convert.ToString(comID);
        }

        protected void DataGrid1_PageIndexChanged(object source, GridViewPageEventArgs e)
        {
            CommentsController cc = new CommentsController();
            DGModerateComment.PageIndex = e.NewPageIndex;
            // Re-runs the same filter as the search, using the fieldset from H_FSet, the title
            // dropdown's index rather than its value, and the search text, so the new page matches
            // the current filter.
            DGModerateComment.DataSource = cc.GetFilterComments(Convert.ToInt32(H_FSet.Value), DDTitleComments.SelectedIndex, Commentstxt.Text);
            DGModerateComment.DataBind();
        }

        protected void CheckBox1_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox cb = (CheckBox)sender;
            // Each approval checkbox carries its comment id in its Text, and that id is used to
            // reload the comment here.
            int comID = Convert.ToInt32(cb.Text);
            CommentsController cc = new CommentsController();
            Comments c = cc.GetCommentsN(comID);
            // The Approved flag mirrors the checkbox, and the change is saved at once.
            if (cb.Checked)
            {
                c.Approved = true;
            }
            else
            {
                c.Approved = false;
            }
            cc.UpdateComments(c);
        }

        /// <summary>
        /// Cancels the edit without saving, returns to the list and rebinds to all non-deleted
        /// comments.
        /// </summary>
        protected void BREdit_Click(object sender, EventArgs e)
        {
            pnlStepEdit.Visible = false;
            pnlStepOne.Visible = true;

            CommentsController cc = new CommentsController();
            DGModerateComment.DataSource = null;
            DGModerateComment.DataBind();
            DGModerateComment.DataSource = cc.GetAllCommentsOrderedByDateNotDeleted();
            DGModerateComment.DataBind();
        }

        protected void BEdit_Click(object sender, EventArgs e)
        {
            CommentsController cc = new CommentsController();
            int comID = Convert.ToInt32(H_ID.Value);
            Comments c = cc.GetCommentsN(comID);
            // Only the comment text is replaced; the author, email, website and IP shown in the
            // edit view are kept as stored.
            c.Comment = CommentArea.InnerText;
            cc.UpdateComments(c);


            pnlStepEdit.Visible = false;
            pnlStepOne.Visible = true;

            DGModerateComment.DataSource = null;
            DGModerateComment.DataBind();
            DGModerateComment.DataSource = cc.GetAllCommentsOrderedByDateNotDeleted();
            DGModerateComment.DataBind();
        }

        protected void BSearchComment_Click(object sender, EventArgs e)
        {
            try
            {
                CommentsController cc = new CommentsController();
                DGModerateComment.DataSource = null;
                DGModerateComment.DataBind();
                // Reads the fieldset from H_FSet rather than from the dropdown, so the search uses
                // the last value stored there.
                int FSet = Convert.ToInt32(H_FSet.Value);
                DGModerateComment.DataSource = cc.GetFilterComments(FSet, DDTitleComments.SelectedIndex, Commentstxt.Text.ToString());
                DGModerateComment.DataBind();
                FieldSetController fc = new FieldSetController();
                // The fieldset list is rebound without re-inserting the placeholder, and FSet is
                // then selected again so the dropdown still shows the filtered fieldset.
                DDFieldSetComments.DataSource = fc.GetFieldSet();
                DDFieldSetComments.DataValueField = "FieldSetID";
                DDFieldSetComments.DataTextField = "FieldSetName";
                DDFieldSetComments.DataBind(); 
                DDFieldSetComments.SelectedValue = FSet.ToString();
            }
            catch (Exception exc)
            {
                Exceptions.LogException(exc);
            }

        }


        protected void DDFieldSetComments_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Storing the choice in H_FSet lets paging and searching reuse it on later postbacks.
            H_FSet.Value = DDFieldSetComments.SelectedValue;
            CommentsController cc = new CommentsController();
            int FSet = Convert.ToInt32(H_FSet.Value);
            DGModerateComment.DataSource = cc.GetFilterComments(FSet, DDTitleComments.SelectedIndex, Commentstxt.Text.ToString());
            DGModerateComment.DataBind();
        }

        protected void btnExit_Click(object sender, EventArgs e)
        {
            // Returns to the module's page.
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId));
        }
              
    }


}
