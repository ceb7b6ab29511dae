/*
 * Hooks ContentPro articles into DNN's extension URL pipeline: numeric id/N segments are replaced
 * with each article's cleaned Url, and those Urls are resolved back to query strings. Outgoing
 * links pass through ChangeFriendlyUrl, incoming paths through TransformFriendlyUrlToQueryString,
 * and requests still showing id/N through CheckForRedirect. All three read the per-portal indexes
 * that UrlController builds and caches, and share its "t"+tabId key prefix for child tabs of the
 * ContentPro page. Three provider settings, read again from the provider config on every access,
 * name the ContentPro page tab and say whether its path is hidden from URLs.
 */
using galdeno.Modules.ContentPro.Components;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Text.RegularExpressions;
using System.Timers;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Urls;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Content;
using DotNetNuke.Framework.Providers;
using DotNetNuke.Common.Lists;

namespace galdeno.Modules.ContentPro
{
    public class ContentProUrlProvider : ExtensionUrlProvider 
    {

        
        /// <summary>
        /// Returns false only when the page path is hidden and a positive page tab id is set;
        /// AlwaysCallForRewrite returns the exact opposite under the same test.
        /// </summary>
        public override bool AlwaysUsesDnnPagePath(int portalId)
        {
            if (HideGroupPagePath && GroupPagePathTabId > 0)
            {
                return false;
            }

            return true;
        }

        public override bool AlwaysCallForRewrite(int portalId)
        {
            if (HideGroupPagePath && GroupPagePathTabId > 0)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// A path without a numeric id, or with a whole mid/N or moduleId/N segment, comes back
        /// unchanged with useDnnPagePath true. Lookup order is the child-tab key, then the generic
        /// item key, then a direct article lookup that also rebuilds both indexes; if all three
        /// fail, the path is also returned unchanged.
        /// </summary>
        public override string ChangeFriendlyUrl(TabInfo tab, string friendlyUrlPath, FriendlyUrlOptions options, string cultureCode, ref string endingPageName, out bool useDnnPagePath, ref List<string> messages)
        {
            useDnnPagePath = true;
            // Callers may pass null; later steps add messages to this list.
            if (messages == null)
            {
                messages = new List<string>();
            }

            if(!String.IsNullOrEmpty(friendlyUrlPath) && !Regex.IsMatch(friendlyUrlPath,@"(^|/)(mid|moduleId)/\d+/?",RegexOptions.IgnoreCase))
            {
                Hashtable cache = null;
                // The optional leading slash is captured so the replacement keeps a slash only
                // where the original had one; "modid/N" is no item id.
                Regex regex = new Regex("(?<l>/)?\\bid/(?<id>\\d+)", RegexOptions.IgnoreCase);
                Match m = regex.Match(friendlyUrlPath);
                if (m.Success)
                {
                    string itemId = m.Groups["id"].Value;
                    int id = 0;
                    // The digits can still overflow Int32 (e.g. eleven digits); TryParse then
                    // fails and the path is returned untouched.
                    if (Int32.TryParse(itemId, out id))
                    {
                        cache = UrlController.GetFriendlyUrlIndex(tab.PortalID, this, options);
                        if (cache != null)
                        {
                            string key = FriendlyUrlInfo.MakeKey("content", id);
                            string path = null;
                            // On a direct child of the ContentPro page, the entry keyed
                            // "t"+TabID+item key (the item path plus that tab's name) wins over
                            // the generic one.
                            if (GroupPagePathTabId > -1 && tab.ParentId == GroupPagePathTabId)
                            {
                                string tabSpecificKey = "t" + tab.TabID.ToString() + key;
                                path = (string)cache[tabSpecificKey];
                            } 
                            if(path == null)
                            {
                                path = (string)cache[key];
                            }

                            if (path == null)
                            {
                                // Reads the article straight from the data; when it is found, both
                                // indexes are rebuilt and the generic path is returned, never the
                                // tab-specific one.
                                path = UrlController.CheckForMissingItemId(id, "content", tab.PortalID,this,options,ref messages);
                            }
                            if (path != null)
                            {
                                // Keeps the slash that the regex consumed: /id/42 becomes
                                // /my-article, while a bare id/42 becomes my-article.
                                if (m.Groups["l"].Success)
                                {
                                    path = this.EnsureLeadingChar("/", path);
                                }
                                messages.Add("ContentPro Friendly Url Replacing : " + friendlyUrlPath + " in Path : " + path);
                                friendlyUrlPath = regex.Replace(friendlyUrlPath,path);
                                // The page path is dropped only on the ContentPro page itself or
                                // on a direct child, and only when the hide setting is on.
                                if (GroupPagePathTabId == tab.TabID || GroupPagePathTabId == tab.ParentId)
                                {
                                    if (HideGroupPagePath)
                                    {
                                        useDnnPagePath = false;
                                    }
                                }
                                endingPageName = "Default.aspx";
                            }
                        }
                    }
                }
            }
            return friendlyUrlPath;
        }

        
        /// <summary>
        /// Tries the whole joined path against the lowercased query-string index, then drops one
        /// trailing segment at a time. Trace: parms [my-article, page, 2] miss on my-article/page/2
        /// and on my-article/page, then hit on my-article, and page/2 become extra parameters after
        /// the stored item query string. No hit returns an empty string; status and location are
        /// never changed.
        /// </summary>
        public override string TransformFriendlyUrlToQueryString(string[] urlParms, int tabId, int portalId, DotNetNuke.Entities.Urls.FriendlyUrlOptions options, string cultureCode, PortalAliasInfo portalAlias, ref List<string> messages, out int status, out string location)
        {
            string queryString = "";
            status = 200;
            location = null;
            if (messages == null)
            {
                messages = new List<string>();
            }

            Hashtable cache = null;
            string path = String.Join("/", urlParms);
            bool matchFound = false;
            if (!String.IsNullOrEmpty(path) && !Regex.IsMatch(path, @"(^|/)(mid|moduleId)/\d+/?", RegexOptions.IgnoreCase) && urlParms.Length > 0)
            {
                cache = UrlController.GetQueryStringIndex(portalId, this, options, false);
                List<string> remainingUrlParms = new List<string>();
                string remainingQuerystring = path;
                // The urlPath prefix is stripped with a case-sensitive StartsWith before any
                // lookup.
                if (UrlPath != null && UrlPath != "")
                {
                    if (remainingQuerystring.StartsWith(UrlPath))
                    {
                        remainingQuerystring = remainingQuerystring.Substring(UrlPath.Length);
                    }
                }
                for (int i = urlParms.GetUpperBound(0); i >= 0; i--)
                {
                    string lastParm = urlParms[i];
                    string lookupUrl = remainingQuerystring.ToLower();
                    // Index keys were lowercased at build time, which is why the lookup lowercases
                    // here.
                    string queryStringVal = (string)cache[lookupUrl];
                    if (queryStringVal != null)
                    {
                        // found a match!
                        matchFound = true;
                        messages.Add("Item Matched in Friendly Url Provider.  Url : " + remainingQuerystring + " Path : " + path );
                        queryString = queryString + queryStringVal;
                        break;
                    }
                    else
                    {
                        // An empty segment (from a doubled slash) is neither trimmed nor kept, so
                        // the next pass looks up the same string again.
                        if (!String.IsNullOrEmpty(lastParm))
                        {
                            // Cuts the segment and the slash before it; once only the first
                            // segment is left there is no slash, so the string becomes empty.
                            if (remainingQuerystring.Length <= lastParm.Length)
                            {
                                remainingQuerystring = "";
                            }
                            else
                            {
                                remainingQuerystring = remainingQuerystring.Remove(remainingQuerystring.Length - (lastParm.Length + 1));
                            }
                            remainingUrlParms.Insert(0, lastParm);
                        }
                    }
                }

                if (matchFound)
                {
                    // Segments peeled off before the hit, in their original order, become extra
                    // parameters.
                    string parmsExtra = CreateQueryStringFromParameters(remainingUrlParms.ToArray(), -1);
                    queryString = queryString + parmsExtra;
                }
            }
            return queryString;
        }

        /// <summary>
        /// Redirects URLs that still carry /id/N to the item's friendly form. There is no direct
        /// article fallback here: an item missing from the friendly-URL index gives no redirect.
        /// </summary>
        public override bool CheckForRedirect(int tabId, int portalid, string httpAlias, Uri requestUri, NameValueCollection queryStringCol, FriendlyUrlOptions options, out string redirectLocation, ref List<string> messages)
        {
            bool redirect = false;
            redirectLocation = ""; 
            // AbsoluteUri includes the scheme, host and query string, so all of them are scanned
            // and kept in the rewritten location.
            string path = requestUri.AbsoluteUri;

            // only check if we have a path.  If we don't have a path, this is the root url request for the module.
            if (!String.IsNullOrEmpty(path) && !Regex.IsMatch(path,@"(^|/)(mid|moduleId)/\d+/?",RegexOptions.IgnoreCase))
            {
                Regex regex = new Regex("/id/(?<id>\\d+)", RegexOptions.IgnoreCase);
                Match m = regex.Match(path);
                int id;
                if (m.Success && Int32.TryParse(m.Groups["id"].Value, out id))
                {
                    Hashtable cache = UrlController.GetFriendlyUrlIndex(portalid, this, options);
                    string key = FriendlyUrlInfo.MakeKey("content", id);
                
                    // within content pro, edit and other url path are specific to other tabs so we want to keep to all links on this tab.
                    {
                        if (cache != null)
                        {
                            string friendlyUrl = null;
                            TabController tc = new TabController();
                            TabInfo tInfo = tc.GetTab(tabId, portalid, false);
                            // Same child-tab preference as ChangeFriendlyUrl, judged by the
                            // requested tab's ParentId.
                            if (tInfo != null && tInfo.ParentId == GroupPagePathTabId)
                            {
                                string tabSpecificKey = "t" + tabId.ToString() + key;
                                friendlyUrl = (string)cache[tabSpecificKey];
                            }
                            if(friendlyUrl == null)
                            {
                                friendlyUrl = (string)cache[key];
                            }
                            if (friendlyUrl != null)
                            {
                                // Page path visible: only the /id/N part is swapped, e.g.
                                // …/page/id/42 becomes …/page/my-article.
                                if (!HideGroupPagePath)
                                {
                                    friendlyUrl = this.EnsureLeadingChar("/", friendlyUrl);
                                    string newUrl = regex.Replace(path, friendlyUrl);
                                    redirect = true;
                                    redirectLocation = newUrl;
                                }
                                else
                                {
                                    // Page path hidden: DNN's NavigateURL builds the target for
                                    // the same tab with id=N as its parameter. If httpAlias
                                    // resolves to no portal alias, no redirect is issued even
                                    // though the item was found.
                                    PortalAliasInfo pAlias = PortalAliasController.GetPortalAliasInfo(httpAlias);
                                    if (pAlias != null)
                                    {
                                        PortalSettings settings = new PortalSettings(tabId, pAlias);
                                        redirectLocation = DotNetNuke.Common.Globals.NavigateURL(tabId, settings, "", "id=" + id);
                                        redirect = true;
                                    }
                                }
                            }
                        }

                    }
                }
            }
            return redirect;
        }

        /// <summary>
        /// An absent key gives defaultValue; a present but empty value is returned as it is.
        /// </summary>
        private string GetSafeString(string settingName, string defaultValue)
        {
            string output = defaultValue;
            if (this.ProviderConfig.Settings.ContainsKey(settingName))
            {
                output = this.ProviderConfig.Settings[settingName];
            }
            return output;
        }

        /// <summary>
        /// An absent or empty value gives defaultValue; a value that Boolean.TryParse rejects, such
        /// as yes, gives false, because TryParse overwrites output on failure.
        /// </summary>
        private bool GetSafeBool(string settingName, bool defaultValue)
        {
            bool output = defaultValue;
            string stringVal = null;
            if (this.ProviderConfig.Settings.ContainsKey(settingName))
            {
                stringVal = this.ProviderConfig.Settings[settingName];
            }
            if (!String.IsNullOrEmpty(stringVal))
            {
                Boolean.TryParse(stringVal, out output);
            }
            return output;
        }

        /// <summary>
        /// Same rules as GetSafeBool: a non-numeric value such as abc yields 0, not defaultValue.
        /// </summary>
        private int GetSafeInt(string settingName, int defaultValue)
        {
            int output = defaultValue;
            string stringVal = null;
            if (this.ProviderConfig.Settings.ContainsKey(settingName))
            {
                stringVal = this.ProviderConfig.Settings[settingName];
            }
            if (!String.IsNullOrEmpty(stringVal))
            {
                Int32.TryParse(stringVal, out output);
            }
            return output;
        }

        #region General Settings

        public override System.Collections.Generic.Dictionary<string, string> GetProviderPortalSettings()
        {
            return null;
        }

        #endregion 

        /// <summary>
        /// Overload for UrlController that calls the base cleaning routine and discards its ref
        /// flag.
        /// </summary>
        internal string CleanNameForUrl(string title, DotNetNuke.Entities.Urls.FriendlyUrlOptions options)
        {
            bool alreadyRewritten = false;
            return this.CleanNameForUrl(title, options, ref alreadyRewritten);
        }

        /// <summary>
        /// ContentPro page tab id, -1 when unset.
        /// </summary>
        internal int GroupPagePathTabId
        {
            get { return GetSafeInt(Constants.ContentProPageTabIdSettingName, -1); }
        }

        internal bool HideGroupPagePath
        {
            get { return GetSafeBool(Constants.HideContentProPathPageSettingName, false); }
        }

        internal string UrlPath
        {
            get { return GetSafeString(Constants.UrlPathSettingName, ""); }
        }

    }
}
