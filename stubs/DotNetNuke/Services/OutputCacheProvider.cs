// Stand-in for DNN: the base of an output-caching provider, with the members the host's
// output-cache module (OutputCacheModule.cs) calls.
using System;
using System.Collections.Generic;
using System.IO;
using System.Web;

namespace DotNetNuke.Services.OutputCache
{
    public abstract partial class OutputCachingProvider
    {
        /// <summary>The key of a tab's page for its vary-by values (name and value).</summary>
        public abstract string GenerateCacheKey(int tabId, SortedDictionary<string, string> varyBy);

        /// <summary>The filter that captures the page and stores it under cacheKey.</summary>
        public abstract OutputCacheResponseFilter GetResponseFilter(int tabId, int maxVaryByCount, Stream responseFilter, string cacheKey, TimeSpan cacheDuration);

        /// <summary>Writes the stored page to the response; false when none is stored.</summary>
        public abstract bool StreamOutput(int tabId, string cacheKey, HttpContext context);

        /// <summary>Removes every stored page of a tab.</summary>
        public abstract void Remove(int tabId);

        /// <summary>Removes every stored page of a portal.</summary>
        public abstract void PurgeCache(int portalId);
    }
}
