using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;

namespace GaldeNoModules.Tests
{
    /// <summary>A browser-like client of the running host (SITE_URL): cookies kept, WebForms postbacks replayed.</summary>
    public class Site
    {
        public static readonly string Root = Environment.GetEnvironmentVariable("SITE_URL") ?? "http://127.0.0.1:8080";
        /// <summary>The host's site folder (stubs/DnnHost/site), seen from build/bin/&lt;tests&gt;.</summary>
        public static readonly string SiteDir = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(
            new Uri(typeof(Site).Assembly.CodeBase).LocalPath), "../../../stubs/DnnHost/site"));
        readonly HttpClient client;
        public readonly CookieContainer Cookies = new CookieContainer();
        public string Html = "";
        public string Url = "";

        public Site()
        {
            client = new HttpClient(new HttpClientHandler { CookieContainer = Cookies }) { Timeout = TimeSpan.FromMinutes(3) };
        }

        public string Get(string path)
        {
            Url = Root + path;
            var r = client.GetAsync(Url).Result;
            Url = r.RequestMessage.RequestUri.ToString();
            return Html = r.Content.ReadAsStringAsync().Result;
        }

        public Site SignIn(string user, string password)
        {
            Get("/Login.aspx");
            Post(new Dictionary<string, string> { { "txtUsername", user }, { "txtPassword", password }, { "cmdLogin", "Login" } });
            return this;
        }

        /// <summary>Posts the page's form back: its hidden fields and inputs, plus the given values (null drops one).</summary>
        public string Post(Dictionary<string, string> values, string eventTarget = null)
        {
            var form = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(Html, "<input[^>]*>", RegexOptions.IgnoreCase))
            {
                var name = Attr(m.Value, "name");
                if (name == null) continue;
                var type = (Attr(m.Value, "type") ?? "text").ToLowerInvariant();
                if (type == "submit" || type == "button" || type == "image") continue;
                if ((type == "checkbox" || type == "radio") && !m.Value.Contains("checked")) continue;
                form[name] = WebUtility.HtmlDecode(Attr(m.Value, "value") ?? (type == "checkbox" ? "on" : ""));
            }
            // A browser drops the line break that opens a text area's content.
            foreach (Match m in Regex.Matches(Html, "<textarea[^>]*name=\"([^\"]*)\"[^>]*>(.*?)</textarea>", RegexOptions.IgnoreCase | RegexOptions.Singleline))
                form[m.Groups[1].Value] = WebUtility.HtmlDecode(Regex.Replace(m.Groups[2].Value, "^\r?\n", ""));
            if (eventTarget != null) form["__EVENTTARGET"] = eventTarget;
            foreach (var kv in values)
                if (kv.Value == null) form.Remove(kv.Key); else form[kv.Key] = kv.Value;
            var action = Attr(Regex.Match(Html, "<form[^>]*>", RegexOptions.IgnoreCase).Value, "action") ?? Url;
            var target = new Uri(new Uri(Url), WebUtility.HtmlDecode(action));
            client.DefaultRequestHeaders.Referrer = new Uri(Url);
            var r = client.PostAsync(target, new FormUrlEncodedContent(form)).Result;
            Url = r.RequestMessage.RequestUri.ToString();
            return Html = r.Content.ReadAsStringAsync().Result;
        }

        static string Attr(string tag, string name)
        {
            var m = Regex.Match(tag, "\\s" + name + "\\s*=\\s*\"([^\"]*)\"", RegexOptions.IgnoreCase);
            return m.Success ? m.Groups[1].Value : null;
        }
    }
}
