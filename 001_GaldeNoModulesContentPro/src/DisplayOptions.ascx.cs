/*
 * Lets an editor choose how this DotNetNuke module shows content (a dynamic template, one article,
 * a list, category or tag pages, or an archive) and saves it as the module's Views record, a
 * SocialGroups view setting and category rows. On the first request Page_Load loads the saved view
 * and passes it to loadDynamic or loadArticle, which rebind the dropdowns and trees and reselect
 * the stored values. Postback handlers toggle panels and rebind dependent lists: content set
 * first, then templates, then articles, details templates and order fields. BFinish_Click reads
 * every control back, creates or updates the view, then redirects.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.IO;
using System.Web.UI.HtmlControls;
using System.Xml;
using System.Text;
using System.Text.RegularExpressions;
using DotNetNuke.Common;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Framework;
using DotNetNuke.Services.Localization;
using DotNetNuke.Services.Cache;
using galdeno.Modules.ContentPro.Components;
using System.Linq;


namespace galdeno.Modules.ContentPro
{
    
    public partial class DisplayOptions : ContentProModuleBase
    {
        /// <summary>
        /// Static fields exist once per application domain. Every request and every module instance
        /// therefore reads and writes the same FieldSet value, whichever page or user set it last.
        /// </summary>
        public static class MyGlobals
        {
            /// <summary>
            /// Holds an ID that later handlers use to load order fields and details templates.
            /// DDSelectTemplate_SelectedIndexChanged and the list branch of loadArticle set it from
            /// the template whose name matches the selected item. The single-article branch of
            /// loadArticle stores objView.TemplateID here instead.
            /// </summary>
            public static int FieldSet;
            public static IEnumerable<Views> ViewID;
        }
        /// <summary>
        /// Subfolder of the portal home directory that getPath places between Location and the
        /// cleaned file name.
        /// </summary>
        public const string Folder = "ContentProTemplates/";
        /// <summary>
        /// Physical home directory of the portal that is current when this control instance is
        /// constructed, read by getPath.
        /// </summary>
        public string Location = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath.ToString();
     
        /// <summary>
        /// Runs on every request, but only the first GET fills the labels and restores the saved
        /// view. On postbacks the controls keep their state and the event handlers below react to
        /// the change.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            
            // This registration runs on every request, postbacks included, unlike the style sheets
            // and scripts registered inside the IsPostBack check.
            jQuery.RequestDnnPluginsRegistration();
            if (Page.IsPostBack == false)
            {
                // The admin layout, switch toggle and tooltip resources are registered only on the
                // first load.
                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "admin.css");

                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/switchery/switchery.css");
                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/switchery/switchery.js");

                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterScript(Parent.Page, ControlPath + "includes/tooltipster/js/tooltipster.bundle.min.js");
                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/tooltipster/css/tooltipster.bundle.min.css");
                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterStyleSheet(Parent.Page, ControlPath + "includes/tooltipster/css/plugins/tooltipster/sideTip/themes/tooltipster-sideTip-light.min.css");

                DotNetNuke.Web.Client.ClientResourceManagement.ClientResourceManager.RegisterScript(Parent.Page, this.ControlPath + "scripts/tooltip-init.js");

                // Label texts are looked up by key in LocalResourceFile, so renaming a key here
                // needs the same rename in the resource file.
                DDCatTagFSetlbl.Text = Localization.GetString("DDCatTagFSetlbl", LocalResourceFile);
                CCategoryTag.Text = Localization.GetString("CCategoryTag", LocalResourceFile);
                CArchive.Text = Localization.GetString("CArchive", LocalResourceFile);
                SelectTemplatelbl.Text = Localization.GetString("SelectTemplate", LocalResourceFile);
                SelectModelbl.Text = Localization.GetString("SelectModelbl", LocalResourceFile);
                ListMode.Text = Localization.GetString("ListMode", LocalResourceFile);
                ArticleMode.Text = Localization.GetString("ArticleMode", LocalResourceFile);
                SelectDynamiclbl.Text = Localization.GetString("SelectDynamiclbl", LocalResourceFile);
                CArticle.Text = Localization.GetString("CArticle", LocalResourceFile);
                CDynamic.Text = Localization.GetString("CDynamic", LocalResourceFile);
                TemplateArtHeadlbl.Text = Localization.GetString("TemplateArtHeadlbl", LocalResourceFile);
                OrderFieldlbl.Text = Localization.GetString("OrderFieldlbl", LocalResourceFile);
                Sitemaplbl.Text = Localization.GetString("Sitemaplbl", LocalResourceFile);
                SocialGroupslbl.Text = Localization.GetString("SocialGroupslbl", LocalResourceFile);
                lblBootstrap.Text = Localization.GetString("lblBootstrap", LocalResourceFile);
                lblNumberOfArticles.Text = Localization.GetString("lblNumberOfArticles", LocalResourceFile);
                ModuleUrllbl.Text = Localization.GetString("ModuleUrllbl", LocalResourceFile);
                RFinish.Text = Localization.GetString("RFinish", LocalResourceFile);
                Paginglbl.Text = Localization.GetString("Paginglbl", LocalResourceFile);
                DDCatTaglbl.Text = Localization.GetString("DDCatTaglbl", LocalResourceFile);
                SelectFSetlbl.Text = Localization.GetString("SelectFSetlbl", LocalResourceFile);
                AllowCommentslbl.Text = Localization.GetString("AllowCommentslbl", LocalResourceFile);
                AllowCommentsLoginlbl.Text = Localization.GetString("AllowCommentsLoginlbl", LocalResourceFile);
                AllowCommentsDiv.Visible = true;
                lblUseMeta.Text = Localization.GetString("lblUseMeta", LocalResourceFile);
                Scrollinglbl.Text = Localization.GetString("Scrollinglbl", LocalResourceFile);
                Relatedlbl.Text = Localization.GetString("Relatedlbl", LocalResourceFile);
                NumRelatedlbl.Text = Localization.GetString("NumRelatedlbl", LocalResourceFile);
                AbsoluteUrllbl.Text = Localization.GetString("AbsoluteUrllbl", LocalResourceFile);
                TemplatesController objTemplatesController = new galdeno.Modules.ContentPro.Components.TemplatesController();
                // Every mode-specific panel starts hidden. loadDynamic, loadArticle or a later
                // CheckedChanged handler then turns on only the panels for one mode.
                NumberOfArticles.Visible = false;
                DDSelectFSetDiv.Visible = false;
                OrderFieldlbl.Visible = DDOrderField.Visible = DDOrderFilter.Visible = false;
                selectListArtDiv.Visible = SelectFSetDynlbl.Visible = DDFSetDyn.Visible = false;
                DDSelectTemplateDynDiv.Visible = false;
                OtherTabDiv.Visible = SelectTempListlbl.Visible =  DDTemplateList.Visible = false;
                TreeAllDiv.Visible = TreeOneDiv.Visible = DDSelectTempListDiv.Visible = false;
                DDSelectArtDiv.Visible = BFinish.Visible = Finishlbl.Visible = DDSelectTemplateDiv.Visible = false;
                DDCatTag.Visible = DDCatTaglbl.Visible = DDCatTagDiv.Visible = false;
                DDCatTagFSetDiv.Visible = DDCatTagFSetlbl.Visible = DDCatTagFSet.Visible = false;
                DivUseMeta.Visible = DivRelated.Visible = false;
                DivNumRelated.Visible = false;
                SelectSamePage.Visible = OtherPageCB.Visible = false;

                // GetViewModule returns the stored view for this module, or null before the first
                // save; null selects the else branch below.
                ViewController objViewController = new ViewController();
                Views objView = new Views();
                objView = objViewController.GetViewModule(ModuleId);
                
                if (objView != null)
                {
                    AddBootstrap.Checked = objView.Bootstrap;
                    // Dynamic alone picks between the two restore paths. loadArticle then splits
                    // single article, archive, category tag and list by ListFieldSetID.
                    if (objView.Dynamic)
                    {
                        
                        CDynamic.Checked = true;
                        CArticle.Checked = false;
                        loadDynamic(objView);
                    }
                    else
                    {
                        CDynamic.Checked = false;
                        CArticle.Checked = true;
                        loadArticle(objView);
                    }
                    BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);
                    BFinish.Visible = true;
                }

                else
                {
                    // With no saved view, the comment login choice is hidden with an inline
                    // display:none style instead of Visible = false, so the dropdown and label are
                    // still rendered and posted back.
                    DDAllowCommentsLogin.Style.Add("display", "none");
                    AllowCommentsLoginlbl.Style.Add("display", "none");
                }
            }

        
        }

        /// <summary>
        /// Builds a two-level tree. Every category returned for parent 0 becomes a root, and each
        /// root gets its direct children from GetCategoriesChild; deeper levels are not added.
        /// SelectAction None makes the nodes plain text, so clicking one does not post back.
        /// </summary>
        protected void LoadTree(TreeView treeView1)
        {
            CategoriesController objCategories = new CategoriesController();
            IEnumerable<Categories> colCategories = objCategories.GetCategoriesParent(0);
            treeView1.Nodes.Clear();
            foreach (Categories objCategory in colCategories)
            {
                TreeNode objTreeNode = new TreeNode(objCategory.CatName, objCategory.CatID.ToString());
                objTreeNode.SelectAction = TreeNodeSelectAction.None;
                IEnumerable<Categories> colCategoriesChild = objCategories.GetCategoriesChild(objCategory.CatID);

                foreach (Categories objCatChild in colCategoriesChild)
                {
                    TreeNode objTreeNodeChild = new TreeNode(objCatChild.CatName, objCatChild.CatID.ToString());
                    objTreeNodeChild.SelectAction = TreeNodeSelectAction.None;
                    objTreeNode.ChildNodes.Add(objTreeNodeChild);
                }
                treeView1.Nodes.Add(objTreeNode);
            }
        }

        /// <summary>
        /// Saves the form in one pass. It loads or creates the view, copies control values onto it
        /// in a fixed order where later steps overwrite earlier ones, replaces the view's
        /// categories, updates the view, stores the SocialGroups setting and redirects. The shared
        /// section after the create branch sets the same fields again, so UpdateView at the end
        /// writes the final values for new and existing views alike.
        /// </summary>
        protected void BFinish_Click(object sender, EventArgs e)
        {
            // Update Views
            ViewController objViewController = new ViewController();
            Views objView = new Views();
            objView = objViewController.GetViewModule(ModuleId);
         
            ViewSettingController objViewSettingController = new ViewSettingController();
            
            // First save: a view is created with the basic fields and its SocialGroups setting is
            // written right away. All the update steps below then run for it as well.
            if (objView == null) // create a new view
            {
                objView = new Views();
                objView.CreatedByUser = UserInfo.UserID;
                objView.CreatedDT = DateTime.Now;
                objView.LastModifiedDT = DateTime.Now;
                objView.ModuleID = ModuleId;

                if (UseMetaCheck.Checked == true)
                {
                    objView.UseMeta = true;
                }
                else
                {
                    objView.UseMeta = false;
                }

                if (RelatedCheck.Checked == true)
                {
                    // Convert.ToInt32 throws FormatException on a non-numeric count, so saving
                    // related content needs a whole number in the box, for example "5".
                    objView.NumRelatedContent = Convert.ToInt32(NumRelatedtxt.Value);
                    objView.RelatedContent = true;
                }
                else
                {
                    objView.RelatedContent = false;
                }

                if (CDynamic.Checked == true)
                {
                    // Dynamic views store the one details template in both TemplateID and
                    // TemplateDetailsID. The "0" placeholder stores 0 in both.
                    objView.TemplateDetailsID = Convert.ToInt32(DDTemplateDyn.SelectedValue);
                    objView.TemplateID = Convert.ToInt32(DDTemplateDyn.SelectedValue);

                    objView.UseMeta = UseMetaCheck.Checked;
                }
                else
                {
                    objView.TemplateID = Convert.ToInt32(DDSelectTemplate.SelectedValue);
                }

                // CreateView is called before the setting below, which takes objView.ViewID for
                // its ViewID.
                objViewController.CreateView(objView);

                // Social Groups
                ViewSetting objViewSettingSocialGroups = new ViewSetting();
                // The value is the checkbox state as "True" or "False", which loadArticle reads
                // back with Convert.ToBoolean.
                objViewSettingSocialGroups.Setting = "SocialGroups";
                objViewSettingSocialGroups.Value = SocialGroups.Checked.ToString();
                objViewSettingSocialGroups.ViewID = objView.ViewID;
                objViewSettingController.CreateViewSetting(objViewSettingSocialGroups);
            }
            
            // From here the create and edit paths share code, so every field below is written for
            // both.
            objView.LastModifiedByUser = UserInfo.UserID;
            objView.LastModifiedDT = DateTime.Now;
            

            if (CDynamic.Checked == true)
            {
                objView.TemplateDetailsID = Convert.ToInt32(DDTemplateDyn.SelectedValue);
                objView.TemplateID = Convert.ToInt32(DDTemplateDyn.SelectedValue);
                objView.UseMeta = UseMetaCheck.Checked;
            }
            else
            {
                objView.TemplateID = Convert.ToInt32(DDSelectTemplate.SelectedValue);
            }

            if (RelatedCheck.Checked == true)
            {
                objView.NumRelatedContent = Convert.ToInt32(NumRelatedtxt.Value);
                objView.RelatedContent = true;
            }
            else
            {
                objView.RelatedContent = false;
            }

            if (UseMetaCheck.Checked == true)
            {
                objView.UseMeta = true;
            }
            else
            {
                objView.UseMeta = false;
            }

            // Only a bound article list yields a non-empty value. Otherwise ContentID keeps its
            // stored value.
            if (DDSelectArticle.SelectedValue != "")
            {
                objView.ContentID = Convert.ToInt32(DDSelectArticle.SelectedValue);
            }

            // In single-article mode DDSelectFSet picks the article's content set, not a list
            // field set, so ListFieldSetID is cleared (loadArticle reads null as single article).
            if (DDSelectFSet.SelectedValue != "" && ArticleMode.Checked == false)
            {
                objView.ListFieldSetID = Convert.ToInt32(DDSelectFSet.SelectedValue);
            }
            else if (ArticleMode.Checked) objView.ListFieldSetID = null;

            FieldSetController objFieldsetController = new FieldSetController();
            // These overrides run after the list/article choice. Category-tag views point
            // ListFieldSetID at the set GetFieldSetAdminName returns for 2, and archive views at
            // the set it returns for 3. loadArticle later tells these modes apart by that set's
            // FSetTypeID. If both boxes were checked, the archive step, running second, would
            // decide.
            if (CCategoryTag.Checked == true)
            {
                objView.ListFieldSetID = (objFieldsetController.GetFieldSetAdminName(2)).FieldSetID;
            }
            if (CArchive.Checked == true)
            {
                objView.ListFieldSetID = (objFieldsetController.GetFieldSetAdminName(3)).FieldSetID;
            }

            // TabID (capital D) is the dropdown of portal pages, while TabId is the page this
            // module sits on. With SamePage true, the current page's ID is stored as a string.
            if (OtherPageCB.Checked == true)
            {
                objView.SamePage = false;
                objView.TabID = TabID.SelectedValue;
            }
            else
            {
                objView.SamePage = true;
                objView.TabID = TabId.ToString();
            }

            // The details-template placeholder has value "0", which passes this test, so leaving
            // it selected stores TemplateDetailsID 0. Only an unbound list gives "" and keeps the
            // earlier value, such as the dynamic template set above.
            if (DDTemplateList.SelectedValue != "")
            {
                objView.TemplateDetailsID = Convert.ToInt32(DDTemplateList.SelectedValue);
            }
                        
            objView.Dynamic = CDynamic.Checked;
            objView.AllowComments = AllowCommentscheck.Checked;
            // The login rule is saved as the selected item's value, but loadDynamic and
            // loadArticle restore it as SelectedIndex. The round trip holds only while each item's
            // value equals its position, for example value "1" at index 1. A non-numeric value
            // makes Convert.ToInt32 throw.
            objView.AllowCommentsLogin = Convert.ToInt32(DDAllowCommentsLogin.SelectedValue);
            // Select Category

            ViewCategoriesController objViewCategoriesController = new ViewCategoriesController();
            // Existing category rows are deleted first and rebuilt from the ticked nodes, so the
            // saved set is replaced rather than merged. CheckedNodes includes ticked children at
            // any depth, and each is saved by the CatID held in its node value.
            objViewCategoriesController.DeleteViewCategories(objView.ViewID);

            if (CategoryOneTreeView.CheckedNodes.Count > 0)
            {
                foreach (TreeNode node in CategoryOneTreeView.CheckedNodes)
                {
                    ViewCategories objViewCategories = new ViewCategories();
                    objViewCategories.CatID = Convert.ToInt32(node.Value);
                    objViewCategories.ViewID = objView.ViewID;
                    objViewCategoriesController.CreateViewCategory(objViewCategories);
                }
                objView.CategoryOneFilter = true;
            }
            else
            {
                objView.CategoryOneFilter = false;
                lblNoCategoriesExist.Visible = true;
            }

            // The second tree only sets this flag; none of its ticked categories are stored as
            // rows.
            if (CategoryAllTreeView.CheckedNodes.Count > 0)
            {
                objView.CategoryAllFilter = true;
            }
            else
            {
                objView.CategoryAllFilter = false;
            }

            // Order field values: "0" is None, -1 to -4 are published date, end date, title and
            // sort order, and positive numbers are field IDs. Only an unbound list skips the
            // assignment.
            if (DDOrderField.SelectedValue != "")
            {
                objView.OrderField = Convert.ToInt32(DDOrderField.SelectedValue);
            }
            // Stored as the item's position: 0 for Asc and 1 for Desc, matching the order in which
            // loadArticle inserts those two items at the top.
            objView.OrderFilter = DDOrderFilter.SelectedIndex;
            objView.Sitemap = SitemapCheck.Checked;
            objView.Bootstrap = AddBootstrap.Checked;

            // Convert.ToInt32 accepts only whole numbers here. "10" stores 10, while text such as
            // "ten" throws FormatException.
            if (NumArttxt.Text != "")
            {
                objView.NumArticles = Convert.ToInt32(NumArttxt.Text);
            }
            objView.ModuleUrl = ModuleUrlcheck.Checked;
            objView.Paging = PagingCB.Checked;
            objView.Scrolling = ScrollingCB.Checked;

            // Category-tag views override several choices made above: the template IDs, the page
            // choice and the content set for tags are all taken from the category-tag controls.
            if (CCategoryTag.Checked == true)
            {
                TemplatesController objCatTagTemplatesController = new TemplatesController();
                TemplatesController objTemplatesController = new TemplatesController();

                // Both template IDs come from the one cat-tag template list, replacing any list or
                // details choice stored above.
                objView.TemplateID = Convert.ToInt32(DDSelectTemplate.SelectedValue);
                objView.TemplateDetailsID = objView.TemplateID;

                // Only the "Tag" value counts as true; every other item stores false.
                if (DDCatTag.SelectedValue == "Tag")
                {
                    objView.CategoryTag = true;
                }
                else
                {
                    objView.CategoryTag = false;
                }

                if (OtherPageCB.Checked == true)
                {
                    objView.SamePage = false;
                    objView.TabID = TabID.SelectedValue;
                }
                else
                {
                    objView.SamePage = true;
                    objView.TabID = TabId.ToString();
                }

                // CategoryTagFSet comes from DDCatTagFSet, which DDSelectFSet_SelectedIndexChanged
                // sets to the content set chosen in DDSelectFSet.
                objView.CategoryTagFSet = Convert.ToInt32(DDCatTagFSet.SelectedValue);
            }

            if (CArchive.Checked == true)
            {
                TemplatesController objTemplatesController = new TemplatesController();

                if (OtherPageCB.Checked == true)
                {
                    objView.SamePage = false;
                    objView.TabID = TabID.SelectedValue;
                }
                else
                {
                    objView.SamePage = true;
                    objView.TabID = TabId.ToString();
                }

                // For archives, DDSelectFSet names the content set being archived. Its placeholder
                // "0" stores 0, and an empty value throws on conversion.
                objView.ArchiveFSet = Convert.ToInt32(DDSelectFSet.SelectedValue);
            }

            if (AbsoluteUrlCheck.Checked == true)
            {
                objView.AbsoluteUrl = true;
            }
            else
            {
                objView.AbsoluteUrl = false;
            }

            // UpdateView writes every field set above in one call, for new and existing views
            // alike.
            objViewController.UpdateView(objView);

            // A setting whose Value is null is treated as missing and created. Otherwise the
            // setting is fetched again and updated in place with the checkbox state.
            if (objViewSettingController.GetViewSettingByViewName(objView.ViewID, "SocialGroups").Value == null)
            {
                ViewSetting objViewSetting = new ViewSetting();
                objViewSetting.Setting = "SocialGroups";
                objViewSetting.Value = SocialGroups.Checked.ToString();
                objViewSetting.ViewID = objView.ViewID;
                objViewSettingController.CreateViewSetting(objViewSetting);
            }
            else
            {
                ViewSetting objViewSetting = new ViewSetting();
                objViewSetting = objViewSettingController.GetViewSettingByViewName(objView.ViewID, "SocialGroups");
                objViewSetting.Value = SocialGroups.Checked.ToString();
                objViewSettingController.UpdateViewSetting(objViewSetting);
            }
            
            DDSelectArtDiv.Visible = BFinish.Visible = false;
            Finishlbl.Text = Localization.GetString("Finishlbl", LocalResourceFile);
            Finishlbl.Visible = true;

            Utilities.FirstTime(TabModuleId);
            // Globals.NavigateURL() gives the current page's default URL.
            // Response.Redirect(string) ends the response, so nothing after this line runs.
            Response.Redirect(Globals.NavigateURL());
        }

        /// <summary>
        /// Writes each number followed by a comma, including after the last one. {3, 7} gives
        /// "3,7,", and an empty array gives an empty string.
        /// </summary>
        static string ConvertStringArrayToString(int[] array)
        {
            // Concatenate all the elements into a StringBuilder.
            StringBuilder builder = new StringBuilder();
            foreach (int value in array)
            {
                builder.Append(value);
                builder.Append(',');
            }
            return builder.ToString();
        }

        #region Strings
        public string getrazor()
        {
            ContentController objContentController = new galdeno.Modules.ContentPro.Components.ContentController();
            string strContentID = Convert.ToString(DDSelectArticle.SelectedValue);
            IEnumerable<ContentData> colArticleXML = objContentController.GetArticlesNameArt(strContentID);

            XmlDocument objXML = new XmlDocument();

            foreach (ContentData objArticleXML in colArticleXML)
            {
                objXML.LoadXml(objArticleXML.ContentXML);
            }

            XmlNodeList xmlList_Title = objXML.GetElementsByTagName("Field");

            string strCSS = "@inherits DotNetNuke.Web.Razor.DotNetNukeWebPage<galdeno.Modules.ContentPro.Components.RazorModel>\n";
            return (strCSS + " @foreach (var Item in Model.Content.List){ " );
        }

        /// <summary>
        /// Strips ? : / * " &lt; &gt; | from the name and joins the result under Location and
        /// Folder. For "News:Top?.cshtml" the result is the portal home path plus
        /// ContentProTemplates and NewsTop.cshtml. A backslash is not in the character class, so it
        /// is kept.
        /// </summary>
        public string getPath(string name)
        {
            string strCleanTitle = Regex.Replace(name, @"[?:\/*" + "\"<>" + @"|]", "");
            // Location is already a physical path, so the joined path needs no MapPath.
            string strPath = Path.Combine(Location, Folder);
            strPath = Path.Combine(strPath, strCleanTitle);
            return strPath;
        }
        #endregion

        #region Buttons Events

        /// <summary>
        /// Switches the form to single-article mode. It hides the list-only options (order, paging,
        /// sitemap, page choice, trees) and shows the content set and template pickers. It fills
        /// them with every field set and with GetTemplateView(2), each headed by a "0" placeholder.
        /// The article picker appears only after DDSelectFSet_SelectedIndexChanged runs.
        /// </summary>
        protected void ArticleMode_CheckedChanged(object sender, EventArgs e)
        {
            DDOrderDiv.Visible = DDSelectArtDiv.Visible = false;
            OtherTabDiv.Visible = OtherTablblDiv.Visible = false;
            BootstrapDiv.Visible = true;
            OrderFieldlbl.Visible = DDOrderField.Visible = DDOrderFilter.Visible = false;
            DDSelectTemplateDiv.Visible = true;
            // ListMode is unchecked here so that only one display mode stays checked.
            ListMode.Checked = OtherTabDiv.Visible = DDTemplateList.Visible = SelectTempListlbl.Visible = false;
            TreeOneDiv.Visible = TreeAllDiv.Visible = false;
            BFinish.Visible = SelectSamePage.Visible = OtherPageCB.Visible = false;
            DDSelectFSetDiv.Visible = true;
            PagingDiv.Visible = ScrollingDiv.Visible = false;
            SitemapDiv.Visible = false;
            AbsoluteUrlDiv.Visible = AbsoluteUrlCheck.Visible = AbsoluteUrllbl.Visible = false;
            TemplatesController objTemplatesController = new TemplatesController();

            FieldSetController objFieldsetController = new FieldSetController();
            DDSelectFSet.DataSource = objFieldsetController.GetFieldSet();
            DDSelectFSet.DataTextField = "FieldSetName";
            DDSelectFSet.DataValueField = "FieldSetID";
            DDSelectFSet.DataBind();
            AllowCommentsDiv.Visible = true;
            DivUseMeta.Visible = DivRelated.Visible = true;
            DivNumRelated.Visible = false;
            ListItem objDDListDefaultValue = new ListItem(Localization.GetString("Please Select", LocalResourceFile), "0");
            DDSelectFSet.Items.Insert(0, objDDListDefaultValue);

            DDSelectTemplate.DataSource = objTemplatesController.GetTemplateView(2);
            DDSelectTemplate.DataTextField = "TemplateName";
            DDSelectTemplate.DataValueField = "TemplateID";
            ListItem objDDListDefaultValue2 = new ListItem(Localization.GetString("Please Select", LocalResourceFile), "0");
            DDSelectTemplate.DataBind();
            DDSelectTemplate.Items.Insert(0, objDDListDefaultValue2);

            SelectTemplatelbl.Text = Localization.GetString("SelectTemplate", LocalResourceFile);

            NumberOfArticles.Visible = false;

        }

        /// <summary>
        /// Switches to list mode. It shows the paging, scrolling, sitemap, absolute URL and
        /// article-count options, rebinds the content sets and fills the template list from
        /// GetTemplateView(1). Order, page and category controls appear only once
        /// DDSelectTemplate_SelectedIndexChanged runs for a chosen template.
        /// </summary>
        protected void ListMode_CheckedChanged(object sender, EventArgs e)
        {
            ArticleMode.Checked = DDSelectArtDiv.Visible = TreeAllDiv.Visible = TreeOneDiv.Visible = false; //keep it false
            BootstrapDiv.Visible = true;
            OrderFieldlbl.Visible = DDOrderField.Visible = DDOrderFilter.Visible = false;
            DDSelectTemplateDiv.Visible = true;
            BFinish.Visible = false;
            DDSelectFSetDiv.Visible = true;
            PagingDiv.Visible = ScrollingDiv.Visible = true;
            SitemapDiv.Visible = true;
            AbsoluteUrlDiv.Visible = AbsoluteUrlCheck.Visible = AbsoluteUrllbl.Visible = true;
            FieldSetController objFieldsetController = new FieldSetController();
            DDSelectFSet.DataSource = objFieldsetController.GetFieldSet();
            DDSelectFSet.DataTextField = "FieldSetName";
            DDSelectFSet.DataValueField = "FieldSetID";
            DDSelectFSet.DataBind();
            ListItem objDDListDefaultValue = new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0");
            DDSelectFSet.Items.Insert(0, objDDListDefaultValue);
            AllowCommentsDiv.Visible = true;
            DivUseMeta.Visible = DivRelated.Visible = false;
            DivNumRelated.Visible = false;

            TemplatesController objTemplatesController = new TemplatesController();
            DDSelectTemplate.DataSource = objTemplatesController.GetTemplateView(1);
            DDSelectTemplate.DataTextField = "TemplateName";
            DDSelectTemplate.DataValueField = "TemplateID";
            DDSelectTemplate.DataBind();
            ListItem objDDSelectTemplate = new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0");
            // The placeholder is inserted after DataBind here, so it survives.
            DDSelectTemplate.Items.Insert(0, objDDSelectTemplate);
            SelectTemplatelbl.Text = Localization.GetString("SelectTempList", LocalResourceFile);

            NumberOfArticles.Visible = true;
        }

        /// <summary>
        /// Keeps the current page ID in the hidden H_TabID field and unchecks the other-page box.
        /// BFinish_Click reads OtherPageCB, so unchecking it here is what makes the save use the
        /// current page.
        /// </summary>
        protected void SamePage_CheckedChanged(object sender, EventArgs e)
        {
            H_TabID.Value = TabId.ToString();
            OtherPageCB.Checked = false;
            OtherTabDiv.Visible = false;
        }

        /// <summary>
        /// Shows the page picker and fills it. Unlike OtherPage_CheckedChanged1, it does not hide
        /// the picker when the box is unchecked.
        /// </summary>
        protected void OtherPage_CheckedChanged(object sender, EventArgs e)
        {           
            OtherTabDiv.Visible = true;
            LoadDetailsPageTabs();
        }

        /// <summary>
        /// Returns to the article/list family. It shows the list-related options and the mode
        /// choice, hides the dynamic pickers and unchecks CDynamic, so only one top-level choice
        /// stays on.
        /// </summary>
        protected void CArticle_CheckedChanged(object sender, EventArgs e)
        {
            PagingCB.Visible = Paginglbl.Visible = SitemapCheck.Visible = Sitemaplbl.Visible = ModuleUrlcheck.Visible = ModuleUrllbl.Visible = true;
            ScrollingDiv.Visible = AbsoluteUrlDiv.Visible = AbsoluteUrlCheck.Visible = AbsoluteUrllbl.Visible = BootstrapDiv.Visible = DDSelectTemplateDiv.Visible = true;
            SelectFSetDynlbl.Visible = DDFSetDyn.Visible = DDSelectTemplateDynDiv.Visible = false;
            selectListArtDiv.Visible = ArticleMode.Visible = true;
            DDCatTagFSetDiv.Visible = DDCatTagFSetlbl.Visible = DDCatTagFSet.Visible = NumberOfArticles.Visible = false;
            CDynamic.Checked = false;
            AllowCommentscheck.Visible = AllowCommentsDiv.Visible = AllowCommentslbl.Visible = true;

        }

        /// <summary>
        /// Switches to dynamic mode. Only the content set picker DDFSetDyn and the bootstrap, meta,
        /// related and comment options remain, and DDFSetDyn is refilled with its "0" placeholder
        /// selected.
        /// </summary>
        protected void CDynamic_CheckedChanged(object sender, EventArgs e)
        {
            DDCatTag.Visible = DDCatTaglbl.Visible = DDCatTagDiv.Visible = false;
            DDCatTagFSetDiv.Visible = DDCatTagFSetlbl.Visible = DDCatTagFSet.Visible = false;
            DDSelectTemplateDynDiv.Visible = DDSelectFSetDynDiv.Visible = BootstrapDiv.Visible = true;
            AbsoluteUrlDiv.Visible = AbsoluteUrlCheck.Visible = AbsoluteUrllbl.Visible = false;
            ScrollingDiv.Visible = PagingCB.Visible = Paginglbl.Visible = SitemapCheck.Visible = Sitemaplbl.Visible = NumberOfArticles.Visible = ModuleUrlcheck.Visible = ModuleUrllbl.Visible = false;
            SelectFSetDynlbl.Visible = DDFSetDyn.Visible = true;            
            selectListArtDiv.Visible = ArticleMode.Visible = DDSelectTemplateDiv.Visible = DDTemplateList.Visible = SelectTempListlbl.Visible = false;
            TreeOneDiv.Visible = TreeAllDiv.Visible = SelectSamePage.Visible = OtherPageCB.Visible = false; 
            // This second assignment overrides the one above. The dynamic template picker
            // therefore stays hidden until DDFSetDyn_SelectedIndexChanged shows it for a chosen
            // content set.
            DDSelectTemplateDynDiv.Visible = DDSelectArtDiv.Visible = BFinish.Visible = false;
            SelectTemplateDynlbl.Text = Localization.GetString("SelectTemplateDynlbl", LocalResourceFile);
            SelectFSetDynlbl.Text = Localization.GetString("SelectFSetDynlbl", LocalResourceFile);
            DDSelectFSetDiv.Visible = false;
            DivUseMeta.Visible = DivRelated.Visible = true;
            DivNumRelated.Visible = false;
            CArticle.Checked = false;
            FieldSetController objFieldsetController = new FieldSetController();
            DDFSetDyn.DataSource = objFieldsetController.GetFieldSet();
            DDFSetDyn.DataTextField = "FieldSetName";
            DDFSetDyn.DataValueField = "FieldSetID";
            DDFSetDyn.DataBind();
            ListItem objDDListDefaultValue = new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0");
            DDFSetDyn.Items.Insert(0, objDDListDefaultValue);
            DDFSetDyn.SelectedIndex = 0;
            DDOrderFilter.Visible = OrderFieldlbl.Visible = DDOrderField.Visible = false;
            AllowCommentsDiv.Visible = true;
        }

        #endregion
        #region Editviewdynamic
        /// <summary>
        /// Restores dynamic mode by walking TemplateDetailsID to its template, then to that
        /// template's field set. It selects that set in DDFSetDyn, fills DDTemplateDyn with the
        /// set's details templates and selects the saved template. A set or template missing from
        /// its list is left unselected by the FindByValue checks.
        /// </summary>
        public void loadDynamic(Views objView)
        {
            // load view data
            if (objView != null)
            {
                DDCatTag.Visible = DDCatTaglbl.Visible = DDCatTagDiv.Visible = false;
                DDCatTagFSetDiv.Visible = DDCatTagFSetlbl.Visible = DDCatTagFSet.Visible = false;
                AllowCommentsDiv.Visible = true;
                DDOrderFilter.Visible = OrderFieldlbl.Visible = DDOrderField.Visible = false;
                SelectFSetDynlbl.Visible = DDFSetDyn.Visible = true;
                BootstrapDiv.Visible = true;
                DDCatTag.Visible = DDCatTaglbl.Visible = DDCatTagDiv.Visible = false;
                BFinish.Visible = DDSelectTemplateDynDiv.Visible = true;
                PagingDiv.Visible = ScrollingDiv.Visible = false;
                SitemapDiv.Visible = false;
                ModuleUrlDiv.Visible = false;
                AbsoluteUrlDiv.Visible = AbsoluteUrlCheck.Visible = AbsoluteUrllbl.Visible = false;
                SelectTemplateDynlbl.Text = Localization.GetString("SelectTemplateDynlbl", LocalResourceFile);
                SelectFSetDynlbl.Text = Localization.GetString("SelectFSetDynlbl", LocalResourceFile);
                CArticle.Checked = false;
                FieldSetController objFieldsetController = new FieldSetController();
                DDFSetDyn.DataSource = objFieldsetController.GetFieldSet();
                DDFSetDyn.DataTextField = "FieldSetName";
                DDFSetDyn.DataValueField = "FieldSetID";
                DDFSetDyn.DataBind();
                int intValue = 0;

                TemplatesController objTemplatesController = new TemplatesController();
                Templates objTemplates = new Templates();
                // If TemplateDetailsID is null, Convert.ToInt32 yields 0 for the lookup.
                objTemplates = objTemplatesController.GetTemplatesTempDetails(Convert.ToInt32(objView.TemplateDetailsID));
                intValue = objTemplates.FieldSetID;
                FieldSet objFieldSet = new FieldSet();
                objFieldSet = objFieldsetController.GetFieldSetID(intValue);

                // The FindByValue check guards SelectedValue, which throws
                // ArgumentOutOfRangeException for a value that is not in the list.
                if (DDFSetDyn.Items.FindByValue(objFieldSet.FieldSetID.ToString()) != null)
                {
                    DDFSetDyn.SelectedValue = objFieldSet.FieldSetID.ToString();
                }

                AllowCommentscheck.Checked = objView.AllowComments;
                // Restored by index, while BFinish_Click saves the item's value; the two match
                // only while values equal positions.
                DDAllowCommentsLogin.SelectedIndex = objView.AllowCommentsLogin;
                BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);

                if (RelatedCheck.Checked == true)
                {
                    NumRelatedtxt.Value = objView.NumRelatedContent.ToString();
                    RelatedCheck.Checked = true;
                }
                else
                {
                    RelatedCheck.Checked = false;
                }
                DivNumRelated.Visible = true;

                DivUseMeta.Visible = DivRelated.Visible = true;

                if (objView.UseMeta)
                {
                    UseMetaCheck.Checked = true;
                }
                else
                {
                    UseMetaCheck.Checked = false;
                }

                if (objView.RelatedContent == true)
                {
                    NumRelatedtxt.Value = objView.NumRelatedContent.ToString();
                    RelatedCheck.Checked = true;
                }
                else
                {
                    RelatedCheck.Checked = false;
                }
                DivNumRelated.Visible = DivRelated.Visible = true;

                // Only the details templates of the set reached through the saved template are
                // listed. Picking another set later goes through DDFSetDyn_SelectedIndexChanged,
                // which rebinds this list.
                DDTemplateDyn.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(objFieldSet.FieldSetID, TemplateTypes.Details);
                DDTemplateDyn.DataTextField = "TemplateName";
                DDTemplateDyn.DataValueField = "TemplateID";
                DDTemplateDyn.DataBind();
                if (DDTemplateDyn.Items.FindByValue(objTemplates.TemplateID.ToString()) != null)
                {
                    DDTemplateDyn.SelectedValue = objTemplates.TemplateID.ToString();
                }
            }
        }
        #endregion

        private void LoadFieldsetsDDL()
        {
        }

        #region Edit View
        /// <summary>
        /// Restores the article family and picks the sub-mode from ListFieldSetID. Null means one
        /// article, a set with FSetTypeID 3 means an archive, FSetTypeID 2 means category or tag
        /// pages, and any other set means a list. Each branch binds its dropdowns before selecting
        /// saved values, since a selection only applies to items already present.
        /// </summary>
        public void loadArticle(Views objView)
        {
            // load view data
            if (objView != null)
            {
                selectListArtDiv.Visible = true;
                CDynamic.Checked = false;
                ViewSettingController objViewSettingController = new ViewSettingController();
                // Convert.ToBoolean reads the "True"/"False" string saved by BFinish_Click; a null
                // string gives false.
                SocialGroups.Checked = Convert.ToBoolean(objViewSettingController.GetViewSettingByViewName(objView.ViewID, "SocialGroups").Value);

                if (objView.Sitemap)
                {
                    SitemapCheck.Checked = true;
                }
                else
                {
                    SitemapCheck.Checked = false;
                }

                // Paging takes precedence: with paging on, scrolling is shown as off whatever was
                // stored.
                if (objView.Paging)
                {
                    PagingCB.Checked = true;
                    ScrollingCB.Checked = false;
                }
                else
                {
                    PagingCB.Checked = false;
                    ScrollingCB.Checked = objView.Scrolling;
                }

                // When comments are off, the login choice is hidden with display:none, so it still
                // renders and posts back, and its saved index is not restored.
                if (objView.AllowComments)
                {
                    AllowCommentsDiv.Visible = true;
                    AllowCommentscheck.Checked = true;
                    DDAllowCommentsLogin.SelectedIndex = objView.AllowCommentsLogin;
                }
                else
                {
                    AllowCommentscheck.Visible = AllowCommentsDiv.Visible = AllowCommentslbl.Visible = true;
                    DDAllowCommentsLogin.Style.Add("display", "none");
                    AllowCommentsLoginlbl.Style.Add("display", "none");
                }
                //Show Articles
                if (objView.ListFieldSetID == null)
                {
                    PagingDiv.Visible = ScrollingDiv.Visible = false;
                    SitemapDiv.Visible = false;
                    AbsoluteUrlDiv.Visible = AbsoluteUrlCheck.Visible = AbsoluteUrllbl.Visible = false;
                    DDCatTag.Visible = DDCatTaglbl.Visible = DDCatTagDiv.Visible = false;
                    DDOrderFilter.Visible = DDOrderField.Visible = OrderFieldlbl.Visible = false;
                    DDSelectTemplateDiv.Visible = true;
                    ListMode.Checked = false;
                    ArticleMode.Checked = true;
                    BootstrapDiv.Visible = true;
                    BFinish.Visible = false;
                    DDSelectFSetDiv.Visible = true;
                    TemplatesController objTemplatesController = new TemplatesController();
                    MyGlobals.FieldSet = objView.TemplateID;
                    int intFieldSetID = 0;
                    ContentController objContentController = new ContentController();
                    Templates objTemplates = new Templates();
                    // The saved TemplateID leads to its template and that template's field set.
                    // That set drives the content set, template and article selections below.
                    objTemplates = objTemplatesController.GetTemplatesTempDetails(Convert.ToInt32(objView.TemplateID));
                    intFieldSetID = objTemplates.FieldSetID;
                    string FieldSetTemplate = objTemplates.TemplateName.ToString();

                    FieldSetController objFieldSetController = new FieldSetController();
                    FieldSet objFieldSetByTemplate = new FieldSet();
                    objFieldSetByTemplate = objFieldSetController.GetFieldSetID(intFieldSetID);
                    DDSelectFSet.DataSource = objFieldSetController.GetFieldSet();
                    DDSelectFSet.DataTextField = "FieldSetName";
                    DDSelectFSet.DataValueField = "FieldSetID";
                    DDSelectFSet.DataBind();
                    ListItem objDDListDefaultValue = new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0");
                    DDSelectFSet.Items.Insert(0, objDDListDefaultValue);

                    if (objFieldSetByTemplate != null)
                    {
                        if (DDSelectFSet.Items.FindByValue(objFieldSetByTemplate.FieldSetID.ToString()) != null)
                        {
                            DDSelectFSet.SelectedValue = objFieldSetByTemplate.FieldSetID.ToString();
                        }
                    }

                    DivUseMeta.Visible = true;

                    if (objView.UseMeta == true)
                    {
                        UseMetaCheck.Checked = true;
                    }
                    else
                    {
                        UseMetaCheck.Checked = false;
                    }

                    DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(intFieldSetID, TemplateTypes.Details);
                    DDSelectTemplate.DataTextField = "TemplateName";
                    DDSelectTemplate.DataValueField = "TemplateID";
                    DDSelectTemplate.DataBind();

                    ListItem objDDSelectTemplate = new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0");
                    DDSelectTemplate.Items.Insert(0, objDDSelectTemplate);

                    if (DDSelectTemplate.Items.FindByValue(objView.TemplateID.ToString()) != null)
                    {
                        DDSelectTemplate.SelectedValue = objView.TemplateID.ToString();
                    }
                    BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);
                    SelectTempListlbl.Text = Localization.GetString("SelectTemplate", LocalResourceFile);
                    DDSelectArtDiv.Visible = BFinish.Visible = true;
                    Finishlbl.Visible = false;
                    // Articles for the same field set come from GetArticlesDel, shown by Title and
                    // keyed by ContentID. Convert.ToInt32 turns a null ContentID into 0 before the
                    // lookup.
                    DDSelectArticle.DataSource = objContentController.GetArticlesDel(intFieldSetID);
                    DDSelectArticle.DataTextField = "Title";
                    DDSelectArticle.DataValueField = "ContentID";
                    DDSelectArticle.DataBind();
                    ContentData objArticle = objContentController.GetArticlesID(Convert.ToInt32(objView.ContentID));
                    if (objArticle != null)
                    {
                        if (DDSelectArticle.Items.FindByValue(objArticle.ContentID.ToString()) != null)
                        {
                            DDSelectArticle.SelectedValue = objArticle.ContentID.ToString();
                        }
                    }


                    if (objView.RelatedContent == true)
                    {
                        NumRelatedtxt.Value = objView.NumRelatedContent.ToString();
                        RelatedCheck.Checked = true;
                    }
                    else
                    {
                        RelatedCheck.Checked = false;
                    }
                    DivNumRelated.Visible = DivRelated.Visible = true;
                }
                else
                {
                    FieldSetController objFieldsetController = new FieldSetController();
                    // BFinish_Click stores the set from GetFieldSetAdminName(3) for archives and
                    // from GetFieldSetAdminName(2) for category tags. Its FSetTypeID is how the
                    // branches below tell them apart.
                    if ((objFieldsetController.GetFieldSetByID(objView.ListFieldSetID)).FSetTypeID == 3) // is archive
                    {
                        DDCatTag.Visible = DDCatTagDiv.Visible = DDCatTaglbl.Visible = false;
                        DDSelectFSetDynDiv.Visible = BootstrapDiv.Visible = true;
                        DDSelectTemplateDynDiv.Visible = Paginglbl.Visible = PagingCB.Visible = ScrollingDiv.Visible = false;
                        SitemapCheck.Visible = Sitemaplbl.Visible = false;
                        SelectFSetDynlbl.Visible = DDFSetDyn.Visible = NumberOfArticles.Visible = ModuleUrlcheck.Visible = ModuleUrllbl.Visible = false;
                        SelectTempListlbl.Visible = DDSelectTempListDiv.Visible = false;
                        selectListArtDiv.Visible = ArticleMode.Visible = DDTemplateList.Visible = false;
                        TreeOnelbl.Visible = TreeAlllbl.Visible = OtherPageCB.Visible = SelectSamePage.Visible = false;
                        DDSelectArtDiv.Visible = BFinish.Visible = false;
                        SelectTemplateDynlbl.Text = Localization.GetString("SelectTemplateDynlbl", LocalResourceFile);
                        SelectFSetDynlbl.Text = Localization.GetString("SelectFSetDynlbl", LocalResourceFile);
                        DDSelectFSetDiv.Visible = SelectFSetlbl.Visible = DDSelectFSet.Visible = true;
                        DDOrderFilter.Visible = OrderFieldlbl.Visible = DDOrderField.Visible = false;
                        AllowCommentsDiv.Visible = false;
                        DDSelectTemplateDynDiv.Visible = DDSelectFSetDynDiv.Visible = false;
                        CArchive.Checked = true;
                        AbsoluteUrlDiv.Visible = AbsoluteUrlCheck.Visible = AbsoluteUrllbl.Visible = true;
                        // Several controls hidden a few lines up are shown again here. The last
                        // assignment to each Visible decides, so the archive layout ends with the
                        // page choice, template picker and save button visible.
                        SelectSamePage.Visible = OtherPageCB.Visible = SelectTempListlbl.Visible = OtherTablblDiv.Visible = SelectTemplatelbl.Visible = DDSelectTemplateDiv.Visible = BFinish.Visible = true;
                        BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);
                        SelectSamePage.Text = Localization.GetString("SelectSamePage", LocalResourceFile);
                        // Only the other-page case needs work. The page list is filled before the
                        // saved TabID is selected, because SelectedValue needs the item to exist;
                        // a value not in the list throws ArgumentOutOfRangeException.
                        if (objView.SamePage == false)
                        {
                            OtherTabDiv.Visible = true;
                            OtherPageCB.Checked = true;
                            LoadDetailsPageTabs();
                            TabID.SelectedValue = objView.TabID;
                        }

                        // Select Template
                        TemplatesController objTemplatesController = new TemplatesController();
                        FieldSetController objFieldSetController = new FieldSetController();
                        if (objView.AbsoluteUrl == true)
                        {
                            AbsoluteUrlCheck.Checked = true;
                        }
                        else
                        {
                            AbsoluteUrlCheck.Checked = false;
                        }

                        DDSelectFSet.DataSource = objFieldsetController.GetFieldSet();
                        DDSelectFSet.DataTextField = "FieldSetName";
                        DDSelectFSet.DataValueField = "FieldSetID";
                        DDSelectFSet.DataBind();
                        if (DDSelectFSet.Items.FindByValue(objView.ArchiveFSet.ToString()) != null)
                        {
                            DDSelectFSet.SelectedValue = objView.ArchiveFSet.ToString();
                        }

                        // The first bind and selection use the archive templates of the
                        // GetFieldSetAdminName(3) set. The list is then rebound from the view's
                        // own ArchiveFSet, so only that second list and the TemplateID selection
                        // remain.
                        DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(objFieldSetController.GetFieldSetAdminName(3).FieldSetID, TemplateTypes.Archive);
                        DDSelectTemplate.DataTextField = "TemplateName";
                        DDSelectTemplate.DataValueField = "TemplateID";
                        DDSelectTemplate.DataBind();
                        if (DDSelectTemplate.Items.FindByValue(objView.ListFieldSetID.ToString()) != null)
                        {
                            DDSelectTemplate.SelectedValue = objView.ListFieldSetID.ToString();
                        }

                        DDSelectTemplate.DataSource = "";
                        DDSelectTemplate.DataBind();
                        DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(objView.ArchiveFSet, TemplateTypes.Archive);
                        DDSelectTemplate.DataBind();
                        if (DDSelectTemplate.Items.FindByValue(objView.TemplateID.ToString()) != null)
                        {
                            DDSelectTemplate.SelectedValue = objView.TemplateID.ToString();
                        }
                    }

                    else if ((objFieldsetController.GetFieldSetByID(objView.ListFieldSetID)).FSetTypeID == 2) // IS CATEGORY TAGS
                    {
                        FieldSetController objCategoryTagFSetController = new FieldSetController();
                        // CategoryTagFSet is the content set saved for category or tag pages. It
                        // is selected both in DDCatTagFSet and in DDSelectFSet.
                        FieldSet objFieldSetCategoryTag = objCategoryTagFSetController.GetFieldSetID(objView.CategoryTagFSet);
                        DDCatTagFSet.DataSource = objFieldsetController.GetFieldSet();
                        DDCatTagFSet.DataTextField = "FieldSetName";
                        DDCatTagFSet.DataValueField = "FieldSetID";
                        DDCatTagFSet.DataBind();

                        if (DDCatTagFSet.Items.FindByValue(objFieldSetCategoryTag.FieldSetID.ToString()) != null)
                        {
                            DDCatTagFSet.SelectedValue = objFieldSetCategoryTag.FieldSetID.ToString();
                        }

                        DDCatTagFSetDiv.Visible = false;
                        DDCatTag.Visible = DDCatTaglbl.Visible = DDCatTagDiv.Visible = true;
                        CCategoryTag.Checked = true;
                        ArticleMode.Checked = ListMode.Checked = false;
                        DDSelectTemplateDiv.Visible = DDSelectFSetDiv.Visible = true;
                        selectListArtDiv.Visible = false;
                        DDSelectTemplate.Visible = DDSelectFSetDiv.Visible = true;

                        TemplatesController objTemplatesController = new TemplatesController();
                        DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(objCategoryTagFSetController.GetFieldSetAdminName(2).FieldSetID, TemplateTypes.CatTag);
                        DDSelectTemplate.DataTextField = "TemplateName";
                        DDSelectTemplate.DataValueField = "TemplateID";
                        DDSelectTemplate.DataBind();
                        // Converts the stored bool to an index: false gives 0 and true gives 1.
                        // BFinish_Click saves true only for the "Tag" value, so the item at index
                        // 1 must be the Tag item for the round trip to hold.
                        DDCatTag.SelectedIndex = Convert.ToInt32(objView.CategoryTag);
                        if (DDSelectTemplate.Items.FindByValue(objView.TemplateID.ToString()) != null)
                        {
                            DDSelectTemplate.SelectedValue = objView.TemplateID.ToString();
                        }

                        SelectSamePage.Visible = OtherPageCB.Visible = SelectTempListlbl.Visible = DDTemplateList.Visible = true;
                        SocialGroupsDiv.Visible = false;
                        PagingDiv.Visible = ScrollingDiv.Visible = false;
                        SitemapDiv.Visible = false;
                        NumberOfArticles.Visible = false;
                        ModuleUrlDiv.Visible = false;
                        AllowCommentsDiv.Visible = false;

                        DDSelectFSet.DataSource = objFieldsetController.GetFieldSet();
                        DDSelectFSet.DataTextField = "FieldSetName";
                        DDSelectFSet.DataValueField = "FieldSetID";
                        DDSelectFSet.DataBind();
                        DDSelectFSet.Items.Insert(0, new ListItem("Please select a content set", "0"));
                        if (DDSelectFSet.Items.FindByValue(objView.CategoryTagFSet.ToString()) != null)
                        {
                            DDSelectFSet.SelectedValue = objView.CategoryTagFSet.ToString();
                        }

                        // As in the archive branch, the cat-tag template list is rebound from the
                        // view's CategoryTagFSet before the saved TemplateID is selected.
                        DDSelectTemplate.DataSource = "";
                        DDSelectTemplate.DataBind();
                        DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(objView.CategoryTagFSet, TemplateTypes.CatTag);
                        DDSelectTemplate.DataBind();
                        if (DDSelectTemplate.Items.FindByValue(objView.TemplateID.ToString()) != null)
                        {
                            DDSelectTemplate.SelectedValue = objView.TemplateID.ToString();
                        }
                        SelectTemplatelbl.Text = Localization.GetString("SelectTempList", LocalResourceFile);
                        SelectSamePage.Text = Localization.GetString("SelectSamePage", LocalResourceFile);
                        OtherPageCB.Text = Localization.GetString("OtherPage", LocalResourceFile);

                        if (objView.SamePage == false)
                        {
                            OtherTabDiv.Visible = true;
                            OtherPageCB.Checked = true;
                            LoadDetailsPageTabs();
                            TabID.SelectedValue = objView.TabID;
                        }
                        else
                        {
                            OtherTabDiv.Visible = false;
                            OtherPageCB.Checked = false;
                        }

                        if (objView.AbsoluteUrl == true)
                        {
                            AbsoluteUrlCheck.Checked = true;
                        }
                        else
                        {
                            AbsoluteUrlCheck.Checked = false;
                        }
                    }
                    else
                    {
                        // The remaining case is list mode. It restores the article count, module
                        // URL, order options, detail page, details template and category filters.
                        NumberOfArticles.Visible = true;

                        // Number of articles
                        if (objView.NumArticles != 0)
                        {
                            NumArttxt.Text = objView.NumArticles.ToString();
                        }
                        else
                        {
                            // A stored 0 is also shown as "0", so the box is not left empty after
                            // loading.
                            NumArttxt.Text = "0";
                        }

                        if (objView.ModuleUrl == true)
                        {
                            ModuleUrlcheck.Checked = true;
                        }
                        else 
                        {
                            ModuleUrlcheck.Checked = false;
                        }

                        DDOrderFilter.Visible = OrderFieldlbl.Visible = DDOrderField.Visible = true;

                        ArticleMode.Checked = false;
                        ListMode.Checked = true;
                        CCategoryTag.Checked = false;
                        DDSelectTemplateDiv.Visible = true;
                        DDSelectArtDiv.Visible = BFinish.Visible = false;
                        DDSelectFSetDiv.Visible = true;

                        TemplatesController objTemplatesController = new TemplatesController();
                        Templates objTemplates = new Templates();
                        int intFieldSetID = 0;
                        objTemplates = objTemplatesController.GetTemplatesTempDetails(Convert.ToInt32(objView.TemplateID));
                        intFieldSetID = objTemplates.FieldSetID;
                        string FieldSetTemplate = objTemplates.TemplateName.ToString();

                        FieldSetController objFieldSetController = new FieldSetController();
                        FieldSet objFieldSetByTemplate = new FieldSet();
                        // The set to select comes from GetFieldSetIDDisplay. The placeholder is
                        // inserted after the selection is made. Because selection is held on the
                        // ListItem, the saved set stays selected when the items shift down one
                        // place.
                        objFieldSetByTemplate = objFieldSetController.GetFieldSetIDDisplay(intFieldSetID);

                        DDSelectFSet.DataSource = objFieldSetController.GetFieldSet();
                        DDSelectFSet.DataTextField = "FieldSetName";
                        DDSelectFSet.DataValueField = "FieldSetID";
                        DDSelectFSet.DataBind();
                        DDSelectFSet.ClearSelection();
                        if (DDSelectFSet.Items.FindByValue(objFieldSetByTemplate.FieldSetID.ToString()) != null)
                        {
                            DDSelectFSet.SelectedValue = objFieldSetByTemplate.FieldSetID.ToString();
                        }
                        
                        ListItem objDDListDefaultValue = new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0");
                        DDSelectFSet.Items.Insert(0, objDDListDefaultValue);
                        SelectTemplatelbl.Text = Localization.GetString("SelectTempList", LocalResourceFile);
                        SelectTempListlbl.Text = Localization.GetString("SelectTemplate", LocalResourceFile);

                        // List templates of the field set fill DDSelectTemplate. ClearSelection
                        // before the lookup leaves only the saved template, if it is listed,
                        // selected.
                        DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(intFieldSetID, TemplateTypes.List);
                        DDSelectTemplate.DataTextField = "TemplateName";
                        DDSelectTemplate.DataValueField = "TemplateID";
                        DDSelectTemplate.DataBind();
                        ListItem objDDSelectTemplate = new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0");
                        DDSelectTemplate.Items.Insert(0, objDDSelectTemplate);

                        DDSelectTemplate.ClearSelection();
                        if (DDSelectTemplate.Items.FindByValue(objView.TemplateID.ToString()) != null)
                        {
                            DDSelectTemplate.SelectedValue = objView.TemplateID.ToString();
                        }

                        OtherTabDiv.Visible = false;
                        BFinish.Visible = true;
                        SelectSamePage.Visible = OtherPageCB.Visible = SelectTempListlbl.Visible = DDTemplateList.Visible = true;
                        SelectSamePage.Text = Localization.GetString("SelectSamePage", LocalResourceFile);
                        OtherPageCB.Text = Localization.GetString("OtherPage", LocalResourceFile);

                        TemplatesController objTemplateController = new TemplatesController();
                        Templates objTemplateForListTemplate = new Templates();

                        int FieldSetID = 0;

                        // The saved details template is looked up to get its TemplateID, which is
                        // kept in the local FieldSetID and then selected in DDTemplateList. If the
                        // lookup returns null, the value stays 0 and the "0" placeholder is
                        // selected.
                        objTemplateForListTemplate = objTemplatesController.GetTemplatesTempDetails(Convert.ToInt32(objView.TemplateDetailsID));
                        if (objTemplateForListTemplate != null)
                        {
                            FieldSetID = objTemplateForListTemplate.TemplateID;
                        }

                        DDSelectTempListDiv.Visible =  DDTemplateList.Visible = true;
                        // Fills DDTemplateList with the details templates of the list template's
                        // field set, headed by the "0" placeholder.
                        LoadDetailsTemplatesForFieldset(intFieldSetID, TemplateTypes.Details);

                        DDTemplateList.ClearSelection();
                        if (DDTemplateList.Items.FindByValue(FieldSetID.ToString()) != null)
                        {
                            DDTemplateList.SelectedValue = FieldSetID.ToString();
                        }

                        // SelectedItem is the chosen list template or, if none matched, the first
                        // item. Every template with that display name is visited and the last
                        // one's FieldSetID is kept. With no match, MyGlobals.FieldSet keeps
                        // whatever value it already held, because it is static and not reset here.
                        String tempName = DDSelectTemplate.SelectedItem.ToString();

                        foreach (Templates objTemp in objTemplatesController.GetTemplatesName(tempName))
                        {
                            MyGlobals.FieldSet = objTemp.FieldSetID;
                        }

                        ContentController objLImgController = new ContentController();
                        
                        if (objView.AbsoluteUrl == true)
                        {
                            AbsoluteUrlCheck.Checked = true;
                        }
                        else
                        {
                            AbsoluteUrlCheck.Checked = false;
                        }

                        DDCatTag.Visible = DDCatTaglbl.Visible = DDCatTagDiv.Visible = false;
                        BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);
                        TreeOnelbl.Text = Localization.GetString("TreeOnelbl", LocalResourceFile);
                        TreeAlllbl.Text = Localization.GetString("TreeAlllbl", LocalResourceFile);
                        FinalLoadTreeShow(CategoryOneTreeView, TreeOnelbl);
                        FinalLoadTreeShow(CategoryAllTreeView, TreeAlllbl);

                        // Same-page views keep the current page in H_TabID. Other-page views fill
                        // the page list before selecting the saved page.
                        if (objView.SamePage == true)
                        {
                            H_TabID.Value = TabId.ToString();
                            OtherPageCB.Checked = false;
                            OtherTabDiv.Visible = false;
                        }
                        else
                        {
                            OtherPageCB.Checked = true;
                            OtherTabDiv.Visible = true;
                            LoadDetailsPageTabs();
                            TabID.SelectedValue = objView.TabID;
                        }

                            DDOrderFilter.Visible = true;
                            OrderFieldlbl.Visible = DDOrderField.Visible = true;
                            // Asc and Desc are inserted at positions 0 and 1, the indexes
                            // BFinish_Click stores as OrderFilter. A stored 0 selects Asc and any
                            // other value selects Desc.
                            DDOrderFilter.Items.Insert(0, "Asc");
                            DDOrderFilter.Items.Insert(1, "Desc");
                            DDOrderFilter.ClearSelection();
                           
                            if (objView.OrderFilter == 0)
                            {
                                DDOrderFilter.SelectedValue = "Asc";
                            }
                            else
                            {
                                DDOrderFilter.SelectedValue = "Desc";
                            }
                            FieldsController objFieldController = new FieldsController();
                            // The fixed sort choices take indexes 0 to 4 with values 0 to -4, and
                            // the fields of MyGlobals.FieldSet follow from index 5. With fields
                            // Price (ID 12) and Size (ID 15), a stored OrderField 15 selects Size
                            // at index 6.
                            DDOrderField.Items.Insert(0, new ListItem("None", "0"));
                            DDOrderField.Items.Insert(1, new ListItem("Published Date", "-1"));
                            DDOrderField.Items.Insert(2, new ListItem("End Date", "-2"));
                            DDOrderField.Items.Insert(3, new ListItem("Title", "-3"));
                            DDOrderField.Items.Insert(4, new ListItem("Sort order", "-4"));
                            int intValue = 5;
                        
                        foreach (Field objFieldOrder in objFieldController.GetFields(MyGlobals.FieldSet))
                            {
                                DDOrderField.Items.Insert(intValue, new ListItem(objFieldOrder.FieldName, objFieldOrder.FieldID.ToString()));
                            intValue = intValue + 1;
                            }
                            DDOrderField.ClearSelection();
                            // A stored 0 selects None. A stored field that is not listed leaves
                            // the cleared list showing its first item, None.
                            if (objView.OrderField != 0)
                            {                                       
                                if (DDOrderField.Items.FindByValue(objView.OrderField.ToString()) != null)
                                {
                                    DDOrderField.SelectedValue = objView.OrderField.ToString();
                                }

                            }                             
                            else
                                {
                                 DDOrderField.SelectedIndex = 0;
                                }

                        // Only the single-category tree panel is shown in list mode;
                        // CategoryAllTreeView is built but its panel stays hidden.
                        TreeAllDiv.Visible = false;
                        TreeOneDiv.Visible = true;

                        TreeOnelbl.Text = Localization.GetString("TreeOnelbl", LocalResourceFile);
                        TreeAlllbl.Text = Localization.GetString("TreeAlllbl", LocalResourceFile);
                        // FinalLoadTreeShow clears and rebuilds its tree, so CategoryOneTreeView
                        // is built again here. The saved categories are ticked only after this
                        // last build, because ticks made before a rebuild are lost.
                        FinalLoadTreeShow(CategoryOneTreeView, TreeOnelbl);
                        
                        CategoriesController objCategoryController = new CategoriesController();
                        ContentCategoriesController objContentCategory = new ContentCategoriesController();
                        // Select Category
                        if (objView.CategoryOneFilter == true)
                        {
                            // Saved categories are matched by CatID. Each root node is compared
                            // with every saved row, and CheckChilds searches that root's
                            // descendants at all depths. With roots A(1) and B(2), B having child
                            // C(5), and saved rows 2 and 5, nodes B and C are ticked.
                            ViewCategoriesController objViewCategoriesController = new ViewCategoriesController();
                            IEnumerable<ViewCategories> colViewCategories = objViewCategoriesController.GetViewCategories(Convert.ToInt32(objView.ViewID));
                            foreach (TreeNode node in CategoryOneTreeView.Nodes)
                            {
                                foreach (ViewCategories objViewCategories in colViewCategories)
                                {
                                    if (Convert.ToInt32(node.Value) == objViewCategories.CatID)
                                    {
                                        node.Checked = true;
                                    }
                                    if (node.ChildNodes.Count > 0)
                                    {
                                        CheckChilds(node.ChildNodes, objViewCategories.CatID);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // Page_Load calls this method only after its own null check; a null view here just
                // shows the article/list choice.
                selectListArtDiv.Visible = true;
                CDynamic.Checked = false;
            }
        }
        #endregion
        #region init OtherPageTabs
        /// <summary>
        /// Fills the TabID page list with the portal's pages from TabController.GetPortalTabs.
        /// Callers that restore a saved page call this first, because SelectedValue needs the item
        /// to be present.
        /// </summary>
        private void LoadDetailsPageTabs()
        {
            TabID.DataSource = TabController.GetPortalTabs(PortalId, 0, true, true);
            TabID.DataBind();
        }

        /// <summary>
        /// Shows and fills the page picker when the box is ticked, and hides it when the box is
        /// cleared.
        /// </summary>
        protected void OtherPage_CheckedChanged1(object sender, EventArgs e)
        {
            if (OtherPageCB.Checked == false)
            {
                OtherTabDiv.Visible = false;
            }
            else 
            {
                OtherTabDiv.Visible = true;
                LoadDetailsPageTabs();
            }
        }

        #endregion
        #region LoadTree
        /// <summary>
        /// Rebuilds a checkbox tree of categories. The roots are those returned for parent 0, and
        /// Helper.AddChildnodes attaches their children below them. Clearing first discards earlier
        /// nodes and ticks, so callers tick saved categories only after their last call. With no
        /// root categories, the tree and its label are hidden.
        /// </summary>
        protected void FinalLoadTreeShow(TreeView treeView,Label label)
        {
            CategoriesController objCategories = new CategoriesController();
            IEnumerable<Categories> colCategories = objCategories.GetCategoriesParent(0);
            // Client-side callback population is turned off for this tree; its nodes are the ones
            // built below on the server.
            const bool populateLazy = false;
            treeView.PopulateNodesFromClient = populateLazy;
            treeView.Nodes.Clear(); // To make sure nothing is loaded in TreeView 
            treeView.ShowCheckBoxes = TreeNodeTypes.All;
            
            foreach (Categories objCategory in colCategories)
            {
                TreeNode objTreeNode = new TreeNode(objCategory.CatName, objCategory.CatID.ToString());
                
                IEnumerable<Categories> colCategoriesChild = objCategories.GetCategoriesChild(objCategory.CatID);
                galdeno.Modules.ContentPro.Components.Helper.AddChildnodes(objTreeNode, colCategoriesChild, false);
                objTreeNode.SelectAction = TreeNodeSelectAction.None;
                treeView.Nodes.Add(objTreeNode);
            }
            
            // Count() enumerates the category sequence again after the loop. An empty result hides
            // the tree and the label passed in.
            if (colCategories.Count() == 0)
            {
                treeView.Visible = false;
                label.Visible = false;
            }
        }       
       
        /// <summary>
        /// Depth-first walk that ticks every node in the collection, and every descendant, whose
        /// value equals CatID. Node values are category IDs stored as strings and converted back
        /// with Convert.ToInt32.
        /// </summary>
        private void CheckChilds(TreeNodeCollection child, int CatID)
        {
            foreach (TreeNode node in child)
            {
                if (Convert.ToInt32(node.Value) == CatID)
                {
                    node.Checked = true;
                }
                if (node.ChildNodes.Count > 0)
                {
                    CheckChilds(node.ChildNodes, CatID);
                }
            }
        }

        /// <summary>
        /// Builds a two-level checkbox tree from GetCategoriesParent(0) and each root's direct
        /// children. Each root gets a javascript link for the client TreeView_ToggleNode function,
        /// built from CategoryOneTreeView's ClientID. An empty root list hides the tree and the
        /// label.
        /// </summary>
        protected void LoadTreeShow(TreeView treeView1, Label Label)
        {
            CategoriesController objCategories = new CategoriesController();
            IEnumerable<Categories> colCategories = objCategories.GetCategoriesParent(0);
            const bool populateLazy = false;
            treeView1.PopulateNodesFromClient = populateLazy;
            treeView1.Nodes.Clear(); // To make sure nothing is loaded in TreeView 
            treeView1.ShowCheckBoxes = TreeNodeTypes.All;
            string ClientID = CategoryOneTreeView.ClientID;
            foreach (Categories objCategory in colCategories)
            {
                TreeNode objTreeNode = new TreeNode(objCategory.CatName, objCategory.CatID.ToString());
                int i = 0;
                objTreeNode.NavigateUrl = "javascript:TreeView_ToggleNode(" + ClientID + @"_Data, " + i.ToString() + "," + ClientID + "n" + i.ToString() + ",' '," + ClientID + "n" + i.ToString() + @"Nodes" + ")";
                
                IEnumerable<Categories> colCategoriesChild = objCategories.GetCategoriesChild(objCategory.CatID);

                foreach (Categories objCatChild in colCategoriesChild)
                {
                    TreeNode objTreeNodeChild = new TreeNode(objCatChild.CatName, objCatChild.CatID.ToString());
                    objTreeNode.ChildNodes.Add(objTreeNodeChild);
                }
                treeView1.Nodes.Add(objTreeNode);
            }
            if (colCategories.Count() == 0)
            {
                treeView1.Visible = false;
                Label.Visible = false;
            }
        }
        
        #endregion

        #region Other Buttons
        /// <summary>
        /// Builds the tree from the full category list returned by CategoryTree. Each category with
        /// ParentID 0 becomes a root, and Helper.AddChildnodes receives that root together with the
        /// whole list. An empty list hides the tree and the label.
        /// </summary>
        protected void NewLoadTreeShow(TreeView treeView1, Label Label)
        {
            CategoriesController objCategories = new CategoriesController();
            IEnumerable<Categories> colCategories = objCategories.CategoryTree();
            // CategoryTree is queried twice, and the list in categoryTree is not read afterwards.
            var categoryTree = objCategories.CategoryTree().ToList<Categories>();
            const bool populateLazy = false;
            treeView1.PopulateNodesFromClient = populateLazy;
            treeView1.Nodes.Clear(); // To make sure nothing is loaded in TreeView 
            treeView1.ShowCheckBoxes = TreeNodeTypes.All;
            string ClientID = CategoryOneTreeView.ClientID;
            TreeNode objTreeN = new TreeNode();
            
            foreach (Categories objCatItem in colCategories)
            {
                if (objCatItem.ParentID == 0)
                {
                    TreeNode objRootNode = new TreeNode(objCatItem.CatName, objCatItem.CatID.ToString());
                    galdeno.Modules.ContentPro.Components.Helper.AddChildnodes(objRootNode,colCategories,populateLazy);                
                    treeView1.Nodes.Add(objRootNode);
                }
                
            }
            if (colCategories.Count() == 0)
            {
                treeView1.Visible = false;
                Label.Visible = false;
            }
        }
        /// <summary>
        /// Leaves without saving by redirecting to this module's page; Response.Redirect ends the
        /// response here.
        /// </summary>
        protected void RFinish_Click(object sender, EventArgs e)
        {
            
            Response.Redirect(Globals.NavigateURL(TabId));
        }

        /// <summary>
        /// Reacts to a template choice. Category-tag mode only needs the save button. The other
        /// modes look up the template's field set into MyGlobals.FieldSet and then show the
        /// list-mode or article-mode follow-up controls. Both trees are rebuilt, which drops any
        /// ticks made before this postback. In list mode, the order lists are also refilled from
        /// MyGlobals.FieldSet.
        /// </summary>
        protected void DDSelectTemplate_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (CCategoryTag.Checked == true)
            {
                BFinish.Visible = true;
                BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);
            }
            else
            {
                TemplatesController objTemplates = new TemplatesController();
                String tempName = DDSelectTemplate.SelectedItem.ToString();

                // Templates are matched by display name, not by ID. If two share a name, the last
                // one's FieldSetID is kept; with no match, MyGlobals.FieldSet keeps its earlier
                // value.
                foreach (Templates objTemp in objTemplates.GetTemplatesName(tempName))
                {
                    MyGlobals.FieldSet = objTemp.FieldSetID;
                }
                OtherTabDiv.Visible = false;
                if (ListMode.Checked == true)
                {
                    OtherTablblDiv.Visible = SelectSamePage.Visible = OtherPageCB.Visible = SelectTempListlbl.Visible = DDTemplateList.Visible = DDSelectTempListDiv.Visible = BFinish.Visible = true;
                    SelectSamePage.Text = Localization.GetString("SelectSamePage", LocalResourceFile);
                    OtherPageCB.Text = Localization.GetString("OtherPage", LocalResourceFile);
                    TemplatesController objTemplatesController = new TemplatesController();
                    // Details templates for the same field set fill DDTemplateList, whose choice
                    // BFinish_Click saves as TemplateDetailsID.
                    DDTemplateList.DataSource = objTemplatesController.GetTemplateViewNo(TemplateTypes.Details, MyGlobals.FieldSet);
                    DDTemplateList.DataTextField = "TemplateName";
                    DDTemplateList.DataValueField = "TemplateID";
                    DDTemplateList.DataBind();

                    TreeOneDiv.Visible = true;
                }
                else
                {
                    OtherTablblDiv.Visible = OtherTabDiv.Visible = TreeOneDiv.Visible = false;
                    DDSelectTempListDiv.Visible = DDSelectArtDiv.Visible = BFinish.Visible = true;
                    Finishlbl.Visible = false;
                }

                // LOAD DEFAULT FIELDS
                ContentController objDefaultLImgController = new ContentController();
                BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);
                RFinish.Text = Localization.GetString("RFinish", LocalResourceFile);
                SelectTempListlbl.Text = Localization.GetString("SelectTemplate", LocalResourceFile);
                TreeOnelbl.Text = Localization.GetString("TreeOnelbl", LocalResourceFile);
                TreeAlllbl.Text = Localization.GetString("TreeAlllbl", LocalResourceFile);
                FinalLoadTreeShow(CategoryOneTreeView, TreeOnelbl);
                FinalLoadTreeShow(CategoryAllTreeView, TreeAlllbl);
                if (ListMode.Checked == true)
                {
                    DDOrderDiv.Visible = true;
                    DDSelectArtDiv.Visible = false;
                    OrderFieldlbl.Visible = DDOrderField.Visible = true;
                    DDOrderFilter.Visible = true;

                    DDOrderFilter.Items.Insert(0, "Asc");
                    DDOrderFilter.Items.Insert(1, "Desc");
                    
                    FieldsController objFieldController = new FieldsController();
                    
                        
                    // DDOrderField is cleared before the fixed choices are inserted at 0 to 4, so
                    // each template change starts the field list afresh. Fields of
                    // MyGlobals.FieldSet follow from index 5.
                    DDOrderField.Items.Clear();
                    DDOrderField.Items.Insert(0, new ListItem("None", "0"));
                    DDOrderField.Items.Insert(1, new ListItem("Published Date", "-1"));
                    DDOrderField.Items.Insert(2, new ListItem("End Date", "-2"));
                    DDOrderField.Items.Insert(3, new ListItem("Title", "-3"));
                    DDOrderField.Items.Insert(4, new ListItem("Sort order", "-4"));
                    int intValue = 5;

                    foreach (Field objFieldOrder in objFieldController.GetFields(MyGlobals.FieldSet))
                        
                    {
                        DDOrderField.Items.Insert(intValue, new ListItem(objFieldOrder.FieldName, objFieldOrder.FieldID.ToString()));
                        intValue = intValue + 1;
                    }
                        

                }
                else
                {
                    DDOrderDiv.Visible = false;
                }
                

            }
           
        }
        /// <summary>
        /// DDFSetDyn holds field set IDs as values, and GetFieldSetByName compares its argument
        /// with FieldSetID. intFieldSetValue stays 0 when nothing matches.
        /// </summary>
        protected void DDFSetDyn_SelectedIndexChanged(object sender, EventArgs e)
        {
            DDCatTag.Visible = DDCatTaglbl.Visible = DDCatTagDiv.Visible = false;
            DDCatTagFSetDiv.Visible = DDCatTagFSetlbl.Visible = DDCatTagFSet.Visible = false;
            BFinish.Visible = true;
            BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);

            // The matched field set's details templates are bound to DDTemplateDyn with a "0"
            // placeholder on top. BFinish_Click stores the chosen ID as both TemplateID and
            // TemplateDetailsID.
            FieldSetController objFieldSetValue = new FieldSetController();
            int intFieldSetValue = 0;
            foreach (FieldSet objFieldSet in objFieldSetValue.GetFieldSetByName(DDFSetDyn.SelectedValue.ToString()))
            {
                intFieldSetValue = objFieldSet.FieldSetID;
            }

            TemplatesController objTemplatesController = new TemplatesController();
            DDTemplateDyn.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(intFieldSetValue, TemplateTypes.Details);
            DDTemplateDyn.DataTextField = "TemplateName";
            DDTemplateDyn.DataValueField = "TemplateID";
            DDTemplateDyn.DataBind();
            ListItem objDDListDefaultValue = new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0");
            DDTemplateDyn.Items.Insert(0, objDDListDefaultValue);

            DDSelectTemplateDynDiv.Visible = true;
            DivNumRelated.Visible = false; //keep hide
            DivUseMeta.Visible = DivRelated.Visible = true;
        }

        /// <summary>
        /// Refills everything that depends on the content set chosen in DDSelectFSet. That covers
        /// list or details templates by mode, the article list in single-article mode, the details
        /// template list and both category trees. Archive and category-tag views also get their own
        /// template lists.
        /// </summary>
        protected void DDSelectFSet_SelectedIndexChanged(object sender, EventArgs e)
        {

            // "0" is the placeholder value, so choosing it only hides the article picker.
            if(DDSelectFSet.SelectedValue != "0"){
            BFinish.Visible = true;
            BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);
            FieldSetController objFieldsetController = new FieldSetController();
            FieldSet objFieldSet = new FieldSet();
            objFieldSet = objFieldsetController.GetFieldSetByID(Convert.ToInt32(DDSelectFSet.SelectedValue));

            TemplatesController objTemplatesController = new TemplatesController();
            // List and article modes only choose the data source; the shared DataBind below runs
            // once for whichever one was set.
            if (ListMode.Checked == true)
            {
                DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(objFieldSet.FieldSetID, TemplateTypes.List);
                
            }

            if (ArticleMode.Checked == true)
            {
                ContentController objContentController = new ContentController();
                DDSelectArtDiv.Visible = true;
                DDSelectArticle.DataSource = objContentController.GetArticlesDel(objFieldSet.FieldSetID);
                DDSelectArticle.DataTextField = "Title";
                DDSelectArticle.DataValueField = "ContentID";
                DDSelectArticle.DataBind();
                DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(objFieldSet.FieldSetID, TemplateTypes.Details);

            }
            DDSelectTemplate.DataTextField = "TemplateName";
            DDSelectTemplate.DataValueField = "TemplateID";
            DDSelectTemplate.DataBind();
            ListItem objDDListDefaultValue = new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0");
            DDSelectTemplate.Items.Insert(0, objDDListDefaultValue);

            // Changes for Detail Templates
            LoadDetailsTemplatesForFieldset(objFieldSet.FieldSetID, TemplateTypes.Details);

            TreeOneDiv.Visible = true;
            TreeOnelbl.Text = Localization.GetString("TreeOnelbl", LocalResourceFile);
            TreeAlllbl.Text = Localization.GetString("TreeAlllbl", LocalResourceFile);
            FinalLoadTreeShow(CategoryOneTreeView, TreeOnelbl);
            FinalLoadTreeShow(CategoryAllTreeView, TreeAlllbl);

            

                // Archive and category-tag views rebind the template list after the shared bind,
                // so their templates replace the ones bound above. The archive list gets no
                // placeholder.
                if (CArchive.Checked == true)
                {
                    DDSelectTemplate.DataSource = "";
                    DDSelectTemplate.DataBind();
                    DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(Convert.ToInt32(DDSelectFSet.SelectedValue), TemplateTypes.Archive);
                    DDSelectTemplate.DataBind();
                }

                if (CCategoryTag.Checked == true)
                {
                    DDSelectTemplate.DataSource = "";
                    DDSelectTemplate.DataBind();
                    DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(Convert.ToInt32(DDSelectFSet.SelectedValue), TemplateTypes.CatTag);
                    DDSelectTemplate.DataBind();
                    DDSelectTemplate.Items.Insert(0, objDDListDefaultValue);
                    // Copies the content set into DDCatTagFSet, whose value BFinish_Click saves as
                    // CategoryTagFSet. SelectedValue throws if the value is not one of
                    // DDCatTagFSet's items. CCategoryTag_CheckedChanged binds both lists from
                    // GetFieldSet.
                    DDCatTagFSet.SelectedValue = DDSelectFSet.SelectedValue;
                    DDSelectTemplateDiv.Visible = true;
                    return;
                }
            }
            else { DDSelectArtDiv.Visible = false; }

        }

        /// <summary>
        /// Fills DDTemplateList with the templates of one type for one field set, headed by a "0"
        /// placeholder. BFinish_Click saves the chosen value as TemplateDetailsID, so leaving the
        /// placeholder saves 0.
        /// </summary>
        private void LoadDetailsTemplatesForFieldset(int fieldsetId, int templateType)
        {
            // Changes for Detail Templates
            TemplatesController objTemplateController = new TemplatesController();
            DDTemplateList.DataSource = objTemplateController.GetTemplatesByIdAndTemplateType(fieldsetId, templateType);
            DDTemplateList.DataTextField = "TemplateName";
            DDTemplateList.DataValueField = "TemplateID";
            DDTemplateList.DataBind();
            ListItem objDDListDefaultValue = new ListItem(Localization.GetString("PleaseSelect", LocalResourceFile), "0");
            DDTemplateList.Items.Insert(0, objDDListDefaultValue);
        }

        /// <summary>
        /// Switches to category or tag pages. It hides the list, article, dynamic and comment
        /// options and binds the cat-tag templates of the GetFieldSetAdminName(2) set. It fills
        /// DDCatTagFSet and DDSelectFSet with all field sets, the latter with a "0" placeholder.
        /// The template picker stays hidden until DDSelectFSet_SelectedIndexChanged shows it for a
        /// chosen content set.
        /// </summary>
        protected void CCategoryTag_CheckedChanged(object sender, EventArgs e)
        {
            DDCatTag.Visible = DDCatTaglbl.Visible = DDCatTagDiv.Visible = true;
            DDSelectFSetDynDiv.Visible = BootstrapDiv.Visible = true;
            ScrollingDiv.Visible = PagingCB.Visible = Paginglbl.Visible = SitemapDiv.Visible = false;
            NumberOfArticles.Visible = ModuleUrlDiv.Visible = false;
            SelectFSetDynlbl.Visible = DDFSetDyn.Visible = DDSelectTempListDiv.Visible = false;
            selectListArtDiv.Visible = ArticleMode.Visible = DDTemplateList.Visible = false;
            TreeOneDiv.Visible = TreeAllDiv.Visible = false;
            DDSelectArtDiv.Visible = false;
            DDSelectFSetDiv.Visible = true;
            DDCatTagFSetDiv.Visible = false;
            DDOrderFilter.Visible = OrderFieldlbl.Visible = DDOrderField.Visible = false;
            AllowCommentsDiv.Visible = false;
            // DDSelectFSetDynDiv, shown a few lines above, is hidden again here; the later
            // assignment is the one that counts.
            DDSelectTemplateDynDiv.Visible = DDSelectFSetDynDiv.Visible = false;
            OtherPageCB.Visible = SelectSamePage.Visible = SelectTempListlbl.Visible = OtherTablblDiv.Visible = SelectTemplatelbl.Visible = BFinish.Visible = true;
            SelectTemplatelbl.Text = Localization.GetString("SelectTempList", LocalResourceFile);
            SelectTemplateDynlbl.Text = Localization.GetString("SelectTemplateDynlbl", LocalResourceFile);
            SelectFSetDynlbl.Text = Localization.GetString("SelectFSetDynlbl", LocalResourceFile);
            BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);
            SelectSamePage.Text = Localization.GetString("SelectSamePage", LocalResourceFile);
            DivUseMeta.Visible = DivRelated.Visible = false;
            SocialGroupsDiv.Visible = false;


            TemplatesController objTemplatesController = new TemplatesController();
            FieldSetController objFieldSetController = new FieldSetController();
            DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(objFieldSetController.GetFieldSetAdminName(2).FieldSetID, TemplateTypes.CatTag);
            DDSelectTemplate.DataTextField = "TemplateName";
            DDSelectTemplate.DataValueField = "TemplateID";
            DDSelectTemplate.DataBind();

            DDCatTagFSet.DataSource = objFieldSetController.GetFieldSet();
            DDCatTagFSet.DataTextField = "FieldSetName";
            DDCatTagFSet.DataValueField = "FieldSetID";
            DDCatTagFSet.DataBind();

            DDSelectFSet.DataSource = objFieldSetController.GetFieldSet();
            DDSelectFSet.DataTextField = "FieldSetName";
            DDSelectFSet.DataValueField = "FieldSetID";
            DDSelectFSet.DataBind();
            DDSelectFSet.Items.Insert(0, new ListItem("Please select a content set", "0"));
            DDSelectTemplateDiv.Visible = false;

        }

        /// <summary>
        /// Switches to archive mode. It binds all field sets with a "0" placeholder, and the
        /// archive templates of the GetFieldSetAdminName(3) set with a "0" placeholder of their
        /// own. DDSelectTemplateDiv and BFinish are first hidden, then shown again further down;
        /// the last assignment decides, so both end up visible.
        /// </summary>
        protected void CArchive_CheckedChanged(object sender, EventArgs e)
        {
            DDSelectFSetDynDiv.Visible = BootstrapDiv.Visible = true;
            ScrollingDiv.Visible = PagingCB.Visible = Paginglbl.Visible = SitemapCheck.Visible = Sitemaplbl.Visible = NumberOfArticles.Visible = false;
            SelectFSetDynlbl.Visible = DDFSetDyn.Visible = false;
            SelectTempListlbl.Visible = DDSelectTempListDiv.Visible = false;
            selectListArtDiv.Visible = ArticleMode.Visible = DDSelectTemplateDiv.Visible = DDTemplateList.Visible = false;
            TreeOneDiv.Visible = TreeAllDiv.Visible = SelectSamePage.Visible = OtherPageCB.Visible = false;
            DDSelectArtDiv.Visible = BFinish.Visible = false;
            SelectTemplateDynlbl.Text = Localization.GetString("SelectTemplateDynlbl", LocalResourceFile);
            SelectFSetDynlbl.Text = Localization.GetString("SelectFSetDynlbl", LocalResourceFile);
            DDSelectFSetDiv.Visible = SelectFSetlbl.Visible = DDSelectFSet.Visible = true;
            DDOrderFilter.Visible = OrderFieldlbl.Visible = DDOrderField.Visible = false;
            AllowCommentscheck.Visible = AllowCommentsDiv.Visible = AllowCommentslbl.Visible = false;
            DDSelectTemplateDynDiv.Visible = DDSelectFSetDynDiv.Visible = false;
            DDCatTagDiv.Visible = false;
            DivUseMeta.Visible = DivRelated.Visible = false;
            OtherPageCB.Visible = SelectSamePage.Visible = SelectTempListlbl.Visible = OtherTablblDiv.Visible = SelectTemplatelbl.Visible = DDSelectTemplateDiv.Visible = BFinish.Visible = true;
            
            ModuleUrlcheck.Visible = ModuleUrllbl.Visible = false;
            BFinish.Text = Localization.GetString("BFinish", LocalResourceFile);
            SelectSamePage.Text = Localization.GetString("SelectSamePage", LocalResourceFile);
            TemplatesController objTemplatesController = new TemplatesController();
            FieldSetController objFieldSetController = new FieldSetController();
            DDSelectFSet.DataSource = objFieldSetController.GetFieldSet();
            DDSelectFSet.DataTextField = "FieldSetName";
            DDSelectFSet.DataValueField = "FieldSetID";
            DDSelectFSet.DataBind();
            DDSelectFSet.Items.Insert(0, new ListItem("Please select a content set", "0"));
            DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(objFieldSetController.GetFieldSetAdminName(3).FieldSetID, TemplateTypes.Archive);
            DDSelectTemplate.DataTextField = "TemplateName";
            DDSelectTemplate.DataValueField = "TemplateID";
            DDSelectTemplate.DataBind();
            DDSelectTemplate.Items.Insert(0, new ListItem("Please select a template", "0"));
        }
        #endregion
        #region Radio Buttons
        /// <summary>
        /// Shows the related-count field only while the box is ticked; BFinish_Click reads the
        /// count only in that case too.
        /// </summary>
        protected void RelatedContentCheck_CheckedChanged(object sender, EventArgs e)
        {
            if (RelatedCheck.Checked == true)
            {
                DivNumRelated.Visible = true;
            }
            else { DivNumRelated.Visible = false; }
        }
        /// <summary>
        /// Rebinds the template list with the cat-tag templates of the chosen set. No placeholder
        /// is inserted, so the first template is selected by default.
        /// </summary>
        protected void DDCatTagFSet_SelectedIndexChanged(object sender, EventArgs e)
        {
            TemplatesController objTemplatesController = new TemplatesController();
            DDSelectTemplate.DataSource = "";
            DDSelectTemplate.DataBind();
            DDSelectTemplate.DataSource = objTemplatesController.GetTemplatesByIdAndTemplateType(Convert.ToInt32(DDCatTagFSet.SelectedValue), TemplateTypes.CatTag);
            DDSelectTemplate.DataBind();
        }
        #endregion
        


    }
}
