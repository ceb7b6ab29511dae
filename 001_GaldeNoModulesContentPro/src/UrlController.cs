/*
 * Builds and caches two lookup tables per portal over the portal's ContentPro articles that have a
 * Url. The friendly-URL index maps an item key, or "t"+tabId+item key, to the cleaned path; the
 * query-string index maps a lowercased path to the item's query string. A miss on either cache
 * builds both tables together and stores each under its own key with a 24-hour timespan, so they
 * stay in step. CheckForMissingItemId covers articles missing from a build by finding the item
 * directly and rebuilding. Path cleaning is delegated to the provider, whose settings decide
 * whether tab-prefixed and child-tab entries are added.
 */
using DotNetNuke.Common.Lists;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Users;
using DotNetNuke.Entities.Urls;
using DotNetNuke.Services.Search;
using DotNetNuke.Services.Search.Entities;
using galdeno.Modules.ContentPro.Components;
using System;
using System.Collections;
using System.Collections.Generic;

namespace galdeno.Modules.ContentPro
{
    static class UrlController
    {
        
        /// <summary>
        /// Matches the article by id alone, with itemType appearing only in messages, and returns
        /// null when the portal has no such article with a non-empty Url. A found item triggers a
        /// full rebuild of both indexes, and the generic cleaned path is returned. messages must
        /// already exist.
        /// </summary>
        internal static string CheckForMissingItemId(int itemId,string itemType,int portalId,ContentProUrlProvider provider,FriendlyUrlOptions options,ref List<string> messages)
        {
            string location = null;
            FriendlyUrlInfo friendlyUrl = GetItems(portalId).Find(i => i.ItemId == itemId);

            // Logged on every call, whether or not the item is found.
            messages.Add("Item not found Id : " + itemId.ToString() + ", Type : " + itemType + " Checking Item directly");
            if (friendlyUrl != null)
            {
                messages.Add("itemId found : " + itemId.ToString() + " , Type : " + itemType + " - Rebuilding indexes");
                location = MakeItemFriendlyUrl(friendlyUrl, provider, options);
                RebuildIndexes(portalId, provider, options);
            }

            return location; 
        }

        /// <summary>The portal's ContentPro items, by their Url.</summary>
        private static FriendlyUrlInfoCol GetItems(int portalId)
        {
            FriendlyUrlInfoCol items = new FriendlyUrlInfoCol();
            // Every item is typed content; articles from other portals or without a Url are
            // skipped, so they never get index entries.
            foreach (ContentData c in new ContentController().GetArticles())
                if (c.PortalID == portalId && !String.IsNullOrEmpty(c.Url))
                    items.Add(new FriendlyUrlInfo { ItemId = c.ContentID, ItemType = "content", UrlFragment1 = c.Url });
            return items;
        }

        /// <summary>
        /// The item path is the article's Url run through the provider's cleaning; the options
        /// decide punctuation handling, which BuildUrlIndexes varies.
        /// </summary>
        private static string MakeItemFriendlyUrl(FriendlyUrlInfo friendlyUrl, ContentProUrlProvider provider, FriendlyUrlOptions options)
        {
            string path = provider.CleanNameForUrl(friendlyUrl.UrlFragment1, options);
            return path;
        }

        /// <summary>
        /// Returns the cached index, or on a miss a fresh build; the query-string index built
        /// alongside is stored too and replaces any cached copy.
        /// </summary>
        internal static Hashtable GetFriendlyUrlIndex(int portalId,ContentProUrlProvider provider, FriendlyUrlOptions options)
        {
            string cacheKey = GetFriendlyUrlIndexKeyForPortal(portalId);
            Hashtable cache = DataCache.GetCache<Hashtable>(cacheKey);
            if (cache == null)
            {
                string otherCacheKey = GetQueryStringIndexCacheKeyForPortal(portalId);
                Hashtable queryStringIndex = null;
                BuildUrlIndexes(portalId,provider,options,out cache,out queryStringIndex);
                StoreIndexes(cache, cacheKey, queryStringIndex, otherCacheKey);
            }
            return cache;

        }


        /// <summary>
        /// forceRebuild rebuilds even on a cache hit; the provider always passes false.
        /// </summary>
        internal static Hashtable GetQueryStringIndex(int portalId, ContentProUrlProvider provider, DotNetNuke.Entities.Urls.FriendlyUrlOptions options, bool forceRebuild)
        {
            string cacheKey = GetQueryStringIndexCacheKeyForPortal(portalId);
            Hashtable cache = DataCache.GetCache<Hashtable>(cacheKey);
            if (cache == null || forceRebuild)
            {
                string otherCacheKey = GetFriendlyUrlIndexKeyForPortal(portalId);
                Hashtable friendlyUrl = null;
                BuildUrlIndexes(portalId, provider, options, out friendlyUrl, out cache);
                StoreIndexes(friendlyUrl, otherCacheKey, cache, cacheKey);
            }
            return cache;
        }

        /// <summary>
        /// Fills both tables in one pass over the items. For duplicate keys or paths the first item
        /// in article order wins, since every Add is guarded by ContainsKey.
        /// </summary>
        private static void BuildUrlIndexes(int portalId, ContentProUrlProvider provider, DotNetNuke.Entities.Urls.FriendlyUrlOptions options,out Hashtable friendlyUrlIndex,out Hashtable queryStringIndex)
        {
            friendlyUrlIndex = new Hashtable();
            queryStringIndex = new Hashtable();
            FriendlyUrlInfoCol items = GetItems(portalId);
            List<TabInfo> tabs = null;
            TabController t = new TabController(); 
            TabInfo mainPagePathTab = null;
            
            // Child tabs of the ContentPro page are indexed only when the page path is hidden and
            // the tab id is positive.
            if (provider.GroupPagePathTabId > 0 && provider.HideGroupPagePath)
            {
                tabs = TabController.GetTabsByParent(provider.GroupPagePathTabId, portalId);
                mainPagePathTab = t.GetTab(provider.GroupPagePathTabId, portalId, false);
                string mainPagePath = provider.CleanNameForUrl(mainPagePathTab.TabName, options);
            }

            if (items != null)
            {
                // process through each item to add to the index
                foreach (FriendlyUrlInfo info in items)
                {
                    string key = info.ItemKey;
                    // Generic entry: the value ChangeFriendlyUrl substitutes for id/N.
                    string path = MakeItemFriendlyUrl(info, provider, options);  
                    if(!friendlyUrlIndex.ContainsKey(key)) {
                        friendlyUrlIndex.Add(key, path);
                    }

                    // build the query string index
                    string lowerPath = path.ToLower();
                    // Starts with & and carries no tab; the hidden-path branch below puts
                    // ?TabId=<page> in front, so the resolved query string names the ContentPro
                    // page's tab.
                    string queryString = "&" + info.QueryStringKey + "=" + info.ItemId.ToString() ;
                    string tabSpecificQueryString = queryString;

                    // GetItems types every item as content, so with the page path hidden every
                    // entry gets the prefix.
                    if (info.ItemType.ToLower() == "content" && provider.HideGroupPagePath && provider.GroupPagePathTabId > 0)
                    {
                        tabSpecificQueryString = "?TabId=" + provider.GroupPagePathTabId.ToString() + tabSpecificQueryString;
                    }

                    if (!queryStringIndex.ContainsKey(lowerPath))
                    {
                        queryStringIndex.Add(lowerPath, tabSpecificQueryString);
                    }
                    
                    // check for punctuation options.  If we have them, build an empty punctuation for references.
                    if (options.PunctuationReplacement != "")
                    {
                        // A second key, cleaned with no punctuation replacement, lets URLs without
                        // the replacement characters resolve to the same item; it is skipped when
                        // it equals the normal key.
                        DotNetNuke.Entities.Urls.FriendlyUrlOptions emptyOptions = options.Clone();
                        emptyOptions.PunctuationReplacement = "";
                        string emptyPath = MakeItemFriendlyUrl(info, provider, emptyOptions).ToLower();
                        if (emptyPath != lowerPath)
                        {
                            if (!queryStringIndex.ContainsKey(emptyPath))
                            {
                                queryStringIndex.Add(emptyPath, tabSpecificQueryString);
                            }
                        }
                    }

                    // check for extra tab references.
                    if (tabs != null && tabs.Count > 0 && mainPagePathTab != null)
                    {
                        // Each child tab T gets combined keys. With item path my-article and
                        // cleaned tab name drive, the query-string index maps my-article/drive to
                        // ?TabId=T plus the item's query string, and the friendly-URL index maps
                        // "t"+T+item key to my-article/drive, which is the entry ChangeFriendlyUrl
                        // and CheckForRedirect prefer on that tab.
                        foreach (TabInfo tab in tabs)
                        {
                            string tabName = provider.CleanNameForUrl(tab.TabName, options);
                            // Strips any leading slash from the cleaned tab name so the join does
                            // not double it.
                            tabName = path + "/" + provider.EnsureNotLeadingChar("/", tabName);
                            
                            // add lookup for url - drivetab/story-path
                            string tabQueryString = "?TabId=" + tab.TabID.ToString() + queryString;
                            string storyNamePath = tabName.ToLower();   
                            if(!queryStringIndex.ContainsKey(storyNamePath))
                            {
                                queryStringIndex.Add(storyNamePath, tabQueryString);
                            }

                            // add lookupt for id/1234/drivetab
                            string tabKey = "t" + tab.TabID.ToString() + key;
                            // Stored in its original case, unlike the lowercased query-string key.
                            string tabPath = tabName;
                            if(!friendlyUrlIndex.ContainsKey(tabKey))
                            {
                                friendlyUrlIndex.Add(tabKey, tabPath);
                            }

                            // check for punctuation options.  If we have them, build an empty punctuation for references.
                            if (options.PunctuationReplacement != "")

                            {
                                DotNetNuke.Entities.Urls.FriendlyUrlOptions emptyOptions = options.Clone();
                                emptyOptions.PunctuationReplacement = "";
                                // This variant appends the punctuation-free item path to the
                                // combined item/tab path, not to the bare tab name.
                                string emptyPath = tabName + "/" + MakeItemFriendlyUrl(info, provider, emptyOptions).ToLower();
                                if (emptyPath != lowerPath)
                                {
                                    if (!queryStringIndex.ContainsKey(emptyPath))
                                    {
                                        queryStringIndex.Add(emptyPath, tabQueryString);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds both indexes unconditionally and replaces whatever is cached for the portal.
        /// </summary>
        private static void RebuildIndexes(int portalId, ContentProUrlProvider provider, DotNetNuke.Entities.Urls.FriendlyUrlOptions options)
        {
            Hashtable queryStringIndex = null;
            Hashtable friendlyUrlIndex = null;
            string queryStringCacheKey = UrlController.GetQueryStringIndexCacheKeyForPortal(portalId);
            string friendlyUrlCacheKey = GetFriendlyUrlIndexKeyForPortal(portalId);
            BuildUrlIndexes(portalId,provider , options, out friendlyUrlIndex, out queryStringIndex);
            StoreIndexes(friendlyUrlIndex, friendlyUrlCacheKey, queryStringIndex, queryStringCacheKey);
        }

        private static void StoreIndexes(Hashtable friendlyUrlIndex,string friendlyUrlCacheKey, Hashtable queryStringIndex, string queryStringCacheKey) 
        {
            // Both indexes get the same 24-hour timespan.
            TimeSpan ttd = new TimeSpan(24,0,0);
            DataCache.SetCache(friendlyUrlCacheKey, friendlyUrlIndex, ttd);
            DataCache.SetCache(queryStringCacheKey, queryStringIndex, ttd);
        }
        
        /// <summary>
        /// Per-portal keys: portal 3 gives ContentPro_Urls_Portal_3 here and
        /// ContentPro_QueryString_Portal_3 below.
        /// </summary>
        private static string GetFriendlyUrlIndexKeyForPortal(int portalId)
        {
            return String.Format(Constants.FriendlyUrlIndexKey, portalId);
        }
        private static string GetQueryStringIndexCacheKeyForPortal(int portalId)
        {
            return String.Format(Constants.QueryStringIndexKey, portalId);
        }
        


    }
}
