using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using DotNetNuke.Host;
using GaldeNo.Modules.psPageCache.Components;
using Xunit;

namespace GaldeNoModules.Tests
{
    /// <summary>
    /// psPageCache's MemoryCacheProvider on a page of its own whose tab settings name it. The page shows
    /// the tab's title, which each test changes in the database to tell a stored page from a new render.
    /// </summary>
    public class PageCacheTests : IDisposable
    {
        readonly int tabId;

        public PageCacheTests()
        {
            tabId = (int)HostDb.Execute("INSERT INTO Tabs (PortalID, TabName, Title) VALUES (0, 'Cached', 'v1')");
            HostDb.Execute("INSERT INTO TabSettings (TabID, SettingName, SettingValue) VALUES (@0, 'CacheProvider', 'MemoryCacheProvider'), " +
                           "(@0, 'CacheDuration', '60'), (@0, 'MaxVaryByCount', '2')", tabId);
        }

        public void Dispose()
        {
            HostDb.Execute("DELETE FROM TabSettings WHERE TabID = @0", tabId);
            HostDb.Execute("DELETE FROM Tabs WHERE TabID = @0", tabId);
        }

        string Title(string query, Site site = null)
        {
            string html = (site ?? new Site()).Get("/Default.aspx?tabid=" + tabId + query);
            return Regex.Match(html, "<title>\\s*(.*?)\\s*</title>").Groups[1].Value;
        }

        void Retitle(string title)
        {
            HostDb.Execute("UPDATE Tabs SET Title = @0 WHERE TabID = @1", title, tabId);
        }

        [Fact]
        public void SecondAnonymousRequestIsServedFromTheCache()
        {
            Assert.Equal("v1", Title("&q=a"));
            Retitle("v2");
            Assert.Equal("v1", Title("&q=a"));
        }

        [Fact]
        public void PastMaxVaryByCountNothingMoreIsStored()
        {
            Title("&q=a");
            Title("&q=b");
            Assert.Equal("v1", Title("&q=c"));
            Retitle("v2");
            Assert.Equal("v2", Title("&q=c"));
        }

        [Fact]
        public void PageIsRenderedAgainAfterTheDuration()
        {
            HostDb.Execute("UPDATE TabSettings SET SettingValue = '2' WHERE TabID = @0 AND SettingName = 'CacheDuration'", tabId);
            Title("&q=a");
            Retitle("v2");
            Thread.Sleep(3000);
            Assert.Equal("v2", Title("&q=a"));
        }

        [Fact]
        public void SignedInRequestIsNeverCached()
        {
            Title("&q=a");
            var user = new Site().SignIn("user", "user123");
            Retitle("v2");
            Assert.Equal("v2", Title("&q=a", user));
            Retitle("v3");
            Assert.Equal("v3", Title("&q=a", user));
        }

        [Fact]
        public void PurgeEmptiesOnlyThatPortal()
        {
            int otherTab = (int)HostDb.Execute("INSERT INTO Tabs (PortalID, TabName) VALUES (1, 'Other portal')");
            try
            {
                var provider = new MemoryCacheProvider();
                foreach (int tab in new[] { tabId, otherTab })
                {
                    string key = provider.GenerateCacheKey(tab, new SortedDictionary<string, string> { { "tabid", tab.ToString() } });
                    var filter = provider.GetResponseFilter(tab, 2, new MemoryStream(), key, TimeSpan.FromMinutes(1));
                    byte[] page = Encoding.UTF8.GetBytes("<html>" + tab + "</html>");
                    filter.Write(page, 0, page.Length);
                    filter.StopFiltering(tab, false);
                }
                provider.PurgeCache(0);
                Assert.Empty(MemoryCacheProvider.GetCacheKeys(tabId));
                Assert.Single(MemoryCacheProvider.GetCacheKeys(otherTab));
                provider.Remove(otherTab);
                Assert.Empty(MemoryCacheProvider.GetCacheKeys(otherTab));
            }
            finally
            {
                HostDb.Execute("DELETE FROM Tabs WHERE TabID = @0", otherTab);
            }
        }

        [Fact]
        public void UpgradeHookLeavesOneAdminPageWithTheModule()
        {
            var pages = HostDb.Query("SELECT p.TabID FROM Tabs p JOIN Tabs a ON a.TabID = p.ParentId WHERE p.TabName = 'psPageCache Admin' AND a.TabName = 'Admin'");
            Assert.Single(pages);
            Assert.Equal(1L, Convert.ToInt64(HostDb.Scalar("SELECT COUNT(*) FROM TabModules tm JOIN Modules m ON m.ModuleID = tm.ModuleID " +
                "JOIN ModuleDefinitions d ON d.ModuleDefID = m.ModuleDefID WHERE tm.TabID = @0 AND d.FriendlyName = 'psPageCache'", pages[0]["TabID"])));
            // Administrators are granted the page's view permission.
            Assert.True(Convert.ToBoolean(HostDb.Scalar("SELECT p.AllowAccess FROM TabPermission p JOIN Roles r ON r.RoleID = p.RoleID " +
                "WHERE p.TabID = @0 AND p.PermissionID = 3 AND r.RoleName = 'Administrators'", pages[0]["TabID"])));
        }

        [Fact]
        public void SettingsShowTheStoredKeyAndTheLicenceRefusal()
        {
            var module = HostDb.Query("SELECT tm.TabID, tm.ModuleID FROM TabModules tm JOIN Tabs t ON t.TabID = tm.TabID WHERE t.TabName = 'psPageCache Admin'")[0];
            HostDb.Execute("REPLACE INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@0, 'Serial', 'S-1'), (@0, 'Key', 'K-1')", module["ModuleID"]);
            string html = new Site().SignIn("admin", "admin123").Get("/Default.aspx?tabid=" + module["TabID"] + "&mid=" + module["ModuleID"] + "&ctl=Settings");
            Assert.Contains("License status: NotLicensed", html);
            Assert.Matches("<input[^>]*value=\"S-1\"[^>]*txtSerial", html);
            Assert.Matches("<input[^>]*value=\"K-1\"[^>]*txtKey", html);
        }
    }
}
