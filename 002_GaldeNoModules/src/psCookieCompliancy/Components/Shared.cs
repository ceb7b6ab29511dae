/*
 * Renders a cookie-consent notice into a DNN page when the request has no psConfirmCookies cookie.
 * SetMessage stores the module, portal, tab and path in per-thread statics, then reads the
 * module's settings under keys suffixed with the current culture name, falling back to
 * resource-file strings. It picks a notice layout by direction number and fetches the HTML and JS
 * templates through getTemplate, which caches file text per module, locale and name. The second
 * getTemplate overload reads each file from the module or portal folder, as the TemplateLocation
 * setting says. The filled HTML, a colour style block and a delayed show script go into the page's
 * header and form, and updateCSSFiles deletes module.css from the stored module path.
 */
using System;
using System.Collections;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Threading;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Portals;
using DotNetNuke.UI.Utilities;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;
using DotNetNuke.Framework.JavaScriptLibraries;
using DotNetNuke.Framework;
using GaldeNo.Modules.psSiteSearch;

namespace GaldeNo.Modules.psCookieCompliancy.Components
{
    /// <summary>
    /// Static helper whose methods share the thread-static module context below, so SetMessage must
    /// run on a thread before getTemplate or updateCSSFiles can use that context.
    /// </summary>
    public class Shared
    {
        /// <summary>
        /// These statics hold one value per request thread. SetMessage sets them on each call and
        /// getTemplate reads them back on the same thread, so concurrent requests for different
        /// modules or portals keep their own values.
        /// </summary>
        [ThreadStatic]
        public static int ModuleId;
        [ThreadStatic]
        public static int PortalId;
        [ThreadStatic]
        public static string ModulePath;
        [ThreadStatic]
        public static int TabId;

        /// <summary>
        /// Adds the notice CSS, style, script and HTML to objParent, but only when the incoming
        /// request carries no psConfirmCookies cookie; with the cookie present the method only
        /// stores the context fields and loads the settings.
        /// </summary>
        public static void SetMessage(Page objParent, HttpRequest request, string modulePath, int moduleId, int portalId, int tabId)
        {
            string resxLocation = DotNetNuke.Common.Globals.ResolveUrl("~/DesktopModules/psCookieCompliancy/App_LocalResources/View.ascx.resx");

            // These fields must be set before any getTemplate call, because that method reads the
            // module settings and builds its cache key from them.
            ModuleId = moduleId;
            PortalId = portalId;
            ModulePath = modulePath;
            TabId = tabId;

            // The settings lookup sits outside the try block, so an exception here reaches the
            // caller instead of ProcessModuleLoadException.
            Hashtable settings = ServiceLocator<IModuleController, ModuleController>.Instance.GetModule(ModuleId, TabId, false).ModuleSettings;
            try
            {
                //if no cookie, show the notice
                if (request.Cookies["psConfirmCookies"] == null)
                {
                    string LocaleCode = Thread.CurrentThread.CurrentCulture.Name;
                    // The invariant culture has an empty name; the fallback locale string from the
                    // resx is then used as the suffix of every setting key, for example
                    // "BannerColour-" plus that value.
                    if (LocaleCode == "")
                    {//if generic server, user default resx file, do not call getStringLocalised function
                        LocaleCode = Localization.GetString("localeGeneric", resxLocation);
                    }
                    JavaScript.RequestRegistration("jQuery");

                    //add cookie JS notice to form
                    ClientAPI.RegisterClientScriptBlock(objParent, "psCookieCompliancyCode.js", "<script src=\"" + modulePath + "js/psCookieCompliancyCode.js\" type=\"text/javascript\"></script>");

                    string fontColour = "";
                    string linkColour = "";
                    string bgColour = "";
                    string privacyBtnText = "";
                    string cookieBtnText = "";
                    // A missing or empty setting takes the resx default as is; a stored value gets
                    // "#" prepended unless it already contains one, so "ff0000" becomes "#ff0000".
                    if (settings["BannerColour-" + LocaleCode] == null || settings["BannerColour-" + LocaleCode].ToString() == "")
                    {
                        bgColour = Localization.GetString("BannerColour", resxLocation);
                    }
                    else
                    {
                        bgColour = settings["BannerColour-" + LocaleCode].ToString();
                        if (!bgColour.Contains("#"))
                        {
                            bgColour = "#" + bgColour;
                        }
                    }
                    
                    if (settings["TextColour-" + LocaleCode] == null || settings["TextColour-" + LocaleCode].ToString() == "")
                    {
                        fontColour = Localization.GetString("TextColour", resxLocation);
                    }
                    else
                    {
                        fontColour = settings["TextColour-" + LocaleCode].ToString();
                        if (!fontColour.Contains("#"))
                        {
                            fontColour = "#" + fontColour;
                        }
                    }
                    
                    
                    
                    if (settings["LinkColour-" + LocaleCode] == null || settings["LinkColour-" + LocaleCode].ToString() == "")
                    {
                        linkColour = Localization.GetString("LinkColour", resxLocation);
                    }
                    else
                    {
                        linkColour = settings["LinkColour-" + LocaleCode].ToString();
                        if (!linkColour.Contains("#"))
                        {
                            linkColour = "#" + linkColour;
                        }
                    }
                    
                    if (settings["PolicyBtnText-" + LocaleCode] == null || settings["PolicyBtnText-" + LocaleCode].ToString() == "")
                    {
                        privacyBtnText = Localization.GetString("PolicyBtnText", resxLocation);
                    }
                    else
                    {
                        privacyBtnText = settings["PolicyBtnText-" + LocaleCode].ToString();
                    }

                    if (settings["ContinueBtnText-" + LocaleCode] == null || settings["ContinueBtnText-" + LocaleCode].ToString() == "")
                    {
                        cookieBtnText = Localization.GetString("ContinueBtnText", resxLocation);
                    }
                    else
                    {
                        cookieBtnText = settings["ContinueBtnText-" + LocaleCode].ToString();
                    }

                    string noticeText = "";
                    string cookieInfo = "";
                    int showDelay = 1;
                    string privacyPageUrl = "";
                    // The message and info texts have no resx fallback and stay empty when unset,
                    // but an empty stored value is kept as well.
                    if (settings["TextMessage1-" + LocaleCode] != null)
                    {
                        noticeText = settings["TextMessage1-" + LocaleCode].ToString();
                    }
                    if (settings["TextCookieInfo-" + LocaleCode] != null)
                    {
                        cookieInfo = settings["TextCookieInfo-" + LocaleCode].ToString();
                    }
                    if (settings["ShowDelay-" + LocaleCode] == null)
                    {
                        // Convert.ToInt32 throws on non-numeric text, which the catch below turns
                        // into a module load error.
                        showDelay = Convert.ToInt32(Localization.GetString("ShowDelay", resxLocation));
                    }
                    else
                    {
                        showDelay = Convert.ToInt32(settings["ShowDelay-" + LocaleCode]);
                    }
                    // A stored delay of 3 becomes 3000, the value passed to setTimeout in the
                    // client script.
                    showDelay = showDelay * 1000;//convert seconds to milliseconds
                    int tabID;
                    // A numeric value is treated as a tab id and turned into that page's URL, so
                    // "57" yields NavigateURL(57); any other text is used as the URL itself, and a
                    // missing setting gives "#".
                    if (settings["PolicyURL-" + LocaleCode] == null)
                    {
                        privacyPageUrl = "#";
                    }
                    else
                    {
                        if (int.TryParse(settings["PolicyURL-" + LocaleCode].ToString(), out tabID))
                        {
                            privacyPageUrl = Globals.NavigateURL(tabID);
                        }
                        else
                        {
                            privacyPageUrl = settings["PolicyURL-" + LocaleCode].ToString();
                        }
                    }
                    // The policy button is shown only when the setting is exactly the string
                    // "true"; a missing setting casts to null and hides it.
                    bool showPrivacyBtn = (string)settings["ShowPolicyBtn-" + LocaleCode] == "true";

                    string templateJS = "";
                    // Direction 1, the top slider, is the default when the setting is absent.
                    int noticeDirection = 1;
                    string noticeContainerID = "psCookieSliderConTopInner";
                    string noticeContainerIDwrapper = "psCookieSliderConTopInner";
                    string templateHTML = "";

                    int cookieType = 1;//session or timed cookies?
                    if (settings["NoticeDirection-" + LocaleCode] != null)
                    {
                        // TryParse writes 0 on failure, so unparsable text leads to the default
                        // case and the files template0.js and template0.htm.
                        int.TryParse(settings["NoticeDirection-" + LocaleCode].ToString(), out noticeDirection);
                    }
                    if (settings["CookieType-" + LocaleCode] != null)
                    {
                        int.TryParse(settings["CookieType-" + LocaleCode].ToString(), out cookieType);
                    }

                    // The template stylesheet is registered under one key; "portal" loads
                    // template.css from the portal home directory by URL, and any other value or
                    // no setting loads the module's psComp CSS.
                    if (settings["TemplateLocation-" + LocaleCode] != null)
                    {
                        if (settings["TemplateLocation-" + LocaleCode].ToString() == "portal")
                        {
                            //we need to load the CSS file from the specific portal
                            PortalInfo pc = new PortalController().GetPortal(PortalId);
                            // Uses PortalId from the fields and the home directory as a URL path,
                            // while getTemplate reads portal files from the current portal's
                            // physical home directory.
                            IncludeFunctions.IncludeCSSFile(objParent, "psCookieCompTemplateCSS", Globals.ApplicationPath + "/" + pc.HomeDirectory + "/psCookieCompliancy/templates/template.css");
                        }
                        else
                        {
                            IncludeFunctions.IncludeCSSFile(objParent, "psCookieCompTemplateCSS", modulePath + "psCookieComp.css");
                        }
                    }
                    else
                    {
                        IncludeFunctions.IncludeCSSFile(objParent, "psCookieCompTemplateCSS", modulePath + "psCookieComp.css");
                    }
                    // Each case sets the element id that the JS token replacement and the style
                    // block target; directions 3 to 5 build the show function inline instead of
                    // loading a JS template.
                    switch (noticeDirection)
                    {
                        case 1://as customised
                            noticeContainerID = "psCookieSliderConTopInner";
                            templateJS = getTemplate("template" + noticeDirection.ToString() + ".js", LocaleCode);
                            templateHTML = getTemplate("template" + noticeDirection.ToString() + ".htm", LocaleCode);
                            break;
                        case 2:
                            noticeContainerID = "psCookieSliderConBot";
                            templateJS = getTemplate("template" + noticeDirection.ToString() + ".js", LocaleCode);
                            templateHTML = getTemplate("template" + noticeDirection.ToString() + ".htm", LocaleCode);
                            break;
                        case 3:
                            noticeContainerID = "psCookieSliderConBotRight";
                            templateJS = "function showCookieNotice(){jQuery('#" + noticeContainerID + "').fadeIn(\"slow\");}";
                            templateHTML = getTemplate("template" + noticeDirection.ToString() + ".htm", LocaleCode);
                            break;
                        case 4:
                            noticeContainerID = "psCookieSliderConBotLeft";
                            templateJS = "function showCookieNotice(){jQuery('#" + noticeContainerID + "').fadeIn(\"slow\");}";
                            templateHTML = getTemplate("template" + noticeDirection.ToString() + ".htm", LocaleCode);
                            break;
                        case 5:
                            noticeContainerID = "psCookieSliderConModal";
                            templateJS = "function showCookieNotice(){jQuery('#" + noticeContainerID + "').modal({escClose:false});}";
                            // The modal layout needs the simplemodal plugin, so its script is
                            // registered only in this case before the modal call in templateJS can
                            // work.
                            ClientAPI.RegisterClientScriptBlock(objParent, "jquery.simplemodal.1.4.3.min.js", "<script src=\"" + modulePath + "js/jquery.simplemodal.1.4.3.min.js\" type=\"text/javascript\"></script>");
                            templateHTML = getTemplate("template" + noticeDirection.ToString() + ".htm", LocaleCode);
                            break;
                        default:
                            templateJS = getTemplate("template" + noticeDirection.ToString() + ".js", LocaleCode);
                            templateHTML = getTemplate("template" + noticeDirection.ToString() + ".htm", LocaleCode);
                            break;
                    }

                    //Replace tokens in HTML
                    templateHTML = ReplaceTokens(templateHTML, noticeText, cookieBtnText, privacyBtnText, cookieInfo, privacyPageUrl, showPrivacyBtn, cookieType);
                    // Inline JS from cases 3 to 5 holds no [noticeContainerID] token and passes
                    // through unchanged.
                    templateJS = ReplaceJSTokens(templateJS, noticeContainerID);
                    noticeContainerIDwrapper = noticeContainerID;
                    // For the top layout the background colour goes on the outer
                    // psCookieSliderConTop div, which is inserted at the start of the form below,
                    // rather than on the inner container.
                    if (noticeDirection == 1)
                    {
                        noticeContainerIDwrapper = "psCookieSliderConTop";
                    }

                    HtmlGenericControl noticeStyle = new HtmlGenericControl();
                    noticeStyle.TagName = "style";
                    noticeStyle.Attributes.Add("type", "text/css");
                    // With direction 2 and colours "#000", "#fff" and "#ff0", this yields
                    // "#psCookieSliderConBot{background:#000;}#psCookieSlider
                    // span{color:#fff;}#psCookieSlider a{color:#ff0;}".
                    noticeStyle.InnerHtml = "#" + noticeContainerIDwrapper + "{background:" + bgColour + ";}#psCookieSlider span{color:" + fontColour + ";}#psCookieSlider a{color:" + linkColour + ";}";
                    objParent.Header.Controls.Add(noticeStyle);

                    if (settings["Mode-" + LocaleCode] != null)
                    {
                        // Mode "2" registers the module stylesheet under the same key used for the
                        // template CSS above.
                        if (settings["Mode-" + LocaleCode].ToString() == "2")
                        {
                            IncludeFunctions.IncludeCSSFile(objParent, "psCookieCompTemplateCSS", modulePath + "psCookieComp.css");
                        }
                    }

                    /*placing JS in the Form every time means that the ID of the notice container is known at build-time*/
                    string cookieCheckJS = "jQuery(document).ready(function ($) {var cookiesOK = psGetCookie(\"psConfirmCookies\");if (cookiesOK == null || cookiesOK == '') {psCookieNoticeTimer = setTimeout(function(){showCookieNotice();}," + showDelay.ToString() + ");}});";
                    LiteralControl noticeScript = new LiteralControl("<script type=\"text/javascript\">" + templateJS + cookieCheckJS + "</script>");
                    // The script is added before the notice HTML, but it runs on document ready,
                    // so the container exists by the time the timer fires.
                    objParent.Form.Controls.Add(noticeScript);

                    //put the notice HTML in the Form at the designated place
                    LiteralControl noticeMsg = new LiteralControl(templateHTML);
                    objParent.Form.Controls.Add(noticeMsg);

                    if (noticeDirection == 1)
                    {
                        LiteralControl topWrapper = new LiteralControl("<div id=\"psCookieSliderConTop\"></div>");
                        // AddAt(0) puts the wrapper first in the form so the top notice sits above
                        // the page content.
                        objParent.Form.Controls.AddAt(0, topWrapper);

                    }
                }
            }
            catch (Exception exc) //Module failed to load
            {
                // Any failure while building the notice, including a missing template file, is
                // reported as a module load error on the page instead of ending the request.
                Exceptions.ProcessModuleLoadException(objParent, exc);
            }
        }

        /// <summary>
        /// Fills the fixed bracket tokens by plain string replacement, every occurrence of each,
        /// then either unwraps or removes the [PRIVACY] block that holds the policy button.
        /// </summary>
        private static string ReplaceTokens(string templateHTML, string cookieMessage, string cookieBtnText, string privacyBtnText, string cookieInfo, string privacyPageUrl, bool showPrivacyBtn, int cookieType)
        {
            string templateReplaced = templateHTML.Replace("[COOKIEMESSAGE]", cookieMessage);
            templateReplaced = templateReplaced.Replace("[CONTINUEBUTTON]", cookieBtnText);
            templateReplaced = templateReplaced.Replace("[PRIVACYBUTTON]", privacyBtnText);
            templateReplaced = templateReplaced.Replace("[PRIVACYURL]", privacyPageUrl);
            templateReplaced = templateReplaced.Replace("[COOKIEINFO]", cookieInfo);
            // The cookie type is written as its number, 1 unless the setting holds another
            // parseable value.
            templateReplaced = templateReplaced.Replace("[COOKIETYPE]", cookieType.ToString());

            if (showPrivacyBtn)
            {
                // Showing the button keeps the block's content and drops only the two markers.
                templateReplaced = templateReplaced.Replace("[PRIVACY]", "");
                templateReplaced = templateReplaced.Replace("[/PRIVACY]", "");
            }
            else
            {
                int start = templateReplaced.IndexOf("[PRIVACY]");
                int end = templateReplaced.IndexOf("[/PRIVACY]");
                // IndexOf returns -1 when a marker is missing, so the block is cut only when both
                // markers are found, including a block that opens the template.
                if (start >= 0 && end >= 0)
                {
                    //remove from start to start+length
                    templateReplaced = templateReplaced.Remove(start, ((end + 10) - start));
                }
            }
            return templateReplaced;
        }
        /// <summary>
        /// Puts the chosen container id into the JS template so its show function targets the right
        /// element.
        /// </summary>
        private static string ReplaceJSTokens(string templateJS, string noticeContainerID)
        {
            return templateJS.Replace("[noticeContainerID]", noticeContainerID);
        }

        /// <summary>
        /// Returns template text from the DataCache, loading it through the other overload on a
        /// miss and storing the result.
        /// </summary>
        public static string getTemplate(string templateName, string LocaleCode)
        {
            // The cache key holds the module, whose settings choose the template location, the
            // locale and the template file name. A later switch between module and portal folder
            // gets the cached text until the cache entry is cleared.
            string cacheKey = "psCookieComp_template_" + ModuleId + "_" + LocaleCode + "_" + templateName;
            object objTemplate = DataCache.GetCache(cacheKey);
            if (objTemplate != null)
            {
                return Convert.ToString(objTemplate);
            }
            else
            {
                // If reading the file throws, nothing is cached and the exception reaches
                // SetMessage's handler.
                objTemplate = getTemplate(templateName, true, LocaleCode);
                DataCache.SetCache(cacheKey, objTemplate);
                return objTemplate.ToString();
            }
        }

        /// <summary>
        /// Reads a template file straight from disk, without caching; it needs HttpContext.Current
        /// and the ModuleId and TabId fields set by SetMessage on this thread.
        /// </summary>
        public static string getTemplate(string templateName, bool forceDefault, string strLocaleCode)
        {
            HttpServerUtility Server = HttpContext.Current.Server;
            Hashtable settings = ServiceLocator<IModuleController, ModuleController>.Instance.GetModule(ModuleId, TabId, false).ModuleSettings;

            string templatePath = "~/DesktopModules/psCookieCompliancy/templates/";
            string templateString = "";

            if (settings["TemplateLocation-" + strLocaleCode] != null)
            {
                // The portal folder is taken from the current portal settings' physical home path,
                // so that path needs no MapPath call.
                if (settings["TemplateLocation-" + strLocaleCode].ToString() == "portal")
                {
                    //locate template in portal directory
                    templatePath = DotNetNuke.Framework.ServiceLocator<IPortalController, PortalController>.Instance.GetCurrentPortalSettings().HomeDirectoryMapPath + "psCookieCompliancy/templates/";
                    templateString = System.IO.File.ReadAllText(templatePath + templateName);
                }
                else
                {
                    templatePath = "~/DesktopModules/psCookieCompliancy/templates/";
                    // Module templates are resolved from the application-relative path to a
                    // physical file, the same path used when no location is set.
                    templateString = System.IO.File.ReadAllText(Server.MapPath(Globals.ResolveUrl(templatePath + templateName)));
                }
            }
            else
            {
                templateString = System.IO.File.ReadAllText(Server.MapPath(Globals.ResolveUrl(templatePath + templateName)));
            }
            return templateString;
        }

        /// <summary>
        /// Removes module.css from the folder given by ModulePath when it exists; ModulePath must
        /// already be set by SetMessage on the same thread for the right folder to be mapped.
        /// </summary>
        public static void updateCSSFiles()
        {
            HttpServerUtility Server = HttpContext.Current.Server;
            if (System.IO.File.Exists(Server.MapPath(ModulePath + "module.css")))
            {
                System.IO.File.Delete(Server.MapPath(ModulePath + "module.css"));
            }
        }
    }

}
