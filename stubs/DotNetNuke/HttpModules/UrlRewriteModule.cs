// Stand-in for DNN's URL rewriter. The ExtensionUrlProviders the site's web.config registers
// (<dotnetnuke><extensionUrlProviders>, other attributes are the provider's settings) turn an item link
// into their own path (outbound, called by Globals.NavigateURL: /<page path>/<provider path>); this HTTP
// module turns such a path back into Default.aspx?tabid=… with the provider's query string (inbound),
// or follows the redirect the provider asks for.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Tabs;
using DotNetNuke.Entities.Urls;
using DotNetNuke.Framework.Providers;

namespace DotNetNuke.HttpModules
{
    public partial class UrlRewriteModule : IHttpModule
    {
        private static List<ExtensionUrlProvider> providers;
        private static readonly FriendlyUrlOptions Options = new FriendlyUrlOptions { PunctuationReplacement = "-" };

        private static List<ExtensionUrlProvider> Providers
        {
            get
            {
                return providers ?? (providers = ProviderConfiguration.GetProviders("extensionUrlProviders").Select(p =>
                {
                    var provider = (ExtensionUrlProvider)p.Key;
                    provider.ProviderConfig = new ExtensionUrlProviderInfo();
                    foreach (var s in p.Value) provider.ProviderConfig.Settings[s.Key] = s.Value;
                    return provider;
                }).ToList());
            }
        }

        /// <summary>Outbound: "a=1&amp;b=2" is DNN's path "a/1/b/2"; null when no provider changes it.</summary>
        public static string FriendlyUrl(int tabId, string[] parameters)
        {
            string path = string.Join("/", (parameters ?? new string[0]).SelectMany(p => (p ?? "").Split('&'))
                .Where(p => p.Contains("=")).Select(p => p.Replace('=', '/')));
            TabInfo tab = path == "" || HttpContext.Current == null ? null : new TabController().GetTab(tabId, -1, false);
            if (tab == null) return null;
            foreach (ExtensionUrlProvider provider in Providers)
            {
                string ending = "";
                bool useDnnPagePath;
                List<string> messages = null;
                string changed = provider.ChangeFriendlyUrl(tab, path, Options, "", ref ending, out useDnnPagePath, ref messages);
                if (changed != path) return (useDnnPagePath ? tab.TabPath.Replace("//", "/") : "") + "/" + changed.TrimStart('/');
            }
            return null;
        }

        public void Init(HttpApplication app) { app.BeginRequest += OnBeginRequest; }

        public void Dispose() { }

        /// <summary>Inbound, for a path that is no file, folder or API route: its longest leading part that is a
        /// page's TabPath gives the page, the segments after it go to the providers.</summary>
        private static void OnBeginRequest(object sender, EventArgs e)
        {
            var app = (HttpApplication)sender;
            HttpRequest request = app.Request;
            string path = request.AppRelativeCurrentExecutionFilePath.TrimStart('~');
            if (System.IO.Path.HasExtension(path) || path.StartsWith("/DesktopModules/", StringComparison.OrdinalIgnoreCase)
                || System.IO.Directory.Exists(request.PhysicalPath) || Providers.Count == 0)
                return;
            PortalAliasInfo alias = PortalAliasController.GetPortalAliasInfo(request.Url.Authority);
            int portalId = alias != null ? alias.PortalID : 0, tabId = -1, i;
            string[] segments = path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            for (i = segments.Length; i > 0 && tabId < 0; i--)
                tabId = TabController.GetTabByTabPath(portalId, "//" + string.Join("//", segments.Take(i)), "");
            string[] parms = segments.Skip(tabId < 0 ? 0 : i + 1).ToArray();
            foreach (ExtensionUrlProvider provider in Providers)
            {
                List<string> messages = null;
                string location;
                int status;
                if (provider.CheckForRedirect(tabId, portalId, request.Url.Authority, request.Url, request.QueryString, Options, out location, ref messages))
                {
                    app.Response.RedirectPermanent(location, false);
                    app.CompleteRequest();
                    return;
                }
                if (parms.Length == 0 || (tabId < 0 && !provider.AlwaysCallForRewrite(portalId))) continue;
                string query = provider.TransformFriendlyUrlToQueryString(parms, tabId, portalId, Options, "", alias, ref messages, out status, out location).TrimStart('?', '&');
                if (query == "") continue;
                if (!Regex.IsMatch(query, "(^|&)tabid=", RegexOptions.IgnoreCase)) query = "tabid=" + tabId + "&" + query;
                app.Context.RewritePath("~/Default.aspx", "", query + (request.Url.Query.Length > 1 ? "&" + request.Url.Query.Substring(1) : ""));
                return;
            }
        }
    }
}
