/*
 * Renders an article's comment thread and handles new-comment and archive requests for the View
 * control. ShowComments takes the article ID from the query string when modid names this module
 * and otherwise from CID. It writes that article's comments, in the order GetCommentsParent
 * returns them, into PHComments as div markup, adding edit, delete and reply link buttons based on
 * the view's AllowCommentsLogin setting and the current user's rights. AddCommentAndReply builds a
 * comment from the signed-in account or from the anonymous form fields, stores it when the text is
 * not empty and redraws the list. Archive passes the archive entries of the view's archive field
 * set to the Razor template of the view.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Users;
using DotNetNuke.Security.Roles;
using DotNetNuke.Services.Exceptions;
using GaldeNo.Modules.ContentPro.Components;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Services.Localization;
using DotNetNuke.Security;
using DotNetNuke.Web.Client.ClientResourceManagement;

namespace galdeno.Modules.ContentPro
{
    /// <summary>
    /// Main class used to display ContentPro.
    /// </summary>
    public partial class View : ContentProModuleBase, IActionable
    {
        #region Comments
        protected void BConfig_Click(object sender, EventArgs e)
        {
            // Navigates to the FirstPage control key with this module's ID as the mid parameter.
            Response.Redirect(Globals.NavigateURL("FirstPage",
                                                  ("mid=" + ModuleId)));
        }

        protected void BSeeComments_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// The comment list is hidden while the new-comment form is shown; which form appears
        /// depends only on whether the request is signed in.
        /// </summary>
        protected void BNewComment_Click(object sender, EventArgs e)
        {
            int intUserId = Convert.ToInt32(userid.Value);
            UserInfo user = UserController.GetUserById(PortalSettings.PortalId, intUserId);

            pnlComments.Visible = true;
            PHComments.Visible = false;
            if (HttpContext.Current.User.Identity.IsAuthenticated)//Have to be registered
            {
                pnlNewCommentLogged.Visible = true;
            }
            else
            {
                pnlNewComment.Visible = true;
            }
        }

        /// <summary>
        /// The mode dispatch matches BAddComment_Click1. This edit branch also clears the text area
        /// and resets Reply to "False", so the following submit adds a new comment instead of
        /// repeating the edit.
        /// </summary>
        protected void BAddComment_Click(object sender, EventArgs e)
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
                CommentsController c = new CommentsController();
                Comments objcomm = c.GetCommentsN(Convert.ToInt32(H_ID.Value));

                objcomm.LastModifiedByUser = (UserController.GetCurrentUserInfo()).UserID;
                objcomm.LastModifiedOnDate = DateTime.Now;
                objcomm.Comment = CommentAreaLogged.InnerText;
                CommentAreaLogged.InnerText = "";
                Reply.Value = "False";
                UserInfo currentUser = UserController.GetCurrentUserInfo();
                // && binds tighter than ||: the author (not anonymous, -1), a superuser or an
                // Administrators member may save; anyone else has the edit dropped, but the list
                // is still redrawn.
                if (currentUser.UserID == objcomm.CreatedByUser && currentUser.UserID != -1 || (currentUser.IsSuperUser || (currentUser.Roles.Contains("Administrators"))))//Only the comment's author or an administrator changes it.
                    c.UpdateComments(objcomm);
                PHComments.Visible = true;
                ShowComments();
            }
        }

        /// <summary>
        /// Shows the comments of the content.
        /// </summary>
        public void ShowComments()
        {

            // PHComments is cleared before rebuilding, so calling ShowComments several times in
            // one request, as the handlers do after each action, does not duplicate the thread.
            ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/comments.js");
            PHComments.Controls.Clear();

            CommentsController c = new CommentsController();

            int id = 0;

            // The query-string id is used only when modid names this module; an id that does not
            // parse becomes 0 and nothing is drawn. Otherwise CID supplies the article, as set by
            // the article view or by AddCommentAndReply.
            if (Request["id"] != null && Request["modid"] == ModuleId.ToString())
            {
                if (!int.TryParse(Request["id"], out id))
                {
                    id = 0;
                }
            }
            else
            {
                id = Convert.ToInt32(CID.Value);//If its a reply
            }

            // With id 0 no comments are drawn and the visibility of the new-comment forms is left
            // as it was.
            if (id != 0)
            {
                IEnumerable<Comments> objcomm = c.GetCommentsParent(id);//Get the parents comments

                // replyArrowShown puts one arrow image before each run of replies. For comment A,
                // replies B and C, then comment D, the arrow appears before B only, and D resets
                // the flag.
                bool replyArrowShown = false;
                int intUserId = 0;
                ViewController objViewController = new ViewController();

                UserInfo objUser = null;
                UserInfo currentUser = UserController.GetCurrentUserInfo();//If its logged it has a user
                Views objView = objViewController.GetViewModule(ModuleId);


                foreach (Comments objC in objcomm)
                {
                    // When no user is found, intUserId stays 0, so the profile picture URL is
                    // requested with userId=0.
                    objUser = UserController.GetUserById(PortalSettings.PortalId, objC.CreatedByUser);

                    Image imgreply = new Image();
                    imgreply.ImageUrl = "~/DesktopModules/ContentPro/images/replyArrow.png";
                    imgreply.CssClass = "CommentReplyPhoto";

                    Image img = new Image();
                    intUserId = 0;
                    if (objUser != null)
                    {
                        intUserId = objUser.UserID;
                    }
                    img.ImageUrl = "~/profilepic.ashx?userId=" + intUserId + "&w=75";

                    #region Open <div>
                    // A ParentID of -1 marks a top-level comment; any other value is a reply. Each
                    // comment's outer div is closed at the end of this loop pass, so replies
                    // follow their parent in the markup instead of being nested inside it.
                    if (objC.ParentID != -1)
                    {
                        if (replyArrowShown == false)
                        {
                            PHComments.Controls.Add(imgreply);
                            replyArrowShown = true;
                        }
                        PHComments.Controls.Add(new LiteralControl("<div class='ReplyDiv'>"));//To show the reply styles.
                    }
                    else
                    {
                        replyArrowShown = false;
                        PHComments.Controls.Add(new LiteralControl("<div class='CommentDiv'>"));//Create a div to show the comment
                    }
                    #endregion

                    img.CssClass = "CommentProfilePhoto";


                    // The avatar div is opened and closed here. The text div opened next stays
                    // open until after the comment text.
                    PHComments.Controls.Add(new LiteralControl("<div class='CommentAvatarDiv'>"));//To show the avatar, gravatar or no pic 
                    PHComments.Controls.Add(img);
                    PHComments.Controls.Add(new LiteralControl("</div>"));

                    PHComments.Controls.Add(new LiteralControl("<div class='CommentTextDiv'>"));//For text

                    Label lbl = new Label();
                    lbl.CssClass = "CommentUser";

                    // The author is HTML-encoded because an anonymous commenter chooses it freely
                    // in the nickname field.
                    lbl.Text = HttpUtility.HtmlEncode(objC.Author);

                    PHComments.Controls.Add(new LiteralControl("<span class='CommentUserSaidOn'>"));//Said on..


                    PHComments.Controls.Add(lbl);
                    Label lblSaidOn = new Label();
                    // The shown time is the last-modified date, so an edited comment shows when it
                    // was edited.
                    lblSaidOn.Text = Localization.GetString("CommentSaidOn", LocalResourceFile) + objC.LastModifiedOnDate.ToShortDateString() + " " + objC.LastModifiedOnDate.ToShortTimeString() + " : ";
                    PHComments.Controls.Add(lblSaidOn);

                    // AllowCommentsLogin 0 turns comments off, and then only superusers and
                    // administrators get edit and delete links. Any other value gives links to
                    // users who pass the check below. Only value 2 also gives a reply link to
                    // other signed-in users.
                    if (objView.AllowCommentsLogin != 0)//If theyre enabled, you can reply the comment.
                    {
                        // The user is matched against LastModifiedByUser; excluding -1 keeps
                        // anonymous visitors from matching anonymous comments.
                        if (currentUser.UserID == objC.LastModifiedByUser && currentUser.UserID != -1 || (currentUser.IsSuperUser || (currentUser.Roles.Contains("Administrators"))))//If it's the comment's author or an administrator
                        {
                            #region Links
                            LinkButton lnkEditComment = new LinkButton();

                            // These ID forms must stay as they are: lnkEdit_Click and
                            // lnkDelete_Click strip "Edit" or "Delete" and parse the rest, and
                            // lnkReply_Click uses the bare ID as the parent.
                            lnkEditComment.ID = objC.CommentID.ToString() + "Edit";
                            lnkEditComment.Text = "Edit ";
                            lnkEditComment.Click += lnkEdit_Click;
                            PHComments.Controls.Add(lnkEditComment);

                            LinkButton lnkDeleteComment = new LinkButton();

                            lnkDeleteComment.ID = objC.CommentID.ToString() + "Delete";
                            lnkDeleteComment.Text = "Delete ";
                            // The client-side ConfirmCommDel runs before the postback;
                            // lnkDelete_Click deletes only if the posted confirm_value is "Yes".
                            lnkDeleteComment.OnClientClick = "ConfirmCommDel()";
                            lnkDeleteComment.Click += lnkDelete_Click;
                            PHComments.Controls.Add(lnkDeleteComment);

                            LinkButton lnkReplyComment = new LinkButton();
                            lnkReplyComment.ID = objC.CommentID.ToString();
                            lnkReplyComment.Text = "Reply";
                            lnkReplyComment.Click += lnkReply_Click;
                            PHComments.Controls.Add(lnkReplyComment);
                            #endregion
                        }
                        else if (objView.AllowCommentsLogin == 2 && HttpContext.Current.User.Identity.IsAuthenticated)
                        {
                            LinkButton lnkReplyComment = new LinkButton();
                            lnkReplyComment.ID = objC.CommentID.ToString();
                            lnkReplyComment.Text = "Reply";
                            lnkReplyComment.Click += lnkReply_Click;
                            PHComments.Controls.Add(lnkReplyComment);
                        }
                    }
                    else
                    {
                        // With comments turned off, administrators can still edit and delete
                        // existing comments, but no reply link is offered.
                        if (currentUser.IsSuperUser || (currentUser.Roles.Contains("Administrators")))
                        {
                            #region Links
                            LinkButton lnkEditComment = new LinkButton();

                            lnkEditComment.ID = objC.CommentID.ToString() + "Edit";
                            lnkEditComment.Text = "Edit ";
                            lnkEditComment.Click += lnkEdit_Click;
                            PHComments.Controls.Add(lnkEditComment);

                            LinkButton lnkDeleteComment = new LinkButton();

                            lnkDeleteComment.CssClass = "BDelete";
                            lnkDeleteComment.ID = objC.CommentID.ToString() + "Delete";
                            lnkDeleteComment.Text = "Delete ";

                            lnkDeleteComment.Click += lnkDelete_Click;
                            PHComments.Controls.Add(lnkDeleteComment);
                            #endregion
                        }
                    }
                    PHComments.Controls.Add(new LiteralControl("</span>"));
                    #region openlabelcomment


                    Label lblC = new Label();
                    lblC.Text = "<div class='CommentText'>";

                    // A soft-deleted comment keeps its place and shows the localized deleted
                    // message. Otherwise the text is HTML-encoded, because Label.Text is written
                    // to the page as is.
                    if (objC.IsDeleted == true)
                        lblC.Text += Localization.GetString("CommentDeletedComment", LocalResourceFile);
                    else
                        lblC.Text += HttpUtility.HtmlEncode(objC.Comment);

                    lblC.Text += "</div>";
                    PHComments.Controls.Add(lblC);
                    #endregion
                    #region Close
                    // These three literals close the text div, add a clearing div, and close the
                    // comment or reply div opened above.
                    PHComments.Controls.Add(new LiteralControl("</div>"));
                    PHComments.Controls.Add(new LiteralControl("<div class='clearfix'></div>"));
                    PHComments.Controls.Add(new LiteralControl("</div>"));
                    #endregion
                }

                // After the list, the form shown depends on the setting and the sign-in state: 0
                // hides the anonymous form and the messages, a signed-in user gets the signed-in
                // form, and an anonymous visitor gets the anonymous form only when the setting is
                // 1.
                if (objView.AllowCommentsLogin == 0)//To deactivate comments.
                {
                    pnlNewComment.Visible = false;
                    lblCommentsMsg.Visible = false;
                    lblCommentsJoin.Visible = false;

                }
                else if (HttpContext.Current.User.Identity.IsAuthenticated)//A signed-in user writes in the signed-in form, which the save reads.
                {
                    pnlNewCommentLogged.Visible = true;
                }
                else//If you can post without being logged.
                {
                    lblCommentsJoin.Visible = false;
                    if (objView.AllowCommentsLogin == 1)
                        pnlNewComment.Visible = true;
                    lblCommentsMsg.Visible = false;

                }
            }
        }

        /// <summary>
        /// Method called to add a comment the reply
        /// </summary>
        /// <param name="ReplyBool">Validates if it would have a comment replied</param>
        /// <param name="ReplyID">The comment that was replied</param>
        public void AddCommentAndReply(bool ReplyBool, int ReplyID)
        {
            // Also called for replies, with ReplyBool true and ReplyID set to the parent comment's
            // ID.
            UserInfo currentUser = UserController.GetCurrentUserInfo();
            Comments objComments = new Comments();
            ContentController objD = new ContentController();

            CommentsController c = new CommentsController();

            // When the query string names this module, the id is copied into CID so later
            // postbacks, such as replies and redraws, still find the article; otherwise CID
            // supplies it.
            if (!string.IsNullOrEmpty(Request["id"]) && Request["modid"] == ModuleId.ToString())
            {
                objComments.ContentID = Convert.ToInt32(Request["id"]);
                CID.Value = Request["id"];
            }
            else
            {
                objComments.ContentID = Convert.ToInt32(CID.Value);//For replyings.
            }

            // A signed-in user's name, email and user ID come from the account, and the text comes
            // from the signed-in text area.
            if (HttpContext.Current.User.Identity.IsAuthenticated)//Only will be logged if it is a logged user. 
            {
                objComments.Comment = CommentAreaLogged.InnerText;
                objComments.Email = currentUser.Email;
                objComments.Author = currentUser.DisplayName;
                objComments.CreatedByUser = currentUser.UserID;
                objComments.LastModifiedByUser = currentUser.UserID;
                objComments.CreatedByUser = currentUser.UserID;
                objComments.IP = currentUser.LastIPAddress;

            }
            else
            {
                // An anonymous comment takes its name and email from the form, uses -1 as the user
                // ID, and records the request's host address.
                objComments.Comment = CommentArea.InnerText;
                objComments.Email = Emailtxt.Text;
                objComments.Author = Nicknametxt.Text;
                objComments.CreatedByUser = -1;
                objComments.LastModifiedByUser = -1;
                objComments.CreatedByUser = -1;
                objComments.IP = Request.UserHostAddress;
            }

            // CreatedOnDate and LastModifiedOnDate are set in UTC here, while the edit handlers
            // set LastModifiedOnDate with DateTime.Now.
            objComments.CreatedOnDate = DateTime.UtcNow;
            objComments.Title = objD.GetArticlesAct(Convert.ToInt32(CID.Value)).Title;
            objComments.Website = PortalSettings.PortalAlias.HTTPAlias;
            objComments.Approved = true;
            // A reply stores its parent's ID and gets a "Re: " title. Reply is reset to "False" so
            // the next submit adds a top-level comment, which gets ParentID -1 as ShowComments
            // expects.
            if (ReplyBool == true)
            {
                objComments.ParentID = ReplyID;
                Reply.Value = "False";
                objComments.Title = "Re: " + objD.GetArticlesAct(Convert.ToInt32(CID.Value)).Title;
            }
            else
            {
                objComments.Title = objD.GetArticlesAct(Convert.ToInt32(CID.Value)).Title;
                objComments.ParentID = -1;
            }
            // Only the signed-in text area is cleared; the anonymous form keeps its text.
            CommentAreaLogged.InnerText = "";
            objComments.IsDeleted = false;
            objComments.LastModifiedOnDate = DateTime.UtcNow;

            // Empty text is not saved, but the list is still redrawn.
            if (objComments.Comment != "")
            {
                c.CreateComments(objComments);
            }
            pnlComments.Visible = true;
            PHComments.Visible = true;
            ShowComments();
        }
        #endregion
        /// <summary>
        /// Renders the archive list with the view's Razor template.
        /// </summary>
        /// <param name="objView1">The current view object</param>
        protected void Archive(galdeno.Modules.ContentPro.Components.Views objView1)
        {
            #region Get Single.
            // The model passed to the template holds List, a collection with one inner model that
            // carries ContentList and Url.
            RazorModel objR = new RazorModel();
            objR.Content = new Expando(false, true, null);
            dynamic objModelContent = objR.Content;
            Collection<RazorModel> Navigator = new Collection<RazorModel>();
            ContentController objD = new ContentController();
            TemplatesController objTemplateController = new TemplatesController();
            FieldsController objFieldsController = new FieldsController();
            Templates cTemplate;


            // The template file is the view's list template, found through TemplateID.
            cTemplate = GetTemplate(objView1.TemplateID);
            string title = cTemplate.TemplateName;
            int FieldSetID = cTemplate.FieldSetID;
            int p;
            p = Convert.ToInt32(Request["p"]);
            int fieldCount;
            FieldSetController objFieldSetController = new FieldSetController();
            var path = Utilities.getPath(title);
            var templateFile = PortalSettings.HomeDirectory + Folder + path;
            fieldCount = objFieldsController.Count(FieldSetID);
            string[][] arr = new string[fieldCount][];
            #region Call Archive
            ArchiveController objArchiveController = new ArchiveController();
            ContentController objCon = new ContentController();

            cTemplate = GetTemplate(objView1.TemplateID);
            title = cTemplate.TemplateName;
            FieldSetID = cTemplate.FieldSetID;

            path = Utilities.getPath(title);
            templateFile = PortalSettings.HomeDirectory + Folder + path;
            // The entries come from the view's ArchiveFSet field set, not from the template's
            // field set, and are materialised once with ToList.
            IEnumerable<Archive> content = objArchiveController.GetArchive(objView1.ArchiveFSet).ToList();


            #endregion

            RazorModel objDe = new RazorModel();
            objDe.Content = new Expando(false, true, null);
            dynamic objContent = objDe.Content;
            objContent["ContentList"] = content;
            // The link points to the view's TabID, relative or absolute depending on AbsoluteUrl,
            // with "year" passed where other calls pass their query parameters.
            if (objView1.AbsoluteUrl == false)


                objContent["Url"] = Helper.RelativeURL(Convert.ToInt32(objView1.TabID), PortalSettings, "", "year");
            else
                objContent["Url"] = Globals.NavigateURL(Convert.ToInt32(objView1.TabID), false, PortalSettings, "", "", "", "year");
            Navigator.Add(objDe);
            objModelContent["List"] = Navigator;
            // Renders the template file with objR, whose List member is the only data the template
            // receives.
            DoRazorEngine(templateFile, objR);
            #endregion
        }
    }
}
