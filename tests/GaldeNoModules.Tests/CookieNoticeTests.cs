using System;
using System.IO;
using System.Net;
using System.Threading;
using DotNetNuke.Host;
using Xunit;

namespace GaldeNoModules.Tests
{
    /// <summary>
    /// psCookieCompliancy on the page "Cookies". The licence stand-in refuses, so the notice is drawn by a
    /// control of the module (key NoticeTest) that calls Shared.SetMessage as the view does once licensed.
    /// </summary>
    public class CookieNoticeTests
    {
        const string NoticeControl = "<%@ Control Language=\"C#\" Inherits=\"DotNetNuke.Entities.Modules.PortalModuleBase\" %>\n" +
            "<script runat=\"server\">protected void Page_Load(object sender, EventArgs e) { GaldeNo.Modules.psCookieCompliancy.Components.Shared.SetMessage(" +
            "Page, Request, \"/DesktopModules/psCookieCompliancy/\", ModuleId, PortalId, TabId); }</script>\n";
        readonly int tabId, moduleId;

        public CookieNoticeTests()
        {
            var row = HostDb.Query("SELECT tm.TabID, m.ModuleID, m.ModuleDefID FROM TabModules tm JOIN Tabs t ON t.TabID = tm.TabID " +
                                   "JOIN Modules m ON m.ModuleID = tm.ModuleID WHERE t.TabName = 'Cookies'")[0];
            tabId = Convert.ToInt32(row["TabID"]);
            moduleId = Convert.ToInt32(row["ModuleID"]);
            string file = Path.Combine(Site.SiteDir, "Portals/0/CookieNoticeTest.ascx");
            if (!File.Exists(file) || File.ReadAllText(file) != NoticeControl) File.WriteAllText(file, NoticeControl);
            if (Convert.ToInt32(HostDb.Scalar("SELECT COUNT(*) FROM ModuleControls WHERE ControlKey = 'NoticeTest'")) == 0)
                HostDb.Execute("INSERT INTO ModuleControls (ModuleDefID, ControlKey, ControlSrc) VALUES (@0, 'NoticeTest', 'Portals/0/CookieNoticeTest.ascx')", row["ModuleDefID"]);
            HostDb.Execute("DELETE FROM ModuleSettings WHERE ModuleID = @0", moduleId);
        }

        void Set(string name, string value)
        {
            HostDb.Execute("INSERT INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@0, @1, @2)", moduleId, name + "-en-US", value);
        }

        string Notice(Site site = null)
        {
            return (site ?? new Site()).Get("/Default.aspx?tabid=" + tabId + "&mid=" + moduleId + "&ctl=NoticeTest");
        }

        [Fact]
        public void NoticeCarriesTheModuleSettingsAndTheResourceFallbacks()
        {
            Set("TextMessage1", "We use cookies.");
            Set("BannerColour", "123456");
            Set("TextColour", "#00ff00");
            Set("ContinueBtnText", "Fine");
            Set("ShowPolicyBtn", "true");
            Set("PolicyURL", "https://example.org/privacy");
            Set("NoticeDirection", "2");
            Set("CookieType", "2");
            string html = Notice();
            Assert.Contains("<div id=\"psCookieSliderConBot\" class=\"psCookieNotice\"><div id=\"psCookieSlider\"><span>We use cookies.</span>", html);
            Assert.Contains("#psCookieSliderConBot{background:#123456;}#psCookieSlider span{color:#00ff00;}#psCookieSlider a{color:#ffcc00;}", html);
            Assert.Contains("<a href=\"https://example.org/privacy\">Privacy policy</a>", html);
            Assert.Contains("onclick=\"return psConfirmCookies(this, 2);\">Fine</a>", html);
            Assert.Contains("showCookieNotice();},1000);", html);
            Assert.Contains("/DesktopModules/psCookieCompliancy/js/psCookieCompliancyCode.js", html);
        }

        [Fact]
        public void NoticeAppearsInTheBrowserAndContinueSetsTheCookieAndHidesIt()
        {
            string url = Site.Root + "/Default.aspx?tabid=" + tabId + "&mid=" + moduleId + "&ctl=NoticeTest";
            // Direction 2 slides the notice in at the foot of the page; 5 shows it as a modal over the page.
            foreach (var direction in new[] { "2", "5" })
            {
                HostDb.Execute("DELETE FROM ModuleSettings WHERE ModuleID = @0", moduleId);
                Set("NoticeDirection", direction);
                using (var browser = new Browser())
                {
                    browser.Open(url);
                    for (int i = 0; i < 20 && browser.Eval("jQuery('.psCookieNotice').is(':visible')") != "true"; i++) Thread.Sleep(250);
                    Assert.Equal("true", browser.Eval("jQuery('.psCookieNotice').is(':visible')"));
                    Assert.Equal(direction == "5" ? "1" : "0", browser.Eval("jQuery('.simplemodal-overlay:visible').length"));
                    browser.Eval("jQuery('.psCookieNotice a[onclick*=psConfirmCookies]')[0].click()");
                    Assert.Equal("0", browser.Eval("jQuery('.psCookieNotice:visible, .simplemodal-overlay').length"));
                    Assert.Contains("psConfirmCookies=true", browser.Eval("document.cookie"));
                    browser.Open(url);
                    Assert.Equal("false", browser.Eval("document.querySelector('.psCookieNotice') !== null"));
                }
            }
        }

        [Fact]
        public void EachDirectionPlacesItsOwnContainer()
        {
            string[] shows = { "", "jQuery('#psCookieSliderConTopInner').appendTo('#psCookieSliderConTop')", "jQuery('#psCookieSliderConBot').slideDown",
                "jQuery('#psCookieSliderConBotRight').fadeIn", "jQuery('#psCookieSliderConBotLeft').fadeIn", "jQuery('#psCookieSliderConModal').modal({escClose:false})" };
            for (int direction = 1; direction <= 5; direction++)
            {
                HostDb.Execute("DELETE FROM ModuleSettings WHERE ModuleID = @0", moduleId);
                Set("NoticeDirection", direction.ToString());
                string html = Notice();
                Assert.Contains(shows[direction], html);
                Assert.Contains("<span></span> <a href=\"#\" onclick=\"return psConfirmCookies(this, 1);\">Continue</a>", html);
                Assert.Equal(direction == 1, html.Contains("<div id=\"psCookieSliderConTop\"></div>"));
                Assert.Equal(direction == 5, html.Contains("js/jquery.simplemodal.1.4.3.min.js"));
            }
        }

        [Fact]
        public void VisitorWhoConfirmedGetsNoNotice()
        {
            Set("TextMessage1", "We use cookies.");
            var site = new Site();
            site.Cookies.Add(new Cookie("psConfirmCookies", "true", "/", new Uri(Site.Root).Host));
            string html = Notice(site);
            Assert.Contains("<h2>", html);
            Assert.DoesNotContain("psCookieSlider", html);
        }

        [Fact]
        public void PortalTemplateOpeningWithThePrivacyBlockLosesIt()
        {
            string folder = Path.Combine(Site.SiteDir, "Portals/0/psCookieCompliancy/templates");
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "template6.htm"), "[PRIVACY]<a href=\"[PRIVACYURL]\">[PRIVACYBUTTON]</a>[/PRIVACY]<div id=\"psOwnNotice\">[COOKIEMESSAGE]</div>");
            File.WriteAllText(Path.Combine(folder, "template6.js"), "function showCookieNotice(){jQuery('#psOwnNotice').show();}");
            Set("TemplateLocation", "portal");
            Set("NoticeDirection", "6");
            Set("TextMessage1", "Our own notice.");
            string html = Notice();
            Assert.Contains("psCookieCompliancy/templates/template.css", html);
            Assert.Contains("jQuery('#psOwnNotice').show();", html);
            Assert.Contains("<div id=\"psOwnNotice\">Our own notice.</div>", html);
            Assert.DoesNotContain("PRIVACY", html);
        }

        [Fact]
        public void AnotherModuleWithPortalTemplatesGetsItsOwnTemplateNotTheCachedOne()
        {
            string folder = Path.Combine(Site.SiteDir, "Portals/0/psCookieCompliancy/templates");
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "template2.htm"), "<div id=\"psCookieSliderConBot\" class=\"psCookieNotice\">Portal notice: [COOKIEMESSAGE]</div>");
            File.WriteAllText(Path.Combine(folder, "template2.js"), "function showCookieNotice(){jQuery('#psCookieSliderConBot').show();}");
            Set("NoticeDirection", "2");
            Assert.Contains("<div id=\"psCookieSlider\">", Notice());
            long other = HostDb.Execute("INSERT INTO Modules (PortalID, ModuleDefID) SELECT PortalID, ModuleDefID FROM Modules WHERE ModuleID = @0", moduleId);
            HostDb.Execute("INSERT INTO TabModules (TabID, ModuleID, ModuleTitle) VALUES (@0, @1, 'Portal notice')", tabId, other);
            try
            {
                foreach (var kv in new[] { "TemplateLocation=portal", "NoticeDirection=2", "TextMessage1=Ours." })
                    HostDb.Execute("INSERT INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@0, @1, @2)", other, kv.Split('=')[0] + "-en-US", kv.Split('=')[1]);
                string html = new Site().Get("/Default.aspx?tabid=" + tabId + "&mid=" + other + "&ctl=NoticeTest");
                Assert.Contains("Portal notice: Ours.", html);
                Assert.Contains("jQuery('#psCookieSliderConBot').show();", html);
            }
            finally
            {
                HostDb.Execute("DELETE FROM TabModules WHERE ModuleID = @0", other);
                HostDb.Execute("DELETE FROM ModuleSettings WHERE ModuleID = @0", other);
                HostDb.Execute("DELETE FROM Modules WHERE ModuleID = @0", other);
            }
        }

        [Fact]
        public void PageWithTheModuleShowsTheLicenceMessage()
        {
            Set("TextMessage1", "We use cookies.");
            string html = new Site().Get("/Default.aspx?tabid=" + tabId);
            Assert.Contains("This module has not been licensed", html);
            Assert.DoesNotContain("psCookieSlider", html);
        }
    }
}
