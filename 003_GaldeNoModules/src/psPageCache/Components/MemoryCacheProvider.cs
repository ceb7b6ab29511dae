/*
 * Stores whole rendered pages in the ASP.NET runtime cache. GenerateCacheKey hashes the vary-by
 * pairs into a key made of the prefix, the tab ID and the hash, and GetResponseFilter hands that
 * key on so the page is saved under it. StreamOutput writes the saved page back, and Remove and
 * PurgeCache find their keys by scanning the cache for the prefix.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Services.OutputCache;

namespace GaldeNo.Modules.psPageCache.Components
{
    /// <summary>
    /// Output-caching provider over the ASP.NET runtime cache. A page is stored by MemoryResponseFilter
    /// under "psPageCache_&lt;tabId&gt;_" followed by a hash of its vary-by values.
    /// </summary>
    public class MemoryCacheProvider : OutputCachingProvider
    {
        private const string cachePrefix = "psPageCache_";

        /// <summary>The keys stored for a tab.</summary>
        public static List<string> GetCacheKeys(int tabId)
        {
            return GetCacheKeys(cachePrefix + tabId + "_");
        }

        private static List<string> GetCacheKeys(string prefix)
        {
            // Keys are gathered into a list first, so callers remove entries after the cache
            // enumeration has finished.
            List<string> keys = new List<string>();
            foreach (DictionaryEntry item in HttpRuntime.Cache)
            {
                if (item.Key.ToString().StartsWith(prefix))
                    keys.Add(item.Key.ToString());
            }
            return keys;
        }

        public override string GenerateCacheKey(int tabId, SortedDictionary<string, string> varyBy)
        {
            StringBuilder values = new StringBuilder();
            // varyBy is sorted, so the same values always yield the same key. Names are lowercased
            // but values keep their case: {Lang=en, TabId=5} gives "lang=en&tabid=5&".
            foreach (KeyValuePair<string, string> pair in varyBy)
                values.Append(pair.Key.ToLowerInvariant()).Append('=').Append(pair.Value).Append('&');
            using (SHA256 sha = SHA256.Create())
            {
                byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes(values.ToString()));
                return cachePrefix + tabId + "_" + BitConverter.ToString(hash).Replace("-", "");
            }
        }

        public override OutputCacheResponseFilter GetResponseFilter(int tabId, int maxVaryByCount, Stream responseFilter, string cacheKey, TimeSpan cacheDuration)
        {
            return new MemoryResponseFilter(tabId, maxVaryByCount, responseFilter, cacheKey, cacheDuration);
        }

        public override bool StreamOutput(int tabId, string cacheKey, HttpContext context)
        {
            string output = HttpRuntime.Cache[cacheKey] as string;
            // A missing, expired or non-string entry returns false, so the caller renders the page
            // normally.
            if (output == null)
                return false;
            context.Response.Write(output);
            return true;
        }

        public override void Remove(int tabId)
        {
            foreach (string key in GetCacheKeys(tabId))
                HttpRuntime.Cache.Remove(key);
        }

        public override void PurgeCache(int portalId)
        {
            TabController tabController = new TabController();
            // The bare prefix matches every tab's keys, and each key's tab is then checked against
            // the portal. In "psPageCache_42_ABC…", Split('_')[1] is "42".
            foreach (string key in GetCacheKeys(cachePrefix))
            {
                TabInfo tab = tabController.GetTab(int.Parse(key.Split('_')[1]), Null.NullInteger, false);
                if (tab != null && tab.PortalID == portalId)
                    HttpRuntime.Cache.Remove(key);
            }
        }
    }
}
