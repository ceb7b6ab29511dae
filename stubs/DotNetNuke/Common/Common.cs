// Stand-in for DNN: DotNetNuke.Common (Globals) and DotNetNuke.Common.Utilities, only the members the
// modules call. URLs are those the stand-in host serves: /Default.aspx?tabid=N&ctl=Key&mid=M&name=value.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Web;
using System.Web.Caching;
using System.Web.Hosting;
using System.Web.Script.Serialization;
using System.Xml;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;
using Microsoft.VisualBasic.CompilerServices;

namespace DotNetNuke.Common
{
    [StandardModule]
    public sealed partial class Globals
    {
        public static string ApplicationPath
        {
            get { return (HostingEnvironment.ApplicationVirtualPath ?? "/").TrimEnd('/'); }
        }

        public static string ApplicationMapPath
        {
            get { return (HostingEnvironment.ApplicationPhysicalPath ?? AppDomain.CurrentDomain.BaseDirectory).TrimEnd('/', '\\'); }
        }

        public static string ResolveUrl(string url)
        {
            return url != null && url.StartsWith("~") ? ApplicationPath + url.Substring(1) : url;
        }

        /// <summary>Edit mode is on for a signed-in super user or administrator.</summary>
        public static bool IsEditMode()
        {
            // Here edit mode follows the user's roles alone; in DNN it also requires the user to
            // have switched the page into Edit mode.
            UserInfo user = UserController.GetCurrentUserInfo();
            return user.IsSuperUser || user.Roles.Contains("Administrators");
        }

        public static string NavigateURL() { return NavigateURL(CurrentTabId(), null, ""); }
        public static string NavigateURL(int tabID) { return NavigateURL(tabID, null, ""); }
        public static string NavigateURL(string controlKey, params string[] additionalParameters)
        {
            return NavigateURL(CurrentTabId(), null, controlKey, additionalParameters);
        }
        public static string NavigateURL(int tabID, PortalSettings settings, string controlKey, params string[] additionalParameters)
        {
            return NavigateURL(tabID, false, settings, controlKey, "", "", additionalParameters);
        }

        /// <summary>The page name has no place in the host's URLs and is not used.</summary>
        public static string NavigateURL(int tabID, bool isSuperTab, PortalSettings settings, string controlKey, string language, string pageName, params string[] additionalParameters)
        {
            // isSuperTab and language are ignored as well, unlike DNN, which can add the language
            // to the link.
            string url = ApplicationPath + "/Default.aspx?tabid=" + tabID;
            if (!string.IsNullOrEmpty(controlKey)) url += "&ctl=" + controlKey;
            foreach (string p in additionalParameters ?? new string[0])
                if (!string.IsNullOrEmpty(p) && p.Trim('&') != "") url += "&" + p.TrimStart('&');
            // DNN's URL rewriter, outbound: a registered URL provider may give the link its own path.
            string friendly = string.IsNullOrEmpty(controlKey) ? DotNetNuke.HttpModules.UrlRewriteModule.FriendlyUrl(tabID, additionalParameters) : null;
            if (friendly != null) url = ApplicationPath + friendly;
            // Absolute, as in DNN (callers take new Uri(...).PathAndQuery).
            HttpContext ctx = HttpContext.Current;
            if (ctx != null) return ctx.Request.Url.GetLeftPart(UriPartial.Authority) + url;
            PortalAliasInfo alias = (settings ?? PortalSettings.Current).PortalAlias;
            return alias != null ? "http://" + alias.HTTPAlias + url : url;
        }

        /// <summary>The node named contentType in the given XML.</summary>
        public static XmlNode GetContent(string content, string contentType)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(content);
            return string.IsNullOrEmpty(contentType) ? doc.DocumentElement : doc.SelectSingleNode(contentType);
        }

        private static int CurrentTabId()
        {
            PortalSettings ps = PortalSettings.Current;
            return ps.ActiveTab != null ? ps.ActiveTab.TabID : -1;
        }
    }
}

namespace DotNetNuke.Common.Utilities
{
    /// <summary>DNN's cache, over the ASP.NET runtime cache.</summary>
    public partial class DataCache
    {
        private static Cache Cache { get { return HttpRuntime.Cache; } }

        public static object GetCache(string cacheKey) { return Cache[cacheKey]; }
        public static T GetCache<T>(string cacheKey) { return (T)(Cache[cacheKey] ?? default(T)); }

        public static void SetCache(string cacheKey, object value)
        {
            SetCache(cacheKey, value, Cache.NoAbsoluteExpiration);
        }
        public static void SetCache(string cacheKey, object value, DateTime absoluteExpiration)
        {
            if (value == null) { Cache.Remove(cacheKey); return; }
            Cache.Insert(cacheKey, value, null, absoluteExpiration, Cache.NoSlidingExpiration);
        }
        public static void SetCache(string cacheKey, object value, TimeSpan slidingExpiration)
        {
            if (value == null) { Cache.Remove(cacheKey); return; }
            Cache.Insert(cacheKey, value, null, Cache.NoAbsoluteExpiration, slidingExpiration);
        }

        public static void RemoveCache(string cacheKey) { Cache.Remove(cacheKey); }

        /// <summary>Removes every entry whose key starts with the prefix.</summary>
        public static void ClearCache(string cachePrefix)
        {
            List<string> keys = new List<string>();
            foreach (DictionaryEntry e in Cache)
                if (((string)e.Key).StartsWith(cachePrefix)) keys.Add((string)e.Key);
            foreach (string k in keys) Cache.Remove(k);
        }
    }

    public partial class Null
    {
        public static int NullInteger { get { return -1; } }
        public static string NullString { get { return ""; } }
        public static bool NullBoolean { get { return false; } }
        public static DateTime NullDate { get { return DateTime.MinValue; } }

        public static bool IsNull(object value)
        {
            if (value == null || value == DBNull.Value) return true;
            if (value is int) return (int)value == NullInteger;
            if (value is string) return (string)value == NullString;
            if (value is DateTime) return (DateTime)value == NullDate;
            // Any other type, such as decimal, double or Guid, is never null here, while DNN also
            // compares those against their own Null values.
            return false;
        }
    }

    public partial class Config
    {
        public static string GetSetting(string setting) { return ConfigurationManager.AppSettings[setting]; }
    }

    public partial class XmlUtils
    {
        public static string XMLEncode(string value) { return System.Security.SecurityElement.Escape(value ?? ""); }
    }

    public partial class Json
    {
        public static T Deserialize<T>(string json) { return new JavaScriptSerializer().Deserialize<T>(json); }
    }

    public partial class HtmlUtils
    {
        public static string Shorten(string txt, int length, string suffix)
        {
            return txt != null && txt.Length > length ? txt.Substring(0, length) + suffix : txt;
        }
    }
}

namespace DotNetNuke.Common.Lists
{
    /// <summary>Only imported by the modules; nothing in it is used.</summary>
    public partial class StandInNamespace { }
}
