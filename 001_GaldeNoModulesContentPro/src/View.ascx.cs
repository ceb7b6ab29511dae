/*
 * Renders a DotNetNuke content module. On each load it hides the comment, list and setup panels
 * and checks the license. It then either shows the first-time setup step to editors of a module
 * with no "Key" setting, or loads the module's view record and routes the display. Routing runs
 * ViewInitialization, then SwitchFieldSetType, then SwitchUserType, then SwitchCases, and ends in
 * Dynamic, Listing, ArticleWithListTogether, PresetArticle, TagCat or Archive. getxmlrazor
 * flattens an article's stored XML into alternating field-ID and display-value slots, and
 * DoRazorEngine renders a template into PH_Content. ModuleActions builds the edit menu, and the
 * add button redirects to the AddContent control for the view's field set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Xml;
using System.IO;

using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Services.Exceptions;

using DotNetNuke.Security;
using DotNetNuke.Framework;
using DotNetNuke.Entities.Modules.Actions;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Entities.Users;
using DotNetNuke.Framework.Providers;

using DotNetNuke.Entities.Portals;
using DotNetNuke.Security.Permissions;
using PetaPoco;
using DotNetNuke.Services.FileSystem;
using DotNetNuke.ComponentModel;
using DotNetNuke.Framework.JavaScriptLibraries;
using DotNetNuke.Entities.Content.Common;
using DotNetNuke.Entities;
using DotNetNuke.Services.Social.Messaging;
using HtmlAgilityPack;
using DotNetNuke.Services.Localization;
using DotNetNuke.UI.WebControls;
using DotNetNuke.Web.Client.ClientResourceManagement;
using DotNetNuke.Web.Razor;
using DotNetNuke.Collections;
using System.Web.Script.Serialization;

namespace galdeno.Modules.ContentPro
{
    public partial class View : ContentProModuleBase, IActionable
    {
        public const string Folder = "ContentProTemplates/";
               

        public bool licenceValid = false;
        /// <summary>
        /// Field set passed to the AddContent menu action. In this code it is assigned only in
        /// BAddArtEditMode_Click, just before redirecting, and while it is 0 ModuleActions builds
        /// the menu without AddContent.
        /// </summary>
        int fieldSetId = 0;

        
        /// <summary>
        /// Copy of the view's ModuleUrl flag, refreshed by ViewInitialization on every load that
        /// reaches routing.
        /// </summary>
        bool ModUrl = false;

        /// <summary>
        /// Server controls declared in the .ascx markup; Page_Load and ViewInitialization choose
        /// which panel shows by toggling their Visible flags.
        /// </summary>
        protected LinkButton BAddArtEditMode;
        protected HtmlGenericControl pnlStepOne;
        protected LinkButton BConfig;
        protected HtmlGenericControl pnlStepNormal;
        protected PlaceHolder PH_Content;
        protected HtmlGenericControl pnlComments;
        protected Label lblCommentsJoin;
        protected HiddenField userid;
        protected HiddenField Reply;
        protected HiddenField ReplyID;
        protected HiddenField CID;
        protected PlaceHolder PHComments;
        protected Label lblCommentsMsg;
        protected PlaceHolder pnlNewCommentLogged;
        protected HtmlTextArea CommentAreaLogged;
        protected RequiredFieldValidator valComment;
        protected LinkButton BAddCommentLogged;
        protected PlaceHolder pnlNewComment;
        protected HtmlGenericControl Nicknamelbl;
        protected TextBox Nicknametxt;
        protected RequiredFieldValidator valCommentName;
        protected HtmlGenericControl Emaillbl;
        protected TextBox Emailtxt;
        protected RequiredFieldValidator valCommentEmail;
        protected HtmlGenericControl YourCommentlbl;
        protected HtmlTextArea CommentArea;
        protected RequiredFieldValidator valCommentAnon;
        protected LinkButton BAddComment;
        protected LinkButton BRAddComment;
        protected HiddenField H_ID;
        protected HiddenField H_ModuleID;
        protected HtmlGenericControl pnlEditComment;
        protected HtmlGenericControl EditCommentlbl;
        protected HtmlTextArea EditCommentArea;
        protected LinkButton BEditComment;
        protected LinkButton BREditComment;
        protected HtmlGenericControl pnlList;
        protected PlaceHolder pnlFirst;
        protected PlaceHolder pnlPrev;
        protected PlaceHolder pnlPages;
        protected PlaceHolder pnlNext;
        protected PlaceHolder pnlLast;

        /// <summary>
        /// Casts the hosting page to CDefault; the cast throws InvalidCastException if the control
        /// is placed on a page of any other type.
        /// </summary>
        public DotNetNuke.Framework.CDefault BasePage
        {
            get { return (CDefault)Page; }
        }
        #region Event Handlers

        /// <summary>
        /// Page_Load runs each time the control is loaded
        /// </summary>
        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Writes the current user's ID into a hidden field on every request, postbacks
            // included, before anything else can fail.
            userid.Value = UserController.GetCurrentUserInfo().UserID.ToString();

            // Button captions are localized from this control's resource file on each load,
            // outside the try block.
            BConfig.Text = Localization.GetString("BConfig", LocalResourceFile);
            BAddArtEditMode.Text = Localization.GetString("BAddArtEditMode", LocalResourceFile);

            try
            {
                // Every optional panel starts hidden, and later steps switch on only the ones the
                // chosen route needs.
                pnlComments.Visible = pnlNewComment.Visible = pnlNewCommentLogged.Visible = false;
                
                pnlStepOne.Visible = pnlEditComment.Visible = false;
                pnlList.Visible = false;
                

                // The add-article shortcut is shown only while the page is in edit mode, though
                // later branches may hide it again.
                if (!DotNetNuke.Common.Globals.IsEditMode())
                {
                    BAddArtEditMode.Visible = false;
                }
                else
                {
                    BAddArtEditMode.Visible = true;
                }

                

                

                // The license check gets this control and a message passed by reference; on
                // failure nothing is routed and only the add button is hidden.
                GaldeNo.Modules.psCookieCompliancy.LicenseValidation objLicense = new GaldeNo.Modules.psCookieCompliancy.LicenseValidation();
                
                if (objLicense.CheckLicense(true, ref strLicenceMessage, this))
                {

                    

                    // An unconfigured module (no "Key" setting) shows the setup step only to users
                    // with edit access; everyone else falls through to ViewInitialization.
                    if (!Settings.Contains("Key") && ModulePermissionController.HasModuleAccess(SecurityAccessLevel.Edit, "EDIT", ModuleConfiguration))
                    {
                        
                        BAddArtEditMode.Visible = false;
                        pnlStepNormal.Visible = false;
                        pnlStepOne.Visible = true;

                    }
                    else
                    {
                        ViewInitialization();
                        
                    }



                }
                else
                {
                    BAddArtEditMode.Visible = false;
                }
            }
            catch (Exception exc)
            {
                // Any exception during load is handed to the platform's module-load handler
                // instead of breaking the whole page.
                Exceptions.ProcessModuleLoadException(this, exc);
            }
        }

      



        /// <summary>
        /// Chooses between a single article shown with its list and a plain listing, based on the
        /// "id" query value. When no id is given, or the view is not a same-page view, or it uses
        /// module URLs, it lists.
        /// </summary>
        public void CheckListCases(Views objView1, HttpRequest Req)
        {
            ContentController objContent = new ContentController();

            // Both halves of this condition require "id", so it holds whenever "id" is present,
            // whatever ListFieldSetID holds.
            if ((Req["id"] != null && objView1.ListFieldSetID == null) || (Req["id"] != null && objView1.ListFieldSetID != null))
                if (objView1.SamePage == true && objView1.ModuleUrl == false && Req["id"] != null)
                {
                    // When the view's ModuleID is not this module, this branch renders nothing at
                    // all.
                    if (objView1.ModuleID == ModuleId) 
                    {
                        // A missing article gives a 404. An article from the list's own field set
                        // is shown with the list, and one from any other field set falls back to
                        // the listing.
                        ContentData objArticle = objContent.GetArticlesd(Convert.ToInt32(Req["id"]));
                        if (objArticle == null)
                            Do404();
                        else if (objArticle.FieldSetID == objView1.ListFieldSetID)
                            ArticleWithListTogether(objView1, objArticle);
                        else
                            Listing(objView1);

                    }
                }
                else
                    Listing(objView1);
            else
                Listing(objView1);
            
        }

        /// <summary>
        /// Dispatches on the code from SwitchUserType: 1 goes to Dynamic, 2 goes to CheckListCases
        /// with the current request, 3 goes to PresetArticle, and any other value renders nothing.
        /// </summary>
        public void SwitchCases(int UserType, Views objView1)
        {

            switch (UserType)
            {
                case 1: Dynamic(objView1); break;
                case 2:
                    CheckListCases(objView1, Request);
                    break;
                case 3:
                    PresetArticle(objView1); break;
                default:
                    break;
            }

        }

        /// <summary>
        /// Dynamic takes precedence over a list field set. For example, a view with Dynamic true
        /// and ListFieldSetID 5 still gets code 1, and only a view with neither gets 3, the preset
        /// article.
        /// </summary>
        public void SwitchUserType(Views objView1)
        {

            int UserType = 0;
            if (objView1.Dynamic == true)
            {

                UserType = 1;
            }
            else if (objView1.ListFieldSetID != null)
            {


                UserType = 2;
            }
            else
            {

                UserType = 3;
            }


            SwitchCases(UserType, objView1);

        }

        /// <summary>
        /// Dispatches on the field set type: 1 goes through SwitchUserType, 2 goes to TagCat, 3
        /// goes to Archive, and unknown types render nothing.
        /// </summary>
        public void SwitchFieldSetType(int FSetType, Views objView1)
        {
            
            switch (FSetType)
            {
                case 1:
                    SwitchUserType(objView1);
                    break;
                case 2:
                    TagCat(objView1);
                    break;
                case 3:
                    Archive(objView1);
                    break;
                default:
                    break;
            }



        }

        /// <summary>
        /// Shows the normal panel, then loads this module's view record and starts routing from it.
        /// Stylesheet and script registration happen here too, so they occur only when a view
        /// exists.
        /// </summary>
        public void ViewInitialization()
        {
            pnlStepNormal.Visible = true;
            pnlStepOne.Visible = false;

            ViewController objViewController = new ViewController();
            Views objView;
            FieldSetController objController = new FieldSetController();
            int FSetType = 0;
            // With no view record for this module, nothing is routed and the normal panel stays
            // empty.
            objView = objViewController.GetViewModule(ModuleId);

            if (objView != null)
            {

                // Bootstrap CSS and JS are registered from the module's includes folder only when
                // the view asks for them.
                if (objView.Bootstrap == true)
                {

                    ClientResourceManager.RegisterStyleSheet(Parent.Page, this.ControlPath + "includes/bootstrap/css/bootstrap.min.css");
                    ClientResourceManager.RegisterScript(Parent.Page, this.ControlPath + "includes/bootstrap/js/bootstrap.min.js");
                    
                }
                
                
                
                if (objView.ModuleUrl == true)
                    ModUrl = true;
                else
                    ModUrl = false;
                
                // A view without a list field set is treated as type 1, so it always reaches
                // SwitchUserType. Otherwise the type comes from the field set record, which must
                // exist.
                if (objView.ListFieldSetID == null)
                    FSetType = 1;
                else
                    FSetType = objController.GetFieldSetByID(objView.ListFieldSetID).FSetTypeID;
                
                SwitchFieldSetType(FSetType, objView);
            }


        }

        /// <summary>
        /// Renders a Razor template with the given model into a string, using the module context
        /// and this control's resource file, then adds the result to PH_Content.
        /// </summary>
        private void DoRazorEngine(string templatePath, RazorModel Razor)
        {


            var re = new RazorEngine(templatePath, ModuleContext, LocalResourceFile);
            System.IO.StringWriter stringWriter = new System.IO.StringWriter();

            re.Render(stringWriter, Razor);

            // The rendered text is HTML-decoded before insertion, so entities produced by the
            // template reach the page as their literal characters.
            PH_Content.Controls.Add(new LiteralControl(Server.HtmlDecode(stringWriter.ToString())));
        }

        


        #endregion

        /// <summary>
        /// Reads list as alternating name/value pairs and returns the display names of the matching
        /// fields, in list order. Names are compared with the spaces stripped from the field names.
        /// </summary>
        public List<string> GetFieldsXmlOrder(string[] list, int FieldSetID)
        {

            FieldsController ctlr = new FieldsController();

            List<Field> lst = ctlr.GetFields(FieldSetID).ToList();

            List<string> fieldNames = new List<string>();

            // t visits 1, 3, 5 and so on: list[t-1] is a name and list[t] its value. In an
            // odd-length list the last name has no value and is ignored.
            for (int t = 1; t < list.Length; t++, t++)
            {
                // With a non-null value, only the first matching field is added. Setting r to the
                // count ends the inner loop.
                if (list[t] != null)
                {
                    for (int r = 0; r < lst.Count(); r++)
                        if (list[t - 1] == lst[r].FieldName.Replace(" ", ""))
                        {

                            Field objField = lst[r];


                            fieldNames.Add(objField.FieldName);

                            r = lst.Count();
                        }

                }
                else
                {
                    // With a null value the search does not stop, so every field whose stripped
                    // name matches is added. For example, "First Name" and "FirstName" would both
                    // be added for the key "FirstName".
                    for (int r = 0; r < lst.Count(); r++)
                        if (list[t - 1] == lst[r].FieldName.Replace(" ", ""))
                        {

                            Field objField = lst[r];


                            fieldNames.Add(objField.FieldName);



                        }

                }
            }
            return fieldNames;
        }

        #region IActionable interface

        /// <summary>
        /// ModuleActions property from IActionable interface
        /// </summary>
        public ModuleActionCollection ModuleActions
        {
            // Builds a new collection on each read. Every action requires Edit access, and the
            // only difference between the two branches is whether AddContent is included.
            get
            {

                ViewController objController = new ViewController();
                ContentController objContent = new ContentController();

                GaldeNo.Modules.psCookieCompliancy.LicenseValidation objLicense = new GaldeNo.Modules.psCookieCompliancy.LicenseValidation();
                
                // If the license check fails, the menu is empty.
                if (!objLicense.CheckLicense(false, ref strLicenceMessage, this))
                {
                    return new ModuleActionCollection();
                }
                else
                {


                    ModuleActionCollection Actions = new ModuleActionCollection();
                    // Without a "Key" setting, or while fieldSetId is 0, the menu has six actions
                    // and omits AddContent.
                    if (!Settings.Contains("Key") || fieldSetId == 0)
                    {
                        
                        Actions.Add(GetNextActionID(),
                        Localization.GetString("AdminArticles", LocalResourceFile),
                        "", "", "",
                        EditUrl("Admin"), false,
                        SecurityAccessLevel.Edit,
                        true, false);


                        Actions.Add(GetNextActionID(),
                        Localization.GetString("ChangeTemplate", LocalResourceFile),
                        "", "", "",
                        EditUrl("Template"), false,
                        SecurityAccessLevel.Edit,
                        true, false);

                        Actions.Add(GetNextActionID(),
                        Localization.GetString("DisplayOptions", LocalResourceFile),
                        "", "", "",
                        EditUrl("DisplayOptions"), false,
                        SecurityAccessLevel.Edit,
                        true, false);

                        Actions.Add(GetNextActionID(),
                        Localization.GetString("Category", LocalResourceFile),
                        "", "", "",
                        EditUrl("Category"), false,
                        SecurityAccessLevel.Edit,
                        true, false);

                        Actions.Add(GetNextActionID(),
                        Localization.GetString("Import", LocalResourceFile),
                        "", "", "",
                        EditUrl("ImportData"), false,
                        SecurityAccessLevel.Edit,
                        true, false);

                        Actions.Add(GetNextActionID(),
                        Localization.GetString("ModerateComments", LocalResourceFile),
                        "", "", "",
                        EditUrl("ModerateComments"), false,
                        SecurityAccessLevel.Edit,
                        true, false);
                        

                        return Actions;
                    }
                    else
                    {
                        

                        Actions.Add(GetNextActionID(),
                        Localization.GetString("AdminArticles", LocalResourceFile),
                        "", "", "",
                        EditUrl("Admin"), false,
                        SecurityAccessLevel.Edit,
                        true, false);


                        Actions.Add(GetNextActionID(),
                        Localization.GetString("ChangeTemplate", LocalResourceFile),
                        "", "", "",
                        EditUrl("Template"), false,
                        SecurityAccessLevel.Edit,
                        true, false);

                        Actions.Add(GetNextActionID(),
                        Localization.GetString("DisplayOptions", LocalResourceFile),
                        "", "", "",
                        EditUrl("DisplayOptions"), false,
                        SecurityAccessLevel.Edit,
                        true, false);

                        Actions.Add(GetNextActionID(),
                       Localization.GetString("Category", LocalResourceFile),
                       "", "", "",
                       EditUrl("Category"), false,
                       SecurityAccessLevel.Edit,
                       true, false);
                        // AddContent passes the field set in the query string, so the edit control
                        // opens for that field set.
                        Actions.Add(GetNextActionID(),
                        Localization.GetString("AddContent", LocalResourceFile),
                        "", "", "",
                        EditUrl("", "", "AddContent", "FieldSetID=" + fieldSetId), false,
                        SecurityAccessLevel.Edit,
                        true, false);



                        Actions.Add(GetNextActionID(),
                        Localization.GetString("Import", LocalResourceFile),
                        "", "", "",
                        EditUrl("ImportData"), false,
                        SecurityAccessLevel.Edit,
                        true, false);

                        Actions.Add(GetNextActionID(),
                        Localization.GetString("ModerateComments", LocalResourceFile),
                        "", "", "",
                        EditUrl("ModerateComments"), false,
                        SecurityAccessLevel.Edit,
                        true, false);


                        return Actions;

                    }
                }

            }
        }
        #endregion

        #region Events

        /// <summary>
        /// Page_Init runs when the control is initialized
        /// </summary>
        protected void Page_Init(System.Object sender, System.EventArgs e)
        {

        }

        /// <summary>
        /// Flattens an article's stored XML into pairs of slots: the FieldID as a string, then a
        /// display value. A field is included only if it still exists and belongs to FieldSetID.
        /// For example, two fields give an array like {"5", "Title", "7", "Red,Blue"}. The array
        /// length is twice the field set's field count, and unused slots stay null.
        /// </summary>
        public static object[] getxmlrazor(int ArtID, int FieldSetID, Views objView)
        {

            ContentController objContentController = new ContentController();
            FieldsController objFields = new FieldsController();
            ContentData content;

            // Each field takes two slots. The article for ArtID must exist, because its ContentXML
            // is parsed directly.
            Object[] xmlContent = new Object[objFields.Count(FieldSetID) * 2];

            List<Field> fsetFields = objFields.GetFieldByFSet(FieldSetID).ToList();
            content = objContentController.GetArticlesN(ArtID);


            string value = "";
            int fid = 0;
            string FieldsView = "";
            string FieldName = "";
            int FieldTypeID = 0;


            XmlDocument doc = new XmlDocument();
            // Clearing the resolver stops LoadXml from fetching external DTDs or entities named in
            // the stored XML.
            doc.XmlResolver = null;
            doc.LoadXml(content.ContentXML);
            XmlNodeList listXml = doc.GetElementsByTagName("Field");


            int index = 0;

            FieldOptionsController objOptions = new FieldOptionsController();
            foreach (XmlElement xmlField in doc.SelectNodes("//Field"))
            {
                // An XML field whose FieldID no longer matches a field record is skipped, along
                // with both of its slots.
                if (objFields.GetFieldsd(Convert.ToInt32(xmlField.GetAttribute("FieldID"))) != null)
                {

                    fid = Convert.ToInt32(xmlField.GetAttribute("FieldID"));


                    // Fields from another field set are also skipped, so the pairs follow the XML
                    // order of the set's fields.
                    if (fsetFields.Find(f => f.FieldID == fid) != null)
                    {
                        // The ID slot is written only when the attribute is present, and index
                        // then moves to the value slot.
                        if (xmlField.HasAttribute("FieldID"))
                        {
                            value = xmlField.GetAttribute("FieldID");

                            xmlContent[index] = value;

                            index++;
                        }

                        FieldTypeID = Convert.ToInt32(xmlField.GetAttribute("TypeID"));
                        FieldName = xmlField.GetAttribute("FieldName");
                        string actValue = "";
                        // For type 10 the text is a comma list of option values. Each value is
                        // mapped to its option Text for this field and the results are rejoined,
                        // so "1,3" becomes something like "Red,Blue". An empty text or "-1" gives
                        // "".
                        if (FieldTypeID == 10)
                        {
                            if (xmlField.InnerText == "" || xmlField.InnerText == "-1")
                            {
                                xmlContent[index] = "";
                            }
                            else
                            {
                                actValue = xmlField.InnerText;
                                string[] CheckList = actValue.Split(',');

                                string tempValue = "";
                                bool first = true;
                                for (int i = 0; i < CheckList.Count(); i++)
                                {
                                    if (first)
                                    {
                                        tempValue = objOptions.GetFieldOptionByValue(CheckList[i], fid).Text;
                                        first = false;
                                    }
                                    else
                                    {
                                        tempValue = tempValue + "," + objOptions.GetFieldOptionByValue(CheckList[i], fid).Text;
                                    }
                                }
                                xmlContent[index] = tempValue;
                            }
                        }
                        else if (FieldTypeID == 11 || FieldTypeID == 8)
                        {
                            if (xmlField.InnerText == "" || xmlField.InnerText == "-1")
                            {
                                xmlContent[index] = "";
                            }
                            else
                            {
                                actValue = xmlField.InnerText;
                                // For types 11 and 8 the text is a single option value, and it is
                                // replaced by that option's Text.
                                xmlContent[index] = objOptions.GetFieldOptionByValue(xmlField.InnerText, fid).Text;
                            }
                        }
                        else if (FieldTypeID == 3 || FieldTypeID == 6)
                        {
                            if (xmlField.InnerText == "" || xmlField.InnerText == "-1")
                            {
                                xmlContent[index] = "";
                            }
                            else
                            {
                                actValue = xmlField.InnerText;
                                // For types 3 and 6 the text "No Image" gives "", and any other
                                // text is parsed as a file ID and turned into its URL by GetPath.
                                if (actValue == "No Image")
                                {
                                    actValue = "";
                                }
                                else
                                {
                                    actValue = GetPath(Convert.ToInt32(actValue));
                                }
                                xmlContent[index] = actValue;
                            }
                        }
                        else if (FieldTypeID == 7)
                        {
                            
                            if (xmlField.InnerText == "" || xmlField.InnerText == "-1")
                            {
                                xmlContent[index] = "";
                            }
                            else
                            {
                                actValue = xmlField.InnerText;
                                // For type 7, text containing "http" is kept as it is. Other text
                                // is parsed as a page (tab) ID and becomes a relative or absolute
                                // URL, depending on the view's AbsoluteUrl flag.
                                if (actValue.Contains("http"))
                                {
                                    xmlContent[index] = actValue;

                                }
                                else
                                {


                                    if (objView.AbsoluteUrl == false)
                                    {
                                        actValue = galdeno.Modules.ContentPro.Components.Helper.RelativeURL(Convert.ToInt32(actValue), DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings(), "", "");


                                    }
                                    else
                                    {
                                        actValue = Globals.NavigateURL(Convert.ToInt32(actValue));
                                    }
                                    xmlContent[index] = actValue;
                                }
                            }
                        }
                        else if (FieldTypeID == 2 && (FieldName == "Ventrian Images" || FieldName == "Ventrian Files"))
                        {
                            if (xmlField.InnerText == "" || xmlField.InnerText == "-1")
                            {
                                xmlContent[index] = "";
                            }
                            else
                            {
                                actValue = xmlField.InnerText;
                                // For type 2, only the two field names tested here are handled
                                // this way: the comma list of file IDs becomes a List of
                                // IFileInfo, built the same way for both names.
                                string[] ImgList = actValue.Split(',');

                                if (FieldName == "Ventrian Images")
                                {
                                    List<IFileInfo> images = new List<IFileInfo>();
                                    foreach (string imgid in ImgList)
                                    {
                                        images.Add(ComponentBase<IFileManager, FileManager>.Instance.GetFile(Convert.ToInt32(imgid)));
                                    }
                                    xmlContent[index] = images;
                                }
                                else
                                {
                                    List<IFileInfo> files = new List<IFileInfo>();
                                    foreach (string Fileid in ImgList)
                                    {
                                        files.Add(ComponentBase<IFileManager, FileManager>.Instance.GetFile(Convert.ToInt32(Fileid)));
                                    }
                                    xmlContent[index] = files;

                                }
                            }
                        }
                        else
                        {
                            // Any other field keeps its raw inner text as the value.
                            value = xmlField.InnerText;
                            xmlContent[index] = value;

                        }
                        // Moves past the value slot, so the next field's ID lands on the next even
                        // index.
                        index++;
                    }
                }
            }
            return xmlContent;
        }
        /// <summary>
        /// Returns the file's URL through the platform file manager, or "" when no file has that
        /// ID.
        /// </summary>
        private static string GetPath(int fileId)
        {
            IFileInfo objFile = ComponentBase<IFileManager, FileManager>.Instance.GetFile(fileId);
            if (objFile != null)
            {
                // Removes a doubled portal prefix. For portal 0, "/Portals/0//Portals/0/a.jpg"
                // becomes "/Portals/0/a.jpg".
                return FileManager.Instance.GetUrl(objFile).Replace("/Portals/" + PortalSettings.Current.PortalId + "//Portals/" + PortalSettings.Current.PortalId, "/Portals/" + PortalSettings.Current.PortalId);

            }
            return "";

        }


        /// <summary>
        /// Finds the field set for new content and redirects to the AddContent control with the
        /// module ID and that field set in the query.
        /// </summary>
        protected void BAddArtEditMode_Click(object sender, EventArgs e)
        {
            ViewController obj = new ViewController();
            ContentController content = new ContentController();
            int FieldSetID = 0;
            Views ObjViews = obj.GetViewModule(this.ModuleId);

            if (ObjViews != null)
            {

                if (ObjViews.ListFieldSetID != null)
                {
                    FieldSetID = Convert.ToInt32(ObjViews.ListFieldSetID);
                }
                else
                {
                    // Without a list field set, the field set comes from the view's preset
                    // article, which must exist.
                    FieldSetID = content.GetArticlesd(Convert.ToInt32(ObjViews.ContentID)).FieldSetID;
                }
                this.fieldSetId = FieldSetID;
                // Response.Redirect ends the request here, so fieldSetId is set only for the rest
                // of this request.
                Response.Redirect(Globals.NavigateURL("AddContent", "mid=" + this.ModuleId + "&FieldSetID=" + FieldSetID));


            }
            else
            {
                // With no view configured, an alert script is written into the response and no
                // redirect happens.
                Response.Write("<script language='javascript'>alert('You need select your FieldSet before');</script>");
            }

        }





        #endregion
    }

}
