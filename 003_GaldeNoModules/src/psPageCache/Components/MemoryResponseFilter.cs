/*
 * Response filter that stores a page's rendered output as a string in the ASP.NET runtime cache
 * under the filter's CacheKey. Each entry expires CacheDuration after insertion. The constructor
 * declines to capture when the item already has as many cached keys as allowed. In that case it
 * marks the filter as errored and leaves CaptureStream unset. Otherwise, output is captured into a
 * MemoryStream.
 */
using System;
using System.IO;
using System.Web;
using System.Web.Caching;
using System.Web.UI;
using DotNetNuke.Common;
using DotNetNuke.Services.OutputCache;

namespace GaldeNo.Modules.psPageCache.Components
{
    #region Memory Cache Provider/Module

    public class MemoryResponseFilter : OutputCacheResponseFilter
    {
        private static Cache runtimeCache;

        protected static Cache Cache
        {
            get
            {
                if ((runtimeCache == null))
                {
                    runtimeCache = HttpRuntime.Cache;
                }

                return runtimeCache;
            }
        }

        internal MemoryResponseFilter(int itemId, int maxVaryByCount, Stream filterChain, string cacheKey, TimeSpan cacheDuration) 
            : base(filterChain, cacheKey, cacheDuration, maxVaryByCount)
        {
            // A negative maxVaryByCount skips the limit. For example, with a limit of 3 and three
            // keys already cached for itemId, capture is refused.
            if (maxVaryByCount > -1)
            {
                if (MemoryCacheProvider.GetCacheKeys(itemId).Count >= maxVaryByCount)
                {
                    HasErrored = true;
                    return;
                }

            }
            this.CaptureStream = new MemoryStream();
        }

        protected override void AddItemToCache(int itemId, string output)
        {
            // Absolute expiry measured in UTC with no sliding window, so reads do not extend an
            // entry's lifetime.
            Cache.Insert(CacheKey, output, null, DateTime.UtcNow.Add(CacheDuration), System.Web.Caching.Cache.NoSlidingExpiration);
        }

        protected override void RemoveItemFromCache(int itemId)
        {
            Cache.Remove(CacheKey);
        }
    }
}
#endregion
