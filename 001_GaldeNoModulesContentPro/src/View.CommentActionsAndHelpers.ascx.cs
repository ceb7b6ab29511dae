/*
 * Comment event handlers and shared helpers of the View control. The reply, edit and delete link
 * buttons built by ShowComments carry the comment ID in their control IDs: "42" for reply,
 * "42Edit" and "42Delete". The handlers parse that ID back out and keep the mode in Reply.Value
 * ("True" for reply, "Edit", or "False"/empty for a new comment), the parent in ReplyID and the
 * edited comment in H_ID. The submit handlers then add, reply to or update a comment and redraw
 * the list with ShowComments. The helpers load templates and authors, split an article's linked
 * categories into tag and category lists with URLs, and apply an article's redirect or canonical
 * link.
 */
using System.Web;
using DotNetNuke.Entities.Portals;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;
using DotNetNuke.Services.Mail;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Users;
using DotNetNuke.Security;
using DotNetNuke.Services.FileSystem;
using PetaPoco;
using galdeno.Modules.ContentPro.Components;
using HtmlAgilityPack;
using CheckBox = System.Web.UI.WebControls.CheckBox;

namespace galdeno.Modules.ContentPro
{
    /// <summary>
    /// The View class displays the content
    /// </summary>
    /// <remarks>
    /// Typically your view control would be used to display content or functionality in your module.
    /// 
    /// View may be the only control you have in your project depending on the complexity of your module
    /// 
    /// Because the control inherits from ContentProModuleBase you have access to any custom properties
    /// defined there, as well as properties from DNN such as PortalId, ModuleId, TabId, UserId and many more.
    /// 
    /// </remarks>
    public partial class View : ContentProModuleBase, IActionable
    {
        #region licensing

        /// <summary>
        /// Being static, this value is shared by every instance of the control in the application
        /// domain, not held per request.
        /// </summary>
        public static string strLicenceMessage = "";

        #endregion
        #region "Custom"

        /// <summary>
        /// The reply button's ID is the bare comment ID, so it is stored as the parent to reply to.
        /// The form shown matches the sign-in state, and Reply = "True" makes the next submit post
        /// a reply.
        /// </summary>
        protected void lnkReply_Click(object sender, EventArgs e)
        {
            var button = (LinkButton) sender;

            ReplyID.Value = button.ID;
            pnlComments.Visible = true;
            PHComments.Visible = true;
            if (HttpContext.Current.User.Identity.IsAuthenticated)
            {
                pnlNewCommentLogged.Visible = true;
                BAddCommentLogged.Text = "Submit reply";
            }
            else
            {
                pnlNewComment.Visible = true;
                BAddComment.Text = "Submit reply";
            }
            Reply.Value = "True";
        }

        /// <summary>
        /// Setting Reply to "Edit" makes the next submit update the comment in H_ID instead of
        /// adding one. The current text is loaded into the signed-in text area, which the submit
        /// reads back.
        /// </summary>
        protected void lnkEdit_Click(object sender, EventArgs e)
        {
            Reply.Value = "Edit";
            pnlEditComment.Visible = false;
            PHComments.Visible = true;
            var button = (LinkButton) sender;
            // Stripping the suffix turns an ID such as "42Edit" into comment 42.
            var commentId = Convert.ToInt32(button.ID.Replace("Edit", ""));
            H_ID.Value = commentId.ToString();
            var CommentsController = new CommentsController();
            Comments SingleComment;
            SingleComment = CommentsController.GetCommentsN(Convert.ToInt32(H_ID.Value));
            CommentAreaLogged.InnerText = SingleComment.Comment;
            CommentAreaLogged.Focus();
        }

        protected void lnkDelete_Click(object sender, EventArgs e)
        {
            // The comment is deleted only when the posted confirm_value field is "Yes"; any other
            // value makes the click do nothing.
            if (Request.Form["confirm_value"] == "Yes")
            {
                var button = (LinkButton) sender;
                var commentId = Convert.ToInt32(button.ID.Replace("Delete", ""));
                var CommentsController = new CommentsController();
                Comments SingleComment;

                SingleComment = CommentsController.GetCommentsN(commentId);
                // The delete is a soft delete: the row stays and is flagged, so ShowComments shows
                // the localized deleted text in its place and its replies keep their position.
                SingleComment.IsDeleted = true;

                CommentsController.UpdateComments(SingleComment);
                ShowComments();
            }
        }

        /// <summary>
        /// The mode in Reply.Value selects the action. The edit check is a separate if, but after a
        /// reply AddCommentAndReply sets Reply to "False", so one click never both adds and edits.
        /// </summary>
        protected void BAddComment_Click1(object sender, EventArgs e)
        {
            if (Reply.Value == "True")
            {
                AddCommentAndReply(true, Convert.ToInt32(ReplyID.Value));
            }
            else if (Reply.Value == "False" || Reply.Value == "")
            {
                AddCommentAndReply(false, -1);
            }
            if (Reply.Value == "Edit")
            {
                pnlEditComment.Visible = false;
                var CommentsController = new CommentsController();
                Comments SingleComment;

                SingleComment = CommentsController.GetCommentsN(Convert.ToInt32(H_ID.Value));
                // The new text is read from CommentAreaLogged, the same area lnkEdit_Click filled
                // with the old text.
                SingleComment.Comment = CommentAreaLogged.InnerText;
                SingleComment.LastModifiedByUser = UserController.GetCurrentUserInfo().UserID;
                SingleComment.LastModifiedOnDate = DateTime.Now;
                EditCommentArea.InnerText = SingleComment.Comment;
                var currentUser = UserController.GetCurrentUserInfo();
                // Since && binds tighter than ||, this reads as: (author and not anonymous, -1) or
                // superuser or Administrators member. Anyone else has the change silently dropped,
                // but the list is still redrawn.
                if (currentUser.UserID == SingleComment.CreatedByUser && currentUser.UserID != -1 || currentUser.IsSuperUser || currentUser.Roles.Contains("Administrators"))//Only the comment's author or an administrator changes it.
                    CommentsController.UpdateComments(SingleComment);
                PHComments.Visible = true;
                ShowComments();
            }
        }

        /// <summary>
        /// Cancels a new comment: both forms are hidden and the list is shown again unchanged.
        /// </summary>
        protected void BRAddCommentLogged_Click(object sender, EventArgs e)
        {
            pnlNewCommentLogged.Visible = false;
            pnlNewComment.Visible = false;
            PHComments.Visible = true;
            ShowComments();
        }

        protected void BREditComment_Click(object sender, EventArgs e)
        {
            pnlEditComment.Visible = false;
            PHComments.Visible = true;
            ShowComments();
        }

        /// <summary>
        /// Same update and permission rule as the edit branch of BAddComment_Click1, but the text
        /// is read from EditCommentArea.
        /// </summary>
        protected void BEditComment_Click(object sender, EventArgs e)
        {
            pnlEditComment.Visible = false;
            var CommentsController = new CommentsController();
            Comments SingleComment;

            SingleComment = CommentsController.GetCommentsN(Convert.ToInt32(H_ID.Value));
            SingleComment.Comment = EditCommentArea.InnerText;
            SingleComment.LastModifiedByUser = UserController.GetCurrentUserInfo().UserID;
            SingleComment.LastModifiedOnDate = DateTime.Now;
            EditCommentArea.InnerText = SingleComment.Comment;
            var currentUser = UserController.GetCurrentUserInfo();
            if (currentUser.UserID == SingleComment.CreatedByUser && currentUser.UserID != -1 || currentUser.IsSuperUser || currentUser.Roles.Contains("Administrators"))//Only the comment's author or an administrator changes it.
                CommentsController.UpdateComments(SingleComment);
            PHComments.Visible = true;
            ShowComments();
        }

        /// <summary>
        /// A null TempID converts to 0 before the lookup.
        /// </summary>
        protected Templates GetTemplate(int? TempID)
        {
            var Template = new TemplatesController();

            return Template.GetTemplated(Convert.ToInt32(TempID));
        }

        /// <summary>
        /// Always returns an object with PortalID set. When no platform user exists for CreatedBy,
        /// the name, user and bio fields keep their defaults instead of failing.
        /// </summary>
        protected ContentProUser GetUser(int CreatedBy)
        {
            var CPUser = new ContentProUser();
            var dnnUser = UserController.GetUserById(PortalId, CreatedBy);

            CPUser.PortalID = PortalId;
            if (dnnUser != null)
            {
                CPUser.UserID = dnnUser.UserID;
                CPUser.FirstName = dnnUser.FirstName;
                CPUser.LastName = dnnUser.LastName;
                CPUser.Username = dnnUser.Username;
                // The biography is passed through ImportHelper.HtmlEncoder before it reaches the
                // template model.
                CPUser.Bio = ImportHelper.HtmlEncoder(dnnUser.Profile.Biography);
                CPUser.dnnUser = dnnUser;
            }

            return CPUser;
        }


        /// <summary>
        /// Each category link of the content is tried first as a tag, whose URL gets the cptag
        /// parameter, and then as a category, whose URL gets cpcat; links matching neither are
        /// skipped. Items are appended to the lists passed in, so callers pass empty lists.
        /// </summary>
        public void GetTagsList(int ContentID, int TabID, ref List<Categories> RazorTagList,
            ref List<Categories> RazorCategoryList)
        {
            var CategoriesController = new CategoriesController();
            var ContentCategoriesController = new ContentCategoriesController();
            var CurrentTag = new Categories();
            var ContentCategories = ContentCategoriesController.GetContentCategory(ContentID);
            foreach (var ContentCategory in ContentCategories)
            {
                CurrentTag = CategoriesController.GetTagByID(ContentCategory.CatID);
                if (CurrentTag != null)
                {
                    CurrentTag.TagUrl = Globals.NavigateURL(TabID, false, PortalSettings,"","","",new string[]{"cptag=" +CurrentTag.CatUrl});
                    RazorTagList.Add(CurrentTag);
                }
                else
                {
                    CurrentTag = CategoriesController.GetCategoryByID(ContentCategory.CatID);
                    if (CurrentTag != null)
                    {
                        CurrentTag.TagUrl = Globals.NavigateURL(TabID, false, PortalSettings, "", "", "", new string[] { "cpcat=" + CurrentTag.CatUrl });
                        RazorCategoryList.Add(CurrentTag);
                    }
                }
            }
        }

        /// <summary>
        /// The redirect is checked first. RedirectPermanent sends a 301 and ends the response, so
        /// the canonical link is added only when no valid redirect URL is set. The canonical link
        /// goes into the page head.
        /// </summary>
        private void CheckRedirectOrCanonical(ContentData article)
        {
            if (article != null)
            {
                if (article.RedirectURL != "" && Utilities.IsValidURL(article.RedirectURL))
                {
                    Response.RedirectPermanent(article.RedirectURL);
                }
                if (article.CanonicalURL != "" && Utilities.IsValidURL(article.CanonicalURL))
                {
                    var head = Page.Header;
                    var link = new HtmlLink();
                    link.Attributes.Add("rel", "canonical");
                    link.Href = article.CanonicalURL;
                    head.Controls.Add(link);
                }
            }
        }

        /// <summary>
        /// Clearing first discards any output already buffered, so the client receives only the 404
        /// status.
        /// </summary>
        private void Do404()
        {
            Response.Clear();
            Response.StatusCode = 404;
            Response.End();
        }


        #endregion
    }
}
