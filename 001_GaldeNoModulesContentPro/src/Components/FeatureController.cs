/*
 * Connects the ContentPro module to the platform's hooks for search indexing, upgrades and
 * import/export. GetModifiedSearchDocuments reads the module's view to choose either one article
 * or a field set's article list. It then turns recently changed articles into search documents,
 * each with a tag-stripped, length-capped description. UpgradeModule creates a template folder in
 * the portal that matches the current request URL. ExportModule and ImportModule carry articles as
 * XML, reading and writing the same ExportFields column list by reflection, so an export can be
 * imported into another module.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlTypes;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.ComponentModel.DataAnnotations;
using DotNetNuke.Data;
using DotNetNuke.Entities.Content;
using DotNetNuke.Entities.Content.Taxonomy;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;
using DotNetNuke.Framework;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Search.Entities;
using System.Linq;
using DotNetNuke.Services.Search.Internals;
using DotNetNuke.ComponentModel;
using DotNetNuke.Services.FileSystem;
using DotNetNuke.Services.Social.Notifications;
using System.Text.RegularExpressions;
using System.Web;
using System.Globalization;
using System.Xml;

namespace galdeno.Modules.ContentPro.Components
{
    /// <summary>
    /// The Controller class for Article.  
    /// The FeatureController class is defined as the BusinessController in the manifest file (.dnn)
    /// </summary>
    public class FeatureController : ModuleSearchBase, IPortable, IUpgradeable
    {
        /// <summary>
        /// Fallback description length, used when the module setting HtmlText_SearchDescLength is
        /// missing or is not an integer.
        /// </summary>
        public const int MAX_DESCRIPTION_LENGTH = 80;
        private const string PortalRootToken = "{{PortalRoot}}";

        /// <summary>
        /// Sends a dismissable HtmlNotification to one user, with the current portal's
        /// administrator as sender. The portal and the sender both come from the current portal
        /// settings.
        /// </summary>
        private static void AddHtmlNotification(string subject, string body, UserInfo user)
        {
            var notificationType = ServiceLocator<INotificationsController, NotificationsController>.Instance.GetNotificationType("HtmlNotification");
            var ps = PortalController.GetCurrentPortalSettings();
            var up = UserController.GetUserById(ps.PortalId, ps.AdministratorId);
            var notification = new Notification
            {
                NotificationTypeID = notificationType.NotificationTypeId,
                Subject = subject,
                Body = body,
                IncludeDismissAction = true,
                SenderUserID = up.UserID
            };
            ServiceLocator<INotificationsController, NotificationsController>.Instance.SendNotification(notification, ps.PortalId, null, new List<UserInfo> { user });
        }
        /// <summary>
        /// Runs on module upgrade and creates a ContentProTemplates folder under the root of the
        /// portal matched by the current request. Any exception is logged and swallowed, and the
        /// version string is returned unchanged either way, so the upgrade continues.
        /// </summary>
        public string UpgradeModule(string Version)
        {
            try
            {
                int PID = GetCurrentPortalID();
                string folderName = "ContentProTemplates";

                IFolderManager fm = FolderManager.Instance;

                IPathUtils pathUtils = PathUtils.Instance;
                // The path starts from an empty root folder path, is normalised to forward
                // slashes, and then has the folder name appended.
                string parentFolder = pathUtils.StripFolderPath("");
                parentFolder = pathUtils.FormatFolderPath(parentFolder.Replace(@"\", "/"));
                string folderPath = pathUtils.FormatFolderPath(pathUtils.FormatFolderPath(parentFolder) + folderName);

                fm.AddFolder(PID, folderPath);
            }
            catch (Exception exc)
            {
                Exceptions.LogException(exc);
            }
            return Version;
        }

        /// <summary>
        /// Returns the portal whose alias text appears anywhere in the current request's absolute
        /// URI, ignoring case. Portals are checked in the order returned, and each portal's aliases
        /// in turn. The first hit wins, and -1 means no alias matched. It reads
        /// HttpContext.Current, so it needs a live request.
        /// </summary>
        private int GetCurrentPortalID()
        {
            int PortalID = -1;

            PortalController PortalCont = new PortalController();
            PortalAliasController PAAliasCont = new PortalAliasController();

            ArrayList PI = PortalCont.GetPortals();


            foreach (PortalInfo P in PI)
            {
                ArrayList PAI = PAAliasCont.GetPortalAliasArrayByPortalID(P.PortalID);

                foreach (PortalAliasInfo PA in PAI)
                {
                    if (HttpContext.Current.Request.Url.AbsoluteUri.ToLower().Contains(PA.HTTPAlias.ToLower()))
                    {
                        PortalID = PA.PortalID;
                        return PortalID;
                    }
                }

            }

            return PortalID;
        }
        /// <summary>
        /// With no list field set on the view, the view's ContentID is passed to GetArticleAsList
        /// as the field set ID and no TabID is kept. Otherwise the list field set's articles are
        /// read and the view's TabID is kept. A module without a view gives an empty list.
        /// </summary>
        public override IList<SearchDocument> GetModifiedSearchDocuments(ModuleInfo modInfo, DateTime beginDateUtc)
        {
            var searchDocuments = new List<SearchDocument>();
            var CpCont = new ContentController();
            var vCont = new ViewController();
            var FCont = new FieldsController();

            var CurView = vCont.GetViewModule(modInfo.ModuleID);
            int FieldSetID = 0;
            string theTabID = "";

            IEnumerable<ContentData> Cd = null;
            if (CurView != null)
            {
                if (!CurView.ListFieldSetID.HasValue)
                {
                    FieldSetID = Convert.ToInt32(CurView.ContentID);
                    Cd = CpCont.GetArticleAsList(FieldSetID);
                    theTabID = "";
                }
                else
                {
                    FieldSetID = Convert.ToInt32(CurView.ListFieldSetID);
                    Cd = CpCont.GetArticlesFSet(FieldSetID);
                    theTabID = CurView.TabID;
                }

            }

            if (Cd != null)
            {
                foreach (ContentData c in Cd)
                {
                    DateTime ModifiedDT = c.LastModifiedDT;
                    // Keeps articles whose UTC modification time is at or after beginDateUtc and
                    // before the current time, so future-dated changes are skipped.
                    if (c.LastModifiedDT.ToUniversalTime() >= beginDateUtc)
                    {
                        if (c.LastModifiedDT.ToUniversalTime() < DateTime.UtcNow)
                        {
                            string[] lstFields = new string[FCont.Count(c.FieldSetID) * 2];
                            var body = Utilities.ConvertStringArrayToString(Utilities.getxmlrazorImg(c.ContentID, c.FieldSetID));

                            int searchLength;
                            if (!int.TryParse((string)modInfo.ModuleSettings["HtmlText_SearchDescLength"], out searchLength))
                            {
                                searchLength = MAX_DESCRIPTION_LENGTH;
                            }

                            // The description is the body with everything from a < to the nearest
                            // > removed, then shortened with an ellipsis if it is longer than the
                            // limit. Example: with no setting the limit is 80, so a 200-character
                            // stripped body is cut to about 80 characters ending in "...". A body
                            // of 80 or fewer is kept whole.
                            string description = Regex.Replace(body, "<.*?>", string.Empty);
                            description = Regex.Replace(description, "<br />", string.Empty);
                            string desc = description.Length <= searchLength
                                ? description
                                : HtmlUtils.Shorten(description, searchLength, "...");
                            // With a list view, the URL used as the title is lower-cased and its
                            // spaces become hyphens, so "My Page" becomes "my-page". Apart from
                            // that, both branches build the same document, keyed by ContentID.
                            if (theTabID != "")
                            {
                                c.Url = c.Url.ToLower();
                                c.Url = c.Url.Replace(" ", "-");
                                var searchDoc1 = new SearchDocument
                                {
                                    UniqueKey = c.ContentID.ToString(),
                                    PortalId = modInfo.PortalID,
                                    Title = c.Url,
                                    Description = desc,
                                    Body = body,
                                    ModifiedTimeUtc = c.LastModifiedDT
                                };
                                searchDocuments.Add(searchDoc1);
                            }
                            else
                            {
                                var searchDoc = new SearchDocument
                                {
                                    UniqueKey = c.ContentID.ToString(),
                                    PortalId = modInfo.PortalID,
                                    Title = c.Url,
                                    Description = desc,
                                    Body = body,
                                    ModifiedTimeUtc = c.LastModifiedDT
                                };
                                searchDocuments.Add(searchDoc);
                            }
                        }
                    }
                }
            }


            return searchDocuments;
        }

        /// <summary>
        /// Flattens a term tree into names in depth-first pre-order, so each parent's name comes
        /// before its children's. Example: A with children B (which has child D) and C gives A, B,
        /// D, C. A null or empty list gives an empty list. The delegate is declared as null first
        /// so that the lambda can call itself.
        /// </summary>
        private static List<string> CollectHierarchicalTags(List<Term> terms)
        {
            Func<List<Term>, List<string>, List<string>> collectTagsFunc = null;
            collectTagsFunc = (ts, tags) =>
            {
                if (ts != null && ts.Count > 0)
                    foreach (var t in ts)
                    {
                        tags.Add(t.Name);
                        tags.AddRange(collectTagsFunc(t.ChildTerms, new List<string>()));
                    }
                return tags;
            };

            return collectTagsFunc(terms, new List<string>());
        }


        #region "My Functions"

        #region "IPortable Implementation"
        /// <summary>The item columns an export carries; an import gives the items to the importing module and user.</summary>
        private static readonly string[] ExportFields = { "ContentXML", "Active", "StartDT", "EndDT", "FieldSetID", "Url", "Sort",
            "Title", "MetaTitle", "MetaDescription", "MetaKeywords", "RedirectURL", "CanonicalURL" };

        /// <summary>
        /// The module's items as &lt;items&gt;&lt;item&gt;&lt;Column&gt;value…; "" when it has none.
        /// </summary>
        public string ExportModule(int ModuleID)
        {
            string strXML = "";
            // Articles are written in the order GetArticlesForModule returns them. Each value is
            // converted with the invariant culture and then XML-encoded. A null property becomes
            // an empty element, which ImportModule reads back as null for nullable properties.
            foreach (ContentData c in new ContentController().GetArticlesForModule(ModuleID))
            {
                strXML += "<item>";
                foreach (string f in ExportFields)
                    strXML += "<" + f + ">" + XmlUtils.XMLEncode(Convert.ToString(typeof(ContentData).GetProperty(f).GetValue(c, null), CultureInfo.InvariantCulture)) + "</" + f + ">";
                strXML += "</item>";
            }
            return strXML == "" ? "" : "<items>" + strXML + "</items>";
        }

        public void ImportModule(int ModuleID, string Content, string Version, int UserID)
        {
            ModuleInfo module = new ModuleController().GetModule(ModuleID);
            // Expects the items/item shape that ExportModule writes. Each item becomes a new
            // article for this module and its portal, with creator and modifier both set to UserID
            // and both timestamps set to local now. Items are saved one at a time, so a failure
            // partway through leaves the earlier ones created.
            foreach (XmlNode item in Globals.GetContent(Content, "items").SelectNodes("item"))
            {
                var c = new ContentData { ModuleID = ModuleID, PortalID = module.PortalID, CreatedBy = UserID, LastModifiedBy = UserID, CreatedDT = DateTime.Now, LastModifiedDT = DateTime.Now };
                foreach (string f in ExportFields)
                {
                    var p = typeof(ContentData).GetProperty(f);
                    Type type = Nullable.GetUnderlyingType(p.PropertyType);
                    // Every name in ExportFields must be present in each item, because a missing
                    // element makes SelectSingleNode return null and the import throws. Empty text
                    // for a nullable property becomes null. Any other text is converted with the
                    // invariant culture, so empty text for a non-nullable numeric property fails
                    // the conversion.
                    string text = item.SelectSingleNode(f).InnerText;
                    p.SetValue(c, type != null && text == "" ? null : Convert.ChangeType(text, type ?? p.PropertyType, CultureInfo.InvariantCulture), null);
                }
                new ContentController().CreateArticles(c);
            }
        }

        #endregion
        #endregion
    }
}
