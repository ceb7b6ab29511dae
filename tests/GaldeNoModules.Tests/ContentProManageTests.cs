using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using galdeno.Modules.ContentPro.Components;
using Xunit;
using Version = galdeno.Modules.ContentPro.Components.Version;

namespace GaldeNoModules.Tests
{
    /// <summary>ContentPro's management screens (Versions, ModerateComments, Category, Settings) used through the host
    /// by the administrator, on items and comments made with ContentPro's controllers.</summary>
    public class ContentProManageTests
    {
        static readonly ContentController Content = new ContentController();
        static readonly CommentsController Comments = new CommentsController();
        static readonly FieldSet Set = NewSet(), Other = NewSet();
        static readonly Field Body = new Field { FieldName = "Body", TypeID = 1, FieldSetID = Set.FieldSetID };
        static readonly List<Comments> Thread;

        /// <summary>Eleven comments on an item of Set, and one on an item of Other dated before them.</summary>
        static ContentProManageTests()
        {
            new FieldsController().CreateField(Body);
            var item = Item();
            Thread = Enumerable.Range(1, 11).Select(i => Comment(item, "Note " + i.ToString("00"), i)).ToList();
            Comment(Item(Other), "Elsewhere", 0);
        }

        static FieldSet NewSet()
        {
            var set = new FieldSet { FieldSetName = "Manage " + Guid.NewGuid().ToString("N"), FSetTypeID = 1 };
            new FieldSetController().CreateFieldSet(set);
            return set;
        }

        /// <summary>An item created as "Draft", then saved once per title as the edit screen does: each save is kept as a version.</summary>
        static ContentData Item(params string[] saves) { return Item(Set, saves); }

        static ContentData Item(FieldSet set, params string[] saves)
        {
            var d = new ContentData { Title = "Draft", Active = 1, FieldSetID = set.FieldSetID, PortalID = 0, ModuleID = 1, CreatedBy = 1,
                Url = "manage-" + Guid.NewGuid().ToString("N"), CreatedDT = DateTime.Now, LastModifiedDT = DateTime.Now, ContentXML = Xml("draft") };
            Content.CreateArticles(d);
            foreach (var title in saves)
            {
                d.Title = title;
                d.ContentXML = Xml("body " + title);
                var v = Helper.MatchVersionContent(new Version(), d);
                var stored = Content.GetVersionsByContentID(d.ContentID);
                v.VersionNum = stored.Any() ? stored.First().VersionNum + 1 : 1;
                Content.CreateVersion(v);
                Content.UpdateArticles(d);
            }
            return d;
        }

        static string Xml(string body) { return Helper.createxml(Set.FieldSetID, new[] { Body }, new[] { body }); }

        static Site Open(string ctl, string query = "")
        {
            var site = new Site().SignIn("admin", "admin123");
            site.Get("/Default.aspx?tabid=1&mid=1&ctl=" + ctl + query);
            return site;
        }

        static string Click(Site site, string target, string argument, Dictionary<string, string> values = null)
        {
            values = values ?? new Dictionary<string, string>();
            values["__EVENTARGUMENT"] = argument;
            return site.Post(values, target);
        }

        // ---- Versions ----
        const string V = "ctr1_Versions$";

        [Fact]
        public void VersionsOfAnEditedItemAreListedAndOneIsPreviewed()
        {
            var item = Item("One", "Two");
            var site = Open("Versions", "&id=" + item.ContentID);
            Assert.Matches("<td>2</td><td>Two</td>(?s).*<td>1</td><td>One</td>", site.Html);
            var html = Click(site, V + "DGVersions", "Update$1");
            Assert.Contains("TitleV\">One</span>", html);
            Assert.Contains("Body: </span><span id=\"ctr1_Versions_" + Body.FieldID + "_Value\">body One</span>", html);
        }

        [Fact]
        public void DeletingAVersionRemovesIt()
        {
            var item = Item("One", "Two");
            var html = Click(Open("Versions", "&id=" + item.ContentID), V + "DGVersions", "Delete$1");
            Assert.Contains("The version was deleted.", html);
            Assert.Equal(new[] { "Two" }, Content.GetVersionsByContentID(item.ContentID).Select(v => v.Title));
        }

        [Fact]
        public void RestoringAVersionKeepsTheCurrentContentAsANewVersion()
        {
            var item = Item("One", "Two");
            item.Title = "Current";
            Content.UpdateArticles(item);
            var html = Click(Open("Versions", "&id=" + item.ContentID), V + "DGVersions", "Edit$1");
            Assert.Contains("The version was restored.", html);
            Assert.Equal("One", Content.GetArticlesAct(item.ContentID).Title);
            Assert.Equal(new[] { "3:Current", "2:Two", "1:One" }, Content.GetVersionsByContentID(item.ContentID).Select(v => v.VersionNum + ":" + v.Title));
        }

        // ---- ModerateComments ----
        const string M = "ctr1_ModerateComments$";
        static Comments Comment(ContentData item, string text, int day)
        {
            var c = new Comments { ContentID = item.ContentID, Comment = text, Title = item.Title, Author = "Ann", ParentID = -1,
                CreatedOnDate = DateTime.Now, LastModifiedOnDate = new DateTime(2000, 1, 1).AddDays(day) };
            Comments.CreateComments(c);
            return c;
        }

        /// <summary>The moderation screen with the test set chosen, then the given search.</summary>
        static Site Find(string searchIn = "0", string text = "", FieldSet set = null)
        {
            var site = Open("ModerateComments");
            site.Post(Form(searchIn, text, set), M + "DDFieldSetComments");
            if (text != "") site.Post(new Dictionary<string, string>(Form(searchIn, text, set)) { { M + "BSearchComment", "Search" } });
            return site;
        }

        static Dictionary<string, string> Form(string searchIn = "0", string text = "", FieldSet set = null)
        {
            return new Dictionary<string, string> { { M + "DDFieldSetComments", (set ?? Set).FieldSetID.ToString() }, { M + "DDTitleComments", searchIn }, { M + "Commentstxt", text } };
        }

        static int Rows(string html) { return Regex.Matches(html, "\\$CheckBox1\"").Count; }

        [Fact]
        public void CommentsAreFoundByFieldSetAndText()
        {
            var site = Find();
            Assert.Equal(10, Rows(site.Html));
            site = Find("1", "Note 07");
            Assert.Equal(1, Rows(site.Html));
            Assert.Contains("<td>Note 07</td>", site.Html);
            Assert.Equal(0, Rows(Find("2", "Note 07").Html));
        }

        [Fact]
        public void CommentPagesMoveAndKeepTheFieldSet()
        {
            var site = Find();
            var html = Click(site, M + "DGModerateComment", "Page$2", Form());
            Assert.Equal(1, Rows(html));
            Assert.Contains("<td>Note 11</td>", html);
            html = Click(site, M + "DGModerateComment", "Page$1", Form());
            Assert.Equal(10, Rows(html));
            Assert.Contains("<td>Note 01</td>", html);
        }

        [Fact]
        public void CommentIsApprovedThenUnapproved()
        {
            var site = Find("1", "Note 03");
            var box = M + "DGModerateComment$ctl02$CheckBox1";
            site.Post(new Dictionary<string, string>(Form("1", "Note 03")) { { box, "on" } }, box);
            Assert.True(Comments.GetCommentsN(Thread[2].CommentID).Approved);
            site.Html = site.Html.Replace("checked=\"checked\"", "");
            site.Post(Form("1", "Note 03"), box);
            Assert.False(Comments.GetCommentsN(Thread[2].CommentID).Approved);
        }

        [Fact]
        public void CommentIsEditedAndDeleted()
        {
            var text = "Edit me " + Guid.NewGuid().ToString("N");
            var c = Comment(Item(Other), text, 0);
            c.Author = "Ann <i>Lee</i>";
            Comments.UpdateComments(c);
            var site = Find("1", text, Other);
            var html = Click(site, M + "DGModerateComment", "Edit$0", Form("1", text, Other));
            Assert.Contains(">" + text + "</textarea>", html);
            Assert.Contains("Ann &lt;i&gt;Lee&lt;/i&gt; said on", html);
            site.Post(new Dictionary<string, string> { { M + "CommentArea", "Edited " + text } }, M + "BEdit");
            Assert.Equal("Edited " + text, Comments.GetCommentsN(c.CommentID).Comment);
            site = Find("1", text, Other);
            Click(site, M + "DGModerateComment", "Delete$0", Form("1", text, Other));
            Assert.True(Comments.GetCommentsN(c.CommentID).IsDeleted);
            Assert.Equal(0, Rows(Find("1", text, Other).Html));
        }

        // ---- Category ----
        const string C = "ctr1_Category$";

        static string Save(Site site, string name, int parent = 0, bool tag = false)
        {
            var values = new Dictionary<string, string> { { C + "txtAdd", name }, { C + "DDTagCat", tag ? "Tags" : "Categories" }, { C + "ParentDDL", parent.ToString() } };
            return site.Post(values, C + "BAddNew");
        }

        /// <summary>The tree node's path ("0_1") as the tree's select link gives it; null when the tree lacks it.</summary>
        static string Node(string html, string name)
        {
            var m = Regex.Match(html, "TreeView1&#39;,&#39;sel\\|([0-9_]+)&#39;\\)\">" + Regex.Escape(name) + "</a>");
            return m.Success ? m.Groups[1].Value : null;
        }

        static string Select(Site site, string name, bool tag = false)
        {
            return Click(site, C + "TreeView1", "sel|" + Node(site.Html, name),
                new Dictionary<string, string> { { C + "DDTagCat", tag ? "Tags" : "Categories" }, { C + "ParentDDL", "0" } });
        }

        static Categories Stored(string name) { return new CategoriesController().GetCategoriestagIDName(name).SingleOrDefault(); }

        [Fact]
        public void CategoryIsAddedUnderAParentAndTheTreeShowsIt()
        {
            var key = Guid.NewGuid().ToString("N").Substring(0, 8);
            var site = Open("Category");
            Save(site, "Parent " + key);
            var html = Save(site, "Child " + key, Stored("Parent " + key).CatID);
            Assert.StartsWith(Node(html, "Parent " + key) + "_", Node(html, "Child " + key));
            Assert.Equal(Stored("Parent " + key).CatID, Stored("Child " + key).ParentID);
        }

        [Fact]
        public void TagIsAddedRenamedAndAnotherAddedBeside()
        {
            var key = Guid.NewGuid().ToString("N").Substring(0, 8);
            var site = Open("Category");
            site.Post(new Dictionary<string, string> { { C + "DDTagCat", "Tags" }, { C + "ParentDDL", "0" } }, C + "DDTagCat");
            Save(site, "Hot " + key, tag: true);
            Select(site, "Hot " + key, true);
            Save(site, "Hotter " + key, tag: true);
            var html = Save(site, "Cold " + key, tag: true);
            Assert.Null(Node(html, "Hot " + key));
            Assert.NotNull(Node(html, "Hotter " + key));
            Assert.NotNull(Node(html, "Cold " + key));
            Assert.True(Stored("Cold " + key).IsTag);
            Assert.Equal("", Stored("Hotter " + key).CatDescription);
        }

        [Fact]
        public void SelectedCategoryIsDeletedEvenWithItsNameRetyped()
        {
            var key = Guid.NewGuid().ToString("N").Substring(0, 8);
            var site = Open("Category");
            Save(site, "Gone " + key);
            Select(site, "Gone " + key);
            var html = site.Post(new Dictionary<string, string> { { C + "txtAdd", "Retyped " + key }, { C + "DDTagCat", "Categories" }, { C + "ParentDDL", "0" } }, C + "DeleteCat");
            Assert.Null(Node(html, "Gone " + key));
            Assert.Null(Stored("Gone " + key));
        }

        [Fact]
        public void CategoryWithAnEmptyNameIsRefusedByItsValidator()
        {
            var site = Open("Category");
            Assert.DoesNotContain("Please enter a name.", site.Html);
            var before = new CategoriesController().GetCategoriesParent(0).Count();
            Assert.Contains("Please enter a name.", Save(site, ""));
            Assert.Equal(before, new CategoriesController().GetCategoriesParent(0).Count());
        }

        // ---- Settings ----
        const string S = "ctr1_Settings$";

        [Fact]
        public void SettingsSurviveAReload()
        {
            var site = Open("Settings");
            var number = new Random().Next(4, 99).ToString();
            site.Post(new Dictionary<string, string> { { S + "NumArttxt", number }, { S + "BYes", "on" }, { S + "ModuleUrlcheck", "on" } }, "cmdUpdate");
            var html = Open("Settings").Html;
            Assert.Contains("value=\"" + number + "\" name=\"ctr1_Settings$NumArttxt\"", html);
            Assert.Matches("name=\"ctr1_Settings\\$BYes\" checked", html);
            Assert.Matches("name=\"ctr1_Settings\\$ModuleUrlcheck\" checked", html);
        }

        [Fact]
        public void LicenceActionsAreRefusedWithTheSummaryShown()
        {
            var site = Open("Settings");
            var html = site.Post(new Dictionary<string, string> { { S + "txtSerial", "SERIAL-1" } }, S + "lbValidate");
            Assert.Contains("<input type=\"text\" name=\"ctr1_Settings$txtKey\"", html);
            Assert.Contains("License status: NotLicensed", html);
            html = site.Post(new Dictionary<string, string>(), S + "btnDeactivate");
            Assert.Contains("value=\"SERIAL-1\" name=\"ctr1_Settings$txtSerial\"", html);
            html = site.Post(new Dictionary<string, string>(), S + "btnGetEval");
            Assert.Contains("value=\"SERIAL-1\" name=\"ctr1_Settings$txtSerial\"", html);
            Assert.Contains("License status: NotLicensed", html);
        }
    }
}
