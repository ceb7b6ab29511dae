// Stand-in for DNN: the output-cache HTTP module. For an anonymous GET of Default.aspx?tabid=N whose
// tab settings name a provider (CacheProvider, CacheDuration in seconds, MaxVaryByCount, and
// optionally CacheIncludeVaryBy, the query names the page varies by; all when unset), it serves the
// stored page, or installs the provider's filter and stops filtering at the end of the request.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using DotNetNuke.Host;

namespace DotNetNuke.Services.OutputCache
{
    public partial class OutputCacheModule : IHttpModule
    {
        public void Init(HttpApplication app)
        {
            app.ResolveRequestCache += OnResolveRequestCache;
            app.EndRequest += OnEndRequest;
        }

        public void Dispose() { }

        private static void OnResolveRequestCache(object sender, EventArgs e)
        {
            var app = (HttpApplication)sender;
            HttpRequest request = app.Request;
            int tabId;
            if (request.HttpMethod != "GET" || request.IsAuthenticated
                || !request.Path.EndsWith("/Default.aspx", StringComparison.OrdinalIgnoreCase)
                || !int.TryParse(request.QueryString["tabid"], out tabId))
                return;
            var settings = HostDb.Query("SELECT SettingName, SettingValue FROM TabSettings WHERE TabID = @0", tabId)
                .ToDictionary(r => (string)r["SettingName"], r => Convert.ToString(r["SettingValue"]), StringComparer.OrdinalIgnoreCase);
            string name, duration, max, include;
            OutputCachingProvider provider = settings.TryGetValue("CacheProvider", out name) ? GetProvider(name) : null;
            if (provider == null || !settings.TryGetValue("CacheDuration", out duration) || Convert.ToInt32(duration) <= 0)
                return;
            int maxVaryByCount = settings.TryGetValue("MaxVaryByCount", out max) ? Convert.ToInt32(max) : 250;
            var included = settings.TryGetValue("CacheIncludeVaryBy", out include)
                ? include.Split(',').Select(s => s.Trim()).Where(s => s != "").ToList() : new List<string>();

            var varyBy = new SortedDictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (string key in request.QueryString.AllKeys)
                if (key != null && (included.Count == 0 || included.Contains(key, StringComparer.OrdinalIgnoreCase)))
                    varyBy[key] = request.QueryString[key];
            string cacheKey = provider.GenerateCacheKey(tabId, varyBy);
            if (provider.StreamOutput(tabId, cacheKey, app.Context))
            {
                app.CompleteRequest();
                return;
            }
            OutputCacheResponseFilter filter = provider.GetResponseFilter(tabId, maxVaryByCount, app.Response.Filter, cacheKey, TimeSpan.FromSeconds(Convert.ToInt32(duration)));
            app.Response.Filter = filter;
            app.Context.Items["OutputCacheFilter"] = filter;
            app.Context.Items["OutputCacheTabId"] = tabId;
        }

        /// <summary>The page has gone through the filter once flushed; only a page served whole is stored.</summary>
        private static void OnEndRequest(object sender, EventArgs e)
        {
            var app = (HttpApplication)sender;
            var filter = app.Context.Items["OutputCacheFilter"] as OutputCacheResponseFilter;
            if (filter == null || app.Response.StatusCode != 200)
                return;
            app.Response.Flush();
            filter.StopFiltering((int)app.Context.Items["OutputCacheTabId"], false);
        }

        private static readonly Dictionary<string, OutputCachingProvider> providers = new Dictionary<string, OutputCachingProvider>();

        /// <summary>The provider whose class has this name, from the site's assemblies; null when none.</summary>
        public static OutputCachingProvider GetProvider(string name)
        {
            lock (providers)
            {
                OutputCachingProvider provider;
                if (!providers.TryGetValue(name, out provider))
                {
                    Type type = DotNetNuke.Framework.Reflection.SiteTypes()
                        .FirstOrDefault(t => t.Name == name && typeof(OutputCachingProvider).IsAssignableFrom(t) && !t.IsAbstract);
                    providers[name] = provider = type == null ? null : (OutputCachingProvider)Activator.CreateInstance(type);
                }
                return provider;
            }
        }
    }
}
