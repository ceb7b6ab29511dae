/*
 * Checks ContentPro's hooks into the host: the DragAndDropAPI Web API actions and their access
 * rules, sitemap entries and friendly item URLs, search documents, the install step that creates
 * the templates folder, and export/import between modules. All tests share one ContentProData
 * fixture, which xUnit builds once for the class; it holds a field set with items Alpha to Delta,
 * two fields and some categories. Send calls the API as a given user. ModuleWithView adds extra
 * modules whose views point at the fixture's set.
 */
using System;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Host;
using galdeno.Modules.ContentPro.Components;
using Xunit;

namespace GaldeNoModules.Tests
{
    /// <summary>ContentPro's host hooks: Web API, friendly URLs, sitemap, search, install, export/import.</summary>
    public class ContentProHooksTests : IClassFixture<ContentProData>
    {
        /// <summary>
        /// Route prefix of the module's API; Send appends the action name.
        /// </summary>
        const string Api = "/DesktopModules/ContentPro/API/DragAndDropAPI/";
        readonly ContentProData d;
        readonly ContentController content = new ContentController();

        public ContentProHooksTests(ContentProData data) { d = data; }

        /// <summary>
        /// Signs in with the password user + "123" unless user is null, reuses that session's
        /// cookies, and sends the module and tab IDs as headers. With no ids it sends a GET;
        /// otherwise it POSTs the ids as a JSON array such as [5,3,4].
        /// </summary>
        static HttpResponseMessage Send(string user, string action, params int[] ids)
        {
            var site = new Site();
            if (user != null) site.SignIn(user, user + "123");
            var client = new HttpClient(new HttpClientHandler { CookieContainer = site.Cookies });
            client.DefaultRequestHeaders.Add("ModuleId", "1");
            client.DefaultRequestHeaders.Add("TabId", "1");
            return ids.Length == 0 ? client.GetAsync(Site.Root + Api + action).Result
                : client.PostAsync(Site.Root + Api + action, new StringContent("[" + string.Join(",", ids) + "]", Encoding.UTF8, "application/json")).Result;
        }

        /// <summary>A ContentPro module of the portal (on no page) with a list view of the items' field set.</summary>
        int ModuleWithView(int portalId, bool sitemap)
        {
            // TabID -1 places the module on no page. The view lists the fixture's set and can opt
            // into the sitemap.
            int id = new ModuleController().AddModule(new ModuleInfo { PortalID = portalId, ModuleDefID = 1, TabID = -1 });
            new ViewController().CreateView(new Views { ModuleID = id, TabID = "1", ListFieldSetID = d.Set.FieldSetID, Sitemap = sitemap, CreatedDT = DateTime.Now, LastModifiedDT = DateTime.Now });
            return id;
        }

        [Fact]
        public void PostedOrderReordersTheItemsAsListedForTheModulesEditors()
        {
            // An ID of 40000 plus the set ID is given to an item with FieldSetID 0; REPLACE INTO
            // writes that row whether or not it already exists.
            int big = 40000 + d.Set.FieldSetID;
            HostDb.Execute("REPLACE INTO ContentPro_Content (ContentID, CreatedDT, LastModifiedDT, FieldSetID) VALUES (@0, NOW(), NOW(), 0)", big);
            // A plain user is refused, and the order stays Bravo, Charlie, Alpha.
            Assert.Equal(HttpStatusCode.Unauthorized, Send("user", "SaveOrderArt", d.Charlie.ContentID, d.Alpha.ContentID, d.Bravo.ContentID).StatusCode);
            Assert.Equal("Bravo,Charlie,Alpha", string.Join(",", content.GetArticlesActive(d.Set.FieldSetID).Select(c => c.Title)));
            // The admin's order starts with the item outside the set, yet the set's items still
            // take the posted relative order Charlie, Alpha, Bravo.
            Assert.True(Send("admin", "SaveOrderArt", big, d.Charlie.ContentID, d.Alpha.ContentID, d.Bravo.ContentID).IsSuccessStatusCode);
            Assert.Equal("Charlie,Alpha,Bravo", string.Join(",", content.GetArticlesActive(d.Set.FieldSetID).Select(c => c.Title)));
            content.DeleteArticles(big);
            // MySQL raises an AUTO_INCREMENT set below the largest key to that key plus one, so
            // once the high row is gone, new items continue from the real maximum.
            HostDb.Execute("ALTER TABLE ContentPro_Content AUTO_INCREMENT = 1");
        }

        [Fact]
        public void FieldOrderIsSavedForTheHostOnly()
        {
            // Both fields start at Sort 0 and the refused call leaves them there. The admin's post
            // gives Number, second in the list, Sort 1.
            Assert.Equal(HttpStatusCode.Unauthorized, Send("user", "SaveOrder", d.Text.FieldID, d.Number.FieldID).StatusCode);
            Assert.Equal(0, new FieldsController().GetFieldsd(d.Text.FieldID).Sort + new FieldsController().GetFieldsd(d.Number.FieldID).Sort);
            Send("admin", "SaveOrder", d.Text.FieldID, d.Number.FieldID);
            Assert.Equal(1, new FieldsController().GetFieldsd(d.Number.FieldID).Sort);
        }

        [Fact]
        public void GetTreeGivesSignedInUsersThePublicCategories()
        {
            // Anonymous calls get 401. A signed-in user gets JSON containing the public child
            // category's name in quotes and nothing of the hidden one.
            Assert.Equal(HttpStatusCode.Unauthorized, Send(null, "GetTree").StatusCode);
            var json = Send("user", "GetTree").Content.ReadAsStringAsync().Result;
            Assert.Contains("\"" + d.Child.CatName + "\"", json);
            Assert.DoesNotContain(d.Hidden.CatName, json);
        }

        [Fact]
        public void SitemapListsEachItemsFriendlyUrlOfThePortalWhichOpensThatItem()
        {
            // Views with the sitemap turned on in portals 0 and 1.
            ModuleWithView(0, true);
            ModuleWithView(1, true);
            var xml = new Site().Get("/Sitemap.aspx");
            foreach (var item in new[] { d.Alpha, d.Bravo, d.Charlie })
                Assert.Equal(content.GetArticlesByUrl(item.Url).Count(), xml.Split(new[] { "<loc>" + Site.Root + "/Home/" + item.Url + "</loc>" }, StringSplitOptions.None).Length - 1);
            Assert.DoesNotContain(d.Delta.Url, xml);
            var site = new Site().SignIn("admin", "admin123");
            // /Home/<url> with the edit control opens that item's editor, and /Home/id/<id>
            // redirects to the friendly URL.
            Assert.Contains("value=\"Bravo\"", site.Get("/Home/" + d.Bravo.Url + "?mid=1&ctl=AddContent"));
            site.Get("/Home/id/" + d.Bravo.ContentID);
            Assert.Equal(Site.Root + "/Home/" + d.Bravo.Url, site.Url);
        }

        [Fact]
        public void SearchDocumentsAreTheItemsChangedSinceTheDate()
        {
            var module = new ModuleController().GetModule(ModuleWithView(0, false));
            // The expected documents are Bravo and Charlie, whose UniqueKey is the item ID as
            // text, sorted as numbers for the comparison.
            var docs = new FeatureController().GetModifiedSearchDocuments(module, new DateTime(2021, 3, 15));
            Assert.Equal(new[] { d.Bravo.ContentID, d.Charlie.ContentID }.Select(i => i.ToString()), docs.Select(s => s.UniqueKey).OrderBy(k => int.Parse(k)));
        }

        [Fact]
        public void InstallStepMakesTheTemplatesFolder()
        {
            // Makes sure the test server's host and port are an alias of portal 0. It then deletes
            // the folder row and clears the module's version so the next request runs the install
            // step again.
            string alias = new Uri(Site.Root).Authority;
            if (HostDb.Scalar("SELECT 1 FROM PortalAlias WHERE HTTPAlias = @0", alias) == null)
                HostDb.Execute("INSERT INTO PortalAlias (PortalID, HTTPAlias) VALUES (0, @0)", alias);
            HostDb.Execute("DELETE FROM Folders WHERE FolderPath = 'ContentProTemplates/'");
            HostDb.Execute("UPDATE DesktopModules SET Version = '' WHERE ModuleName = 'ContentPro'");
            new Site().Get("/Default.aspx");
            Assert.NotNull(HostDb.Scalar("SELECT 1 FROM Folders WHERE PortalID = 0 AND FolderPath = 'ContentProTemplates/'"));
        }

        [Fact]
        public void ExportOfOneModuleImportedIntoAnotherGivesTheSameItems()
        {
            var feature = new FeatureController();
            int second = ModuleWithView(0, false);
            // Exports module 1 and imports the result into a fresh module. Items are compared by
            // title, URL, XML, set, active flag, sort and dates, and Delta must be among them.
            feature.ImportModule(second, feature.ExportModule(1), "01.00.00", 1);
            Func<int, string[]> items = m => content.GetArticlesForModule(m)
                .Select(c => string.Join("|", c.Title, c.Url, c.ContentXML, c.FieldSetID, c.Active, c.Sort, c.StartDT, c.EndDT)).ToArray();
            Assert.Equal(items(1), items(second));
            Assert.Contains(items(second), i => i.StartsWith("Delta|"));
        }
    }
}
