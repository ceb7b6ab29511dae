// Stand-in for DNN: DotNetNuke.Entities.Content, .Taxonomy, .Host and .Urls, only what the modules call.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Hosting;
using System.Xml;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Tabs;

namespace DotNetNuke.Entities.Content
{
    public partial class ContentItem
    {
        public int ModuleID { get; set; }
        public string Content { get; set; }
    }
}

namespace DotNetNuke.Entities.Content.Common
{
    /// <summary>Only imported by the modules; nothing in it is used.</summary>
    public partial class StandInNamespace { }
}

namespace DotNetNuke.Entities.Content.Taxonomy
{
    public partial class Term
    {
        public string Name { get; set; }
        public List<Term> ChildTerms { get; set; }
    }
}

namespace DotNetNuke.Entities.Host
{
    public partial class Host
    {
        /// <summary>Pages are Default.aspx?tabid= addresses (only the URL providers' item paths are rewritten).</summary>
        public static bool UseFriendlyUrls { get { return false; } }
    }
}

namespace DotNetNuke.Entities.Urls
{
    public partial class FriendlyUrlOptions
    {
        public string PunctuationReplacement { get; set; }
        public FriendlyUrlOptions Clone() { return (FriendlyUrlOptions)MemberwiseClone(); }
    }

    public partial class ExtensionUrlProviderInfo
    {
        public ExtensionUrlProviderInfo() { Settings = new Dictionary<string, string>(); }
        public Dictionary<string, string> Settings { get; private set; }
    }

    public abstract partial class ExtensionUrlProvider
    {
        public ExtensionUrlProviderInfo ProviderConfig { get; set; }

        public abstract bool AlwaysUsesDnnPagePath(int portalId);
        public virtual bool AlwaysCallForRewrite(int portalId) { return false; }
        public abstract string ChangeFriendlyUrl(TabInfo tab, string friendlyUrlPath, FriendlyUrlOptions options, string cultureCode,
            ref string endingPageName, out bool useDnnPagePath, ref List<string> messages);
        public abstract string TransformFriendlyUrlToQueryString(string[] urlParms, int tabId, int portalId, FriendlyUrlOptions options,
            string cultureCode, PortalAliasInfo portalAlias, ref List<string> messages, out int status, out string location);
        public abstract bool CheckForRedirect(int tabId, int portalid, string httpAlias, Uri requestUri, NameValueCollection queryStringCol,
            FriendlyUrlOptions options, out string redirectLocation, ref List<string> messages);
        public abstract Dictionary<string, string> GetProviderPortalSettings();

        public string EnsureLeadingChar(string leading, string text)
        {
            return text != null && !text.StartsWith(leading) ? leading + text : text;
        }

        public string EnsureNotLeadingChar(string leading, string text)
        {
            return text != null && text.StartsWith(leading) ? text.Substring(leading.Length) : text;
        }

        /// <summary>Name/value pairs from the segments after skipUpToIndex: "&amp;a=b&amp;c=d".</summary>
        protected string CreateQueryStringFromParameters(string[] urlParms, int skipUpToIndex)
        {
            StringBuilder qs = new StringBuilder();
            for (int i = skipUpToIndex + 1; i < urlParms.Length; i += 2)
                qs.Append("&" + urlParms[i] + "=" + (i + 1 < urlParms.Length ? urlParms[i + 1] : ""));
            return qs.ToString();
        }

        /// <summary>Each run of characters other than letters and digits becomes the punctuation replacement.</summary>
        protected string CleanNameForUrl(string title, FriendlyUrlOptions options, ref bool replacedUnwantedChars)
        {
            string clean = Regex.Replace(title ?? "", "[^\\p{L}\\p{Nd}]+", options.PunctuationReplacement ?? "-");
            replacedUnwantedChars = clean != title;
            return clean;
        }
    }

    public partial class RewriterUtils
    {
        /// <summary>"~" in the URL stands for the application root.</summary>
        public static string ResolveUrl(string appPath, string url)
        {
            if (url.Length == 0 || url[0] != '~') return url;
            if (url.Length == 1) return appPath;
            return appPath.TrimEnd('/') + "/" + url.Substring(1).TrimStart('/');
        }
    }
}

namespace DotNetNuke.Entities.Urls.Config
{
    public partial class RewriterRule
    {
        public string LookFor { get; set; }
        public string SendTo { get; set; }
    }

    public partial class RewriterRuleCollection : List<RewriterRule> { }

    /// <summary>The rules of ~/SiteUrls.config (RewriterRule elements with LookFor and SendTo), if present.</summary>
    public partial class RewriterConfiguration
    {
        public RewriterRuleCollection Rules { get; private set; }

        public static RewriterConfiguration GetConfig()
        {
            // Reads and parses SiteUrls.config on every call with no caching, and load errors are
            // not caught; DNN's GetConfig caches the rules, with a dependency on the file, and
            // logs a failed load.
            RewriterConfiguration config = new RewriterConfiguration { Rules = new RewriterRuleCollection() };
            string file = HostingEnvironment.MapPath("~/SiteUrls.config");
            if (file == null || !System.IO.File.Exists(file)) return config;
            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            foreach (XmlNode rule in doc.SelectNodes("//RewriterRule"))
                config.Rules.Add(new RewriterRule { LookFor = rule.SelectSingleNode("LookFor").InnerText, SendTo = rule.SelectSingleNode("SendTo").InnerText });
            return config;
        }
    }
}
