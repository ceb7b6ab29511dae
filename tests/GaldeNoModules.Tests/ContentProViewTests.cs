using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using DotNetNuke.Host;
using galdeno.Modules.ContentPro.Components;
using Xunit;

namespace GaldeNoModules.Tests
{
    /// <summary>
    /// A ContentPro module of its own on a page "ArticlesXXXXXX", with a field set, items, a category, a tag and the four
    /// templates. The licence stand-in refuses, so the pages are drawn by a test control (the module's view on its
    /// page, and key ViewTest): View.ascx itself, whose OnLoad calls the View's own dispatch (ViewInitialization)
    /// after the gated Page_Load.
    /// </summary>
    public class ContentProViewSite
    {
        const string Dispatch = "<script runat=\"server\">\n" +
            "protected override void OnInit(EventArgs e) { AppRelativeVirtualPath = \"~/DesktopModules/ContentPro/View.ascx\"; base.OnInit(e); }\n" +
            "protected override void OnLoad(EventArgs e) { base.OnLoad(e); ViewInitialization(); }\n</script>\n";
        public readonly int TabId, ModuleId;
        public readonly string TabName = "Articles" + Guid.NewGuid().ToString("N").Substring(0, 6);
        public readonly FieldSet Set = new FieldSet { FieldSetName = "View " + Guid.NewGuid().ToString("N"), FSetTypeID = 1 };
        public readonly Categories Cat, Tag;
        public readonly ContentData Alpha, Bravo, Later;
        public readonly Templates List, Detail, CatTag, Archive;

        public ContentProViewSite()
        {
            string control = Path.Combine(Site.SiteDir, "Portals/0/ContentProViewTest.ascx");
            File.WriteAllText(control, File.ReadAllText(Path.Combine(Site.SiteDir, "DesktopModules/ContentPro/View.ascx")) + Dispatch);
            // A test definition of ContentPro whose view ('' key, shown on the page) is the test control; its key View is View.ascx.
            object def = HostDb.Scalar("SELECT ModuleDefID FROM ModuleDefinitions WHERE FriendlyName = 'ContentPro ViewTest'");
            if (def == null)
            {
                def = HostDb.Execute("INSERT INTO ModuleDefinitions (DesktopModuleID, FriendlyName) VALUES (1, 'ContentPro ViewTest')");
                HostDb.Execute("INSERT INTO ModuleControls (ModuleDefID, ControlKey, ControlSrc) VALUES (@0, '', @1), (@0, 'ViewTest', @1), " +
                               "(@0, 'View', 'DesktopModules/ContentPro/View.ascx')", def, "Portals/0/ContentProViewTest.ascx");
            }
            TabId = (int)HostDb.Execute("INSERT INTO Tabs (PortalID, TabName, Title, TabPath, TabOrder) VALUES (0, @0, 'Articles', @1, 9)", TabName, "//" + TabName);
            ModuleId = (int)HostDb.Execute("INSERT INTO Modules (PortalID, ModuleDefID) VALUES (0, @0)", def);
            HostDb.Execute("INSERT INTO TabModules (TabID, ModuleID, ModuleTitle) VALUES (@0, @1, 'Articles')", TabId, ModuleId);
            HostDb.Execute("INSERT INTO TabModuleSettings (TabModuleID, SettingName, SettingValue) SELECT TabModuleID, 'Key', 'True' FROM TabModules WHERE ModuleID = @0", ModuleId);
            foreach (var name in new[] { "og:description", "og:image:alt" })
                if (HostDb.Scalar("SELECT MetadataID FROM ContentPro_Metadatas WHERE Name = @0", name) == null)
                    HostDb.Execute("INSERT INTO ContentPro_Metadatas (Name) VALUES (@0)", name);

            new FieldSetController().CreateFieldSet(Set);
            var body = AddField("Body", 1, null);
            var summary = AddField("Summary", 2, "og:description");
            AddField("Caption", 3, "og:image:alt");
            Cat = AddCategory("Cat", false);
            Tag = AddCategory("Tag", true);
            var fields = new[] { body, summary };
            Alpha = AddItem("Alpha", new DateTime(2021, 3, 5), fields, Cat, Tag);
            Alpha.MetaTitle = "Alpha meta title";
            Alpha.MetaDescription = "Alpha described";
            Alpha.CanonicalURL = "https://example.org/alpha";
            new ContentController().UpdateArticles(Alpha);
            Bravo = AddItem("Bravo", new DateTime(2021, 4, 2), fields, Tag);
            Bravo.RedirectURL = Site.Root + "/Login.aspx";
            new ContentController().UpdateArticles(Bravo);
            for (int n = 3; n <= 12; n++) AddItem("Item" + n, new DateTime(2021, 5, n), fields);
            Later = AddItem("Later", DateTime.Now, fields);
            Later.StartDT = DateTime.Now.AddDays(10);
            new ContentController().UpdateArticles(Later);

            List = AddTemplate("List", 1, "DefaultList.txt", "");
            Detail = AddTemplate("Detail", 2, "Default.txt", "<p>@Model.Content.Body</p>\n@foreach (var r in Model.Content.RelatedContent) { <p class=\"cpRelated\">@r.Title</p> }");
            CatTag = AddTemplate("CatTag", 3, "DefaultCatTag.txt", "");
            Archive = AddTemplate("Archive", 4, "DefaultArchive.txt", "");
            var view = new Views { ViewName = Set.FieldSetName, ModuleID = ModuleId, TabID = TabId.ToString(), ListFieldSetID = Set.FieldSetID,
                TemplateID = List.TemplateID, TemplateDetailsID = Detail.TemplateID, SamePage = true, NumArticles = 1, Paging = true,
                AllowComments = true, UseMeta = true, RelatedContent = true, CategoryTagFSet = Set.FieldSetID, ArchiveFSet = Set.FieldSetID,
                CreatedDT = DateTime.Now, LastModifiedDT = DateTime.Now };
            new ViewController().CreateView(view);
            new ViewSettingController().CreateViewSetting(new ViewSetting { Setting = "SocialGroups", Value = "False", ViewID = view.ViewID });
        }

        Field AddField(string name, int sort, string metadata)
        {
            var f = new Field { FieldName = name, TypeID = 2, FieldSetID = Set.FieldSetID, Sort = sort };
            new FieldsController().CreateField(f);
            if (metadata != null)
                new MetadataFieldsController().CreateMetadataField(new MetadataField { FieldID = f.FieldID,
                    MetadataID = Convert.ToInt32(HostDb.Scalar("SELECT MetadataID FROM ContentPro_Metadatas WHERE Name = @0", metadata)) });
            return f;
        }

        Categories AddCategory(string name, bool isTag)
        {
            var c = new Categories { CatName = name + Set.FieldSetID, IsPublic = true, IsTag = isTag, CatUrl = name.ToLower() + Set.FieldSetID, FieldSetID = Set.FieldSetID };
            new CategoriesController().CreateCategory(c);
            return c;
        }

        ContentData AddItem(string title, DateTime created, Field[] fields, params Categories[] cats)
        {
            var d = new ContentData { Title = title, Active = 1, FieldSetID = Set.FieldSetID, PortalID = 0, ModuleID = ModuleId, CreatedBy = 1,
                Url = title.ToLower() + "-" + Set.FieldSetID, CreatedDT = created, LastModifiedDT = created, StartDT = created,
                ContentXML = Helper.createxml(Set.FieldSetID, fields, new[] { title + " body", title + " summary" }) };
            new ContentController().CreateArticles(d);
            foreach (var c in cats) new ContentCategoriesController().CreateContentCategory(new ContentCategories { ContentID = d.ContentID, CatID = c.CatID });
            return d;
        }

        Templates AddTemplate(string name, int type, string defaultFile, string extra)
        {
            var t = new Templates { TemplateName = name + Set.FieldSetID, FieldSetID = Set.FieldSetID, TemplateTypeID = type, CreatedDT = DateTime.Now, LastModifiedDT = DateTime.Now,
                TemplateContent = File.ReadAllText(Path.Combine(Site.SiteDir, "DesktopModules/ContentPro/DefaultTemplates", defaultFile)) + extra };
            new TemplatesController().CreateTemplate(t);
            Directory.CreateDirectory(Path.Combine(Site.SiteDir, "Portals/0/ContentProTemplates"));
            File.WriteAllText(Path.Combine(Site.SiteDir, "Portals/0/ContentProTemplates/_" + t.TemplateName + ".cshtml"), t.TemplateContent);
            return t;
        }

        /// <summary>Changes the module's view as the display options would, then opens the test control with the query.</summary>
        public string Show(Action<Views> change, string query, Site site = null)
        {
            var views = new ViewController();
            var view = views.GetViewModule(ModuleId);
            change(view);
            views.UpdateView(view);
            return (site ?? new Site()).Get(Url(query));
        }

        public string Url(string query)
        {
            return "/Default.aspx?tabid=" + TabId + "&mid=" + ModuleId + "&ctl=ViewTest" + query;
        }
    }

    public class ContentProViewTests : IClassFixture<ContentProViewSite>
    {
        readonly ContentProViewSite s;
        readonly string ctr;

        public ContentProViewTests(ContentProViewSite site)
        {
            s = site;
            ctr = "ctr" + s.ModuleId + "_ContentProViewTest$";
        }

        void AsList(Views v)
        {
            v.Dynamic = false;
            v.ListFieldSetID = s.Set.FieldSetID;
            v.TemplateID = s.List.TemplateID;
        }

        void AsArticle(Views v, int commentsLogin)
        {
            v.Dynamic = true;
            v.ListFieldSetID = s.Set.FieldSetID;
            v.AllowCommentsLogin = commentsLogin;
        }

        [Fact]
        public void ListShowsOneItemPerPageWithPageLinks()
        {
            string html = s.Show(AsList, "");
            Assert.Contains(">Alpha</a>", html);
            Assert.DoesNotContain(">Bravo</a>", html);
            Assert.Contains("tabid=" + s.TabId + "&amp;p=2\">2</a>", html);
            // 12 pages: the window shows 10 and the last link jumps on to page 11.
            Assert.Contains("href=\"/Default.aspx?tabid=" + s.TabId + "&amp;p=11\">...</a>", html);
            html = s.Show(AsList, "&p=2");
            Assert.Contains(">Bravo</a>", html);
            Assert.Contains("class=\"currentPage\"", html);
        }

        [Fact]
        public void ListPageLinksItemsByFriendlyUrlsThatOpenTheItem()
        {
            s.Show(AsList, "");
            string link = "/" + s.TabName + "/" + s.Alpha.Url;
            Assert.Contains("<a href=\"" + link + "\">Alpha</a>", new Site().Get("/Default.aspx?tabid=" + s.TabId));
            Assert.Contains("<h1>Alpha</h1>", new Site().Get(link));
        }

        [Fact]
        public void TagCategoryAndMonthFilterTheList()
        {
            string html = s.Show(AsList, "&cptag=" + s.Tag.CatUrl + "&p=2");
            Assert.Contains(">Bravo</a>", html);
            Assert.Contains("&amp;p=2&amp;cptag=" + s.Tag.CatUrl + "\">2</a>", html);
            Assert.Contains("&amp;cptag=" + s.Tag.CatUrl + "\">|<</a>", html);
            html = s.Show(AsList, "&cpcat=" + s.Cat.CatUrl);
            Assert.Contains(">Alpha</a>", html);
            Assert.DoesNotContain("p=2", html);
            html = s.Show(AsList, "&month=4&year=2021");
            Assert.Contains(">Bravo</a>", html);
            Assert.DoesNotContain(">Alpha</a>", html);
            html = s.Show(AsList, "&cptag=no-such-tag");
            Assert.Contains("ctr" + s.ModuleId + "_ContentProViewTest_pnlStepNormal", html);
            Assert.DoesNotContain("cpList", html);
        }

        [Fact]
        public void UnknownIdOrThePagePastTheEndOfTheListAnswersNotFound()
        {
            s.Show(AsList, "");
            Assert.Equal(HttpStatusCode.NotFound, new HttpClient().GetAsync(Site.Root + s.Url("&id=999999")).Result.StatusCode);
            Assert.Equal(HttpStatusCode.NotFound, new HttpClient().GetAsync(Site.Root + s.Url("&p=13")).Result.StatusCode);
        }

        [Fact]
        public void ArticleShowsTitleMetaCanonicalAndRelatedItems()
        {
            string html = s.Show(v => AsArticle(v, 0), "&id=" + s.Alpha.ContentID);
            Assert.Contains("<h1>Alpha</h1>", html);
            Assert.Matches("<title>\\s*Alpha meta title\\s*</title>", html);
            Assert.Contains("<meta name=\"description\" content=\"Alpha described\"/>", html);
            Assert.Contains("<meta property=\"og:description\" content=\"Alpha summary\"/>", html);
            Assert.DoesNotContain("og:image:alt", html);
            Assert.Contains("<link rel=\"canonical\" href=\"https://example.org/alpha\" />", html);
            Assert.Contains("&cpcat=" + s.Cat.CatUrl + "\">" + s.Cat.CatName + "</a>", html);
            Assert.Contains("&cptag=" + s.Tag.CatUrl + "\">" + s.Tag.CatName + "</a>", html);
            Assert.Contains("<p class=\"cpRelated\">Bravo</p>", html);
            var site = new Site();
            site.Get(s.Url("&id=" + s.Bravo.ContentID));
            Assert.EndsWith("/Login.aspx", site.Url);
            Assert.DoesNotContain("<h1>", site.Get(s.Url("&id=" + s.Later.ContentID)));
        }

        [Fact]
        public void TagCloudCountsItemsPerTag()
        {
            string html = s.Show(v => { v.ListFieldSetID = SetOfType(2); v.TemplateID = s.CatTag.TemplateID; v.CategoryTag = true; }, "");
            Assert.Contains("cptag=" + s.Tag.CatUrl + "\">" + s.Tag.CatName + "</a> (2)", html);
            Assert.DoesNotContain(s.Cat.CatName, html);
        }

        [Fact]
        public void ArchiveListsMonthsWithCounts()
        {
            string html = s.Show(v => { v.ListFieldSetID = SetOfType(3); v.TemplateID = s.Archive.TemplateID; }, "");
            Assert.Contains("&year=2021&month=5\">5 2021</a> (10)", html);
            Assert.Contains(">4 2021</a> (1)", html);
            Assert.Contains(">3 2021</a> (1)", html);
        }

        [Fact]
        public void AnonymousVisitorCommentsAndRepliesAndAnEmptyCommentIsRefused()
        {
            var site = new Site();
            s.Show(v => AsArticle(v, 1), "&id=" + s.Alpha.ContentID, site);
            Post(site, "BAddComment", "Nicknametxt", "Ann", "Emailtxt", "ann@example.org", "CommentArea", "");
            Assert.Contains("Please write a comment.", site.Html);
            Assert.Null(HostDb.Scalar("SELECT CommentID FROM ContentPro_Comments WHERE Author = 'Ann' AND Comment = ''"));
            string html = Post(site, "BAddComment", "Nicknametxt", "Ann", "Emailtxt", "ann@example.org", "CommentArea", "Nice one, says Ann");
            Assert.Contains("Nice one, says Ann", html);
            Assert.Contains(">Ann</span>", html);
            Assert.Equal(1, Convert.ToInt32(HostDb.Scalar("SELECT COUNT(*) FROM ContentPro_Comments WHERE Comment = 'Nice one, says Ann' AND ParentID = -1 AND ContentID = @0", s.Alpha.ContentID)));
            var comments = new CommentsController();
            var ann = comments.GetCommentsN(Convert.ToInt32(HostDb.Scalar("SELECT CommentID FROM ContentPro_Comments WHERE Comment = 'Nice one, says Ann' AND ContentID = @0", s.Alpha.ContentID)));
            ann.Approved = false;
            comments.UpdateComments(ann);
            Assert.DoesNotContain("Nice one, says Ann", site.Get(s.Url("&id=" + s.Alpha.ContentID)));
            ann.Approved = true;
            comments.UpdateComments(ann);
            Assert.Contains("Nice one, says Ann", site.Get(s.Url("&id=" + s.Alpha.ContentID)));
            // A reply (the state lnkReply_Click leaves) is stored once, under Ann's comment.
            Post(site, "BAddComment", "Reply", "True", "ReplyID", ann.CommentID.ToString(), "Nicknametxt", "Bob", "Emailtxt", "bob@example.org", "CommentArea", "Bob answers Ann");
            Assert.Equal(ann.CommentID.ToString(), HostDb.Scalar("SELECT GROUP_CONCAT(ParentID) FROM ContentPro_Comments WHERE Comment = 'Bob answers Ann' AND ContentID = @0", s.Alpha.ContentID).ToString());
        }

        [Fact]
        public void RegisteredUserPostsRepliesEditsAndDeletesOwnComment()
        {
            var site = new Site().SignIn("user", "user123");
            s.Show(v => AsArticle(v, 2), "&id=" + s.Alpha.ContentID, site);
            Post(site, "BAddCommentLogged", "CommentAreaLogged", "Registered words");
            string id = HostDb.Scalar("SELECT MAX(CommentID) FROM ContentPro_Comments WHERE Comment = 'Registered words'").ToString();
            Assert.Contains("userId=2&amp;w=75", site.Html);
            Post(site, id);
            Assert.Contains("DesktopModules/ContentPro/images/replyArrow.png\"", Post(site, "BAddCommentLogged", "CommentAreaLogged", "A reply"));
            Assert.Equal(id, HostDb.Scalar("SELECT ParentID FROM ContentPro_Comments WHERE Comment = 'A reply' AND Title = 'Re: Alpha' AND ContentID = @0", s.Alpha.ContentID).ToString());
            Assert.Contains(">Registered words</textarea>", Post(site, id + "Edit"));
            Assert.Contains("Registered words, edited", Post(site, "BAddCommentLogged", "CommentAreaLogged", "Registered words, edited"));
            Post(site, "BAddCommentLogged", "CommentAreaLogged", "Registered again");
            Assert.Contains("This comment was deleted.", site.Post(new Dictionary<string, string> { { "confirm_value", "Yes" } }, ctr + id + "Delete"));
            Assert.Equal("Registered words, edited", HostDb.Scalar("SELECT Comment FROM ContentPro_Comments WHERE CommentID = @0 AND IsDeleted = 1", id));
        }

        [Fact]
        public void SignedInUserWhereAnyoneMayCommentWritesInTheSignedInForm()
        {
            var site = new Site().SignIn("admin", "admin123");
            string html = s.Show(v => AsArticle(v, 1), "&id=" + s.Alpha.ContentID, site);
            Assert.Contains(ctr + "CommentAreaLogged", html);
            Assert.DoesNotContain(ctr + "Nicknametxt", html);
            Post(site, "BAddCommentLogged", "CommentAreaLogged", "Anyone may, says the administrator");
            Assert.Equal("Administrator", HostDb.Scalar("SELECT Author FROM ContentPro_Comments WHERE Comment = 'Anyone may, says the administrator'"));
        }

        [Fact]
        public void PageWithoutTheGateShowsTheLicenceMessage()
        {
            s.Show(AsList, "");
            string html = new Site().Get(s.Url("").Replace("ViewTest", "View"));
            Assert.Contains("This module has not been licensed", html);
            Assert.DoesNotContain("Alpha", html);
        }

        int SetOfType(int type)
        {
            return Convert.ToInt32(HostDb.Scalar("SELECT MIN(FieldSetID) FROM ContentPro_FieldSet WHERE FSetTypeID = @0", type));
        }

        string Post(Site site, string target, params string[] values)
        {
            var form = new Dictionary<string, string>();
            for (int i = 0; i < values.Length; i += 2) form[ctr + values[i]] = values[i + 1];
            return site.Post(form, ctr + target);
        }
    }
}
