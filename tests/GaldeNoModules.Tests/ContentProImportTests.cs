/*
 * Runs each ImportData source end to end. A test builds the source tables in MySQL from the entity
 * classes' mappings, or writes a CSV or WordPress export file under the portal home, then posts
 * the import screen and inspects the field sets, items, category links and comments that result.
 * Import finds the new sets by ID above the highest one before the run and returns their items in
 * creation order. Holds and Cats compare each item's categories and tags by name. The random
 * suffix u keeps names from one run apart from rows left by others.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DotNetNuke.Data;
using DotNetNuke.Data.PetaPoco;
using DotNetNuke.Host;
using galdeno.Modules.ContentPro.Components;
using Xunit;
using Files = DotNetNuke.Services.FileSystem.FileManager;

namespace GaldeNoModules.Tests
{
    /// <summary>Each import run through the ImportData screen (signed in as the administrator) from
    /// source tables made here with the columns the entity classes map, two posts with a category
    /// and a tag each.</summary>
    public class ContentProImportTests
    {
        /// <summary>
        /// Portal 0's home folder; files placed here are the ones the import screen reads by name.
        /// </summary>
        static readonly string Home = Site.SiteDir + "/Portals/0/";
        readonly string u = Guid.NewGuid().ToString("N").Substring(0, 6);
        /// <summary>
        /// Written in place of any DateTime left unset in a source row.
        /// </summary>
        static readonly DateTime Day = new DateTime(2020, 5, 1);

        /// <summary>(Re)makes T's source table (its mapped columns, plus ModuleID 1) holding the rows.</summary>
        static void Source<T>(params T[] rows)
        {
            // PocoMap supplies the table name and the mapped columns along with their properties.
            var m = PocoMap.For(typeof(T));
            // Column types by property type: string becomes TEXT, bool TINYINT(1), int INT, and
            // every other type DATETIME.
            Func<Type, string> sql = t => t == typeof(string) ? "TEXT" : t == typeof(bool) ? "TINYINT(1)" : t == typeof(int) ? "INT" : "DATETIME";
            // The table is dropped and recreated on each call, so Source<T>() with no rows leaves
            // an empty table that an import can still read.
            HostDb.Execute("DROP TABLE IF EXISTS `" + m.Table + "`");
            HostDb.Execute("CREATE TABLE `" + m.Table + "` (" + string.Join(", ", m.Columns.Select(c => "`" + c.Column + "` " + sql(c.Property.PropertyType)))
                + (m.Columns.Any(c => c.Column == "ModuleID") ? "" : ", ModuleID INT NOT NULL DEFAULT 1") + ")");
            foreach (var r in rows)
                HostDb.Execute("INSERT INTO `" + m.Table + "` (" + string.Join(", ", m.Columns.Select(c => "`" + c.Column + "`")) + ") VALUES ("
                    + string.Join(", ", m.Columns.Select((c, i) => "@" + i)) + ")", m.Columns.Select(c => c.Property.GetValue(r) is DateTime d && d == default(DateTime) ? Day : c.Property.GetValue(r)).ToArray());
        }

        /// <summary>Runs the import on the screen; returns the page and the items of the field sets it made.</summary>
        static (string page, List<ContentData> items) Import(string source, params string[] inputs)
        {
            // Highest field set ID before the run, or 0 when there is none; any set above it is
            // taken as made by this import.
            int last = new FieldSetController().GetFieldSet().Select(f => f.FieldSetID).DefaultIfEmpty(0).Max();
            var site = new Site().SignIn("admin", "admin123");
            site.Get("/Default.aspx?tabid=1&mid=1&ctl=ImportData");
            // The form carries the source choice and the Import button's own name and value, plus
            // each input with the screen's control prefix, e.g. ("TFile", "x.csv").
            var values = new Dictionary<string, string> { { "ctr1_ImportData$DDSource", source }, { "ctr1_ImportData$BImport", "Import" } };
            for (int i = 0; i < inputs.Length; i += 2) values["ctr1_ImportData$" + inputs[i]] = inputs[i + 1];
            string page = site.Post(values);
            var sets = new FieldSetController().GetFieldSet().Where(f => f.FieldSetID > last).ToList();
            // Every new set's name, trimmed, must appear on the Admin screen.
            string admin = site.Get("/Default.aspx?tabid=1&mid=1&ctl=Admin");
            Assert.All(sets, f => Assert.Contains(f.FieldSetName.Trim(), admin));
            // Items of all new sets, ordered by ContentID so they follow the order in which the
            // import created them.
            return (page, sets.SelectMany(f => new ContentController().GetArticlesFSet(f.FieldSetID)).OrderBy(c => c.ContentID).ToList());
        }

        static List<Categories> Cats(ContentData item)
        {
            var cc = new CategoriesController();
            // Each link's CatID is looked up first as a category and then, if that gives null, as
            // a tag; if both give null, null goes into the list.
            return new ContentCategoriesController().GetContentCategory(item.ContentID).Select(l => cc.GetCategoryByID(l.CatID) ?? cc.GetTagByID(l.CatID)).ToList();
        }

        static List<Comments> Comments(ContentData item) { return new CommentsController().GetCommentsByContent(item.ContentID).OrderBy(c => c.CommentID).ToList(); }

        /// <summary>Checks the page lists the items, and each item holds exactly these categories/tags.</summary>
        static void Holds(string page, List<ContentData> items, params string[][] cats)
        {
            // The item count must equal the number of expected lists, each item's title must
            // appear on the result page, and its category and tag names must match its list
            // regardless of order.
            Assert.Equal(cats.Length, items.Count);
            for (int i = 0; i < items.Count; i++)
            {
                Assert.Contains(items[i].Title, page);
                Assert.Equal(cats[i].OrderBy(x => x), Cats(items[i]).Select(c => c?.CatName).OrderBy(x => x));
            }
        }

        [Fact]
        public void DNNArticle_import_links_child_categories_tags_and_replies_by_their_new_ids()
        {
            // A News category exists before the import, with the same name as the source's root
            // category.
            new CategoriesController().CreateCategory(new Categories { CatName = "News" + u, CatUrl = "news" + u, IsPublic = true });
            // Source categories form News (1) > Local (2) > Town (3) by source IDs; the asserts
            // below need those IDs rewritten to the new CatIDs.
            Source(new DNNArticle_Category { ItemID = 1, Title = "News" + u, ParentID = -1 }, new DNNArticle_Category { ItemID = 2, Title = "Local" + u, ParentID = 1 },
                new DNNArticle_Category { ItemID = 3, Title = "Town" + u, ParentID = 2 });
            Source(new DNNArticle_Tag { ItemID = 1, Tag = "hot" + u });
            Source(new DNNArticle_Post { ItemID = 1, Title = "One" + u, Content = "Body", IsPublished = true }, new DNNArticle_Post { ItemID = 2, Title = "Two" + u, Content = "Body" });
            // Post 1 goes in Local; post 2 goes in News and, through the tag link, gets hot.
            Source(new DNNArticle_CategoryPost { ItemID = 1, CategoryID = 2, ArticleID = 1 }, new DNNArticle_CategoryPost { ItemID = 2, CategoryID = 1, ArticleID = 2 });
            Source(new DNNArticle_TagPost { ItemID = 7, TagID = 1, ArticleID = 2 });
            // Three comments on post 1, each replying to the one before.
            Source(new DNNArticle_Comment { CommentID = 1, DNNArticleID = 1, ParentCommentID = -1, Comment = "First" }, new DNNArticle_Comment { CommentID = 2, DNNArticleID = 1, ParentCommentID = 1, Comment = "Reply" },
                new DNNArticle_Comment { CommentID = 3, DNNArticleID = 1, ParentCommentID = 2, Comment = "Reply again" });
            // An empty custom-field table.
            Source<DNNArticle_CustomField>();

            // TModule and TFSetName pick the source module and name the new set.
            var (page, items) = Import("DNNArticle", "TModule", "1", "TFSetName", "Articles" + u);
            Holds(page, items, new[] { "Local" + u }, new[] { "News" + u, "hot" + u });
            Assert.Equal(new CategoriesController().GetCategoryByName("News" + u).CatID, new CategoriesController().GetCategoryByName("Local" + u).ParentID);
            Assert.Equal(new CategoriesController().GetCategoryByName("Local" + u).CatID, new CategoriesController().GetCategoryByName("Town" + u).ParentID);
            var comments = Comments(items[0]);
            // Reply chains survive with the new comment IDs.
            Assert.Equal(comments[0].CommentID, comments[1].ParentID);
            Assert.Equal(comments[1].CommentID, comments[2].ParentID);
        }

        [Fact]
        public void Ventrian_import_copies_posts_categories_tags_comments_and_image_content()
        {
            // A three-byte file in the portal home, named by the image row below.
            File.WriteAllBytes(Home + "v" + u + ".png", new byte[] { 1, 2, 3 });
            // Existing News category. The source's News must map onto it, since Local's parent has
            // to equal news.CatID.
            var news = new Categories { CatName = "News" + u, CatUrl = "news" + u, IsPublic = true };
            new CategoriesController().CreateCategory(news);
            Source(new Ventrian_Category { CategoryID = 3, Name = "Cars" + u }, new Ventrian_Category { CategoryID = 5, Name = "News" + u },
                new Ventrian_Category { CategoryID = 6, Name = "Local" + u, ParentID = 5 });
            Source(new Ventrian_Tag { TagID = 4, Name = "red" + u, NameLowered = "red" + u });
            // Post 1 is approved and post 2 is not. Both bodies come from the page rows, both
            // posts sit in Cars, and only post 2 has the red tag and a comment.
            Source(new Ventrian_Post { ArticleID = 1, Title = "One" + u, IsApproved = true }, new Ventrian_Post { ArticleID = 2, Title = "Two" + u });
            Source(new Ventrian_Page { PageID = 1, ArticleID = 1, PageText = "Body" }, new Ventrian_Page { PageID = 2, ArticleID = 2, PageText = "Body" });
            Source(new Ventrian_ArticleCategory { CategoryID = 3, ArticleID = 1 }, new Ventrian_ArticleCategory { CategoryID = 3, ArticleID = 2 });
            Source(new Ventrian_ArticleTag { TagID = 4, ArticleID = 2 });
            Source(new Ventrian_Comment { CommentID = 1, ArticleID = 2, Comment = "Nice" });
            Source(new Ventrian_Image { ImageID = 1, ArticleID = 1, FileName = "v" + u + ".png" });
            Source<Ventrian_CustomField>(); Source<Ventrian_CustomValue>(); Source<Ventrian_File>();

            var (page, items) = Import("Ventrian");
            Holds(page, items, new[] { "Cars" + u }, new[] { "Cars" + u, "red" + u });
            Assert.Equal(news.CatID, new CategoriesController().GetCategoryByName("Local" + u).ParentID);
            Assert.Single(Comments(items[1]));
            // Post 1's image becomes a type 3 field holding the FileId the file manager has for
            // the file, and the file's bytes stay as they were.
            Assert.Contains("TypeID=\"3\">" + Files.Instance.GetFile(0, "v" + u + ".png").FileId + "<", items[0].ContentXML);
            Assert.Equal(new byte[] { 1, 2, 3 }, File.ReadAllBytes(Home + "v" + u + ".png"));
        }

        [Fact]
        public void LiveBlog_import_copies_posts_and_categories()
        {
            // A blog for module 1 with Tech at the root and Web under it. Each post is in one
            // category, and Web's parent must be Tech's new ID.
            Source(new LiveBlog_Setting { ModuleID = 1, BlogName = "Live" + u });
            Source(new LiveBlog_Category { CategoryID = 1, Name = "Tech" + u, ParentID = -1 }, new LiveBlog_Category { CategoryID = 2, Name = "Web" + u, ParentID = 1 });
            Source(new LiveBlog_Post { PostID = 1, ModuleID = 1, Title = "One" + u, Slug = "one" }, new LiveBlog_Post { PostID = 2, ModuleID = 1, Title = "Two" + u, Slug = "two" });
            Source(new LiveBlog_PostCategory { PostCategoryID = 1, PostID = 1, CategoryID = 1 }, new LiveBlog_PostCategory { PostCategoryID = 2, PostID = 2, CategoryID = 2 });

            var (page, items) = Import("LiveBlog");
            Holds(page, items, new[] { "Tech" + u }, new[] { "Web" + u });
            Assert.Equal(Cats(items[0])[0].CatID, Cats(items[1])[0].ParentID);
            // The Category screen lists the imported Tech as a link.
            Assert.Contains(">Tech" + u + "</a>", new Site().SignIn("admin", "admin123").Get("/Default.aspx?tabid=1&mid=1&ctl=Category"));
        }

        [Fact]
        public void SunBlog_import_links_categories_tags_and_replies_by_entry()
        {
            // SunBlog rows point to posts by EntryID. Both posts share PostID 1, while the
            // category link's PostID 2 and the EntryID 3 of the tag and comments name entries, so
            // One gets Trips and Two gets beach.
            Source(new SunBlog_Setting { BlogID = 1, BlogName = "Sun" + u });
            Source(new SunBlog_Category { CategoryID = 1, Name = "Trips" + u });
            Source(new SunBlog_Tag { ID = 1, EntryID = 3, Tag = "beach" + u });
            Source(new SunBlog_Post { EntryID = 2, PostID = 1, Title = "One" + u, IsPublished = true }, new SunBlog_Post { EntryID = 3, PostID = 1, Title = "Two" + u });
            Source(new SunBlog_PostCategory { PostCategoryID = 1, CategoryID = 1, PostID = 2 });
            // A chain of three comments on entry 3.
            Source(new SunBlog_Comments { CommentID = 5, EntryID = 3, ParentID = -1, Comment = "Hi" }, new SunBlog_Comments { CommentID = 6, EntryID = 3, ParentID = 5, Comment = "Re" },
                new SunBlog_Comments { CommentID = 7, EntryID = 3, ParentID = 6, Comment = "Re re" });

            var (page, items) = Import("SunBlog");
            Holds(page, items, new[] { "Trips" + u }, new[] { "beach" + u });
            var comments = Comments(items[1]);
            Assert.Equal(comments[0].CommentID, comments[1].ParentID);
            Assert.Equal(comments[1].CommentID, comments[2].ParentID);
        }

        [Fact]
        public void CSV_import_makes_an_item_per_row_of_the_named_file()
        {
            // A header row plus two data rows; each data row becomes an item titled by its first
            // column.
            File.WriteAllText(Home + "csv" + u + ".csv", "Name,City\nAlpha" + u + ",Oslo\nBravo" + u + ",Rome\n");
            var (page, items) = Import("CSV", "TFile", "csv" + u + ".csv");
            Holds(page, items, new string[0], new string[0]);
            Assert.Equal("Alpha" + u, items[0].Title);
            // The City column becomes a field of type 2 holding the row's value.
            Assert.Contains("FieldName=\"City\" TypeID=\"2\">Oslo<", items[0].ContentXML);
        }

        [Fact]
        public void WordPress_import_copies_posts_categories_tags_replies_and_local_attachments()
        {
            File.WriteAllBytes(Home + "wp" + u + ".png", new byte[] { 9, 8, 7 });
            // Builds a WordPress comment element from its ID, the ID it replies to (0 for none)
            // and its text.
            Func<int, string, string, string> comment = (id, parent, text) => "<wp:comment><wp:comment_id>" + id + "</wp:comment_id><wp:comment_author>Ann</wp:comment_author>"
                + "<wp:comment_author_email>a@b.c</wp:comment_author_email><wp:comment_author_url></wp:comment_author_url><wp:comment_author_IP>127.0.0.1</wp:comment_author_IP>"
                + "<wp:comment_date>2020-05-01 10:00:00</wp:comment_date><wp:comment_date_gmt>2020-05-01 10:00:00</wp:comment_date_gmt><wp:comment_content>" + text
                + "</wp:comment_content><wp:comment_approved>1</wp:comment_approved><wp:comment_type></wp:comment_type><wp:comment_parent>" + parent + "</wp:comment_parent></wp:comment>";
            // Builds an item element. IDs of 70000 and above get post_parent 40000, so the
            // attachments belong to the first post, and every body ends with an embed shortcode.
            Func<int, string, string, string, string> item = (id, type, title, rest) => "<item><title>" + title + "</title><pubDate>Fri, 01 May 2020 10:00:00 +0000</pubDate>"
                + "<dc:creator>wp" + u + "</dc:creator><content:encoded>Text of " + title + " [embed]https://vimeo.com/1[/embed]</content:encoded><wp:post_id>" + id + "</wp:post_id><wp:post_date>2020-05-01 10:00:00</wp:post_date>"
                + "<wp:post_name>" + title.ToLower() + "</wp:post_name><wp:status>publish</wp:status><wp:post_parent>" + (id >= 70000 ? 40000 : 0) + "</wp:post_parent><wp:menu_order>0</wp:menu_order>"
                + "<wp:post_type>" + type + "</wp:post_type>" + rest + "</item>";
            // The export holds World with Europe under it by nicename, one tag, two posts and two
            // attachments, one of which names a file that does not exist.
            File.WriteAllText(Home + "wp" + u + ".xml", "<rss xmlns:content=\"http://purl.org/rss/1.0/modules/content/\" xmlns:dc=\"http://purl.org/dc/elements/1.1/\" xmlns:wp=\"http://wordpress.org/export/1.2/\"><channel>"
                + "<wp:base_blog_url></wp:base_blog_url><wp:author><wp:author_id>1</wp:author_id><wp:author_login>wp" + u + "</wp:author_login><wp:author_email>wp" + u + "@b.c</wp:author_email>"
                + "<wp:author_display_name>W</wp:author_display_name><wp:author_first_name>W</wp:author_first_name><wp:author_last_name>P</wp:author_last_name></wp:author>"
                + "<wp:category><wp:category_nicename>w" + u + "</wp:category_nicename><wp:category_parent></wp:category_parent><wp:cat_name>World" + u + "</wp:cat_name></wp:category>"
                + "<wp:category><wp:category_nicename>e" + u + "</wp:category_nicename><wp:category_parent>w" + u + "</wp:category_parent><wp:cat_name>Europe" + u + "</wp:cat_name></wp:category>"
                + "<wp:tag><wp:tag_slug>t" + u + "</wp:tag_slug><wp:tag_name>travel" + u + "</wp:tag_name></wp:tag>"
                + item(40000, "post", "One" + u, "<category domain=\"category\">Europe" + u + "</category>" + comment(11, "0", "First") + comment(12, "0", "Second") + comment(13, "11", "Reply"))
                + item(40001, "post", "Two" + u, "<category domain=\"category\">World" + u + "</category><category domain=\"post_tag\">travel" + u + "</category>")
                + item(70000, "attachment", "pic" + u, "<wp:attachment_url>" + Site.Root + "/Portals/0/wp" + u + ".png</wp:attachment_url>")
                + item(70001, "attachment", "gone" + u, "<wp:attachment_url>" + Site.Root + "/Portals/0/gone" + u + ".png</wp:attachment_url>")
                + "</channel></rss>");

            // Only the two posts become items; attachments do not.
            var (page, items) = Import("WordPress", "TFile", "wp" + u + ".xml");
            Holds(page, items, new[] { "Europe" + u }, new[] { "World" + u, "travel" + u });
            // The shortcode is kept exactly as written.
            Assert.Contains("Text of Two" + u + " [embed]https://vimeo.com/1[/embed]", items[1].ContentXML);
            Assert.Equal(new CategoriesController().GetCategoryByName("World" + u).CatID, new CategoriesController().GetCategoryByName("Europe" + u).ParentID);
            var comments = Comments(items[0]);
            // Ordered by CommentID, the third comment (reply 13) points to the first (11).
            Assert.Equal(comments[0].CommentID, comments[2].ParentID);
            // The existing attachment is copied with its bytes into a wpimages folder under the
            // portal home, and post One gets a type 3 field holding its FileId.
            var file = Files.Instance.GetFile(0, "wpimages/pic" + u + ".png");
            Assert.Equal(new byte[] { 9, 8, 7 }, File.ReadAllBytes(Home + "wpimages/pic" + u + ".png"));
            Assert.Contains("TypeID=\"3\">" + file.FileId + "<", items[0].ContentXML);
        }

        [Fact]
        public void Source_rows_go_through_the_repository_by_their_own_keys()
        {
            // Empty tables for three entity types, and two SunBlog posts with the same PostID but
            // different EntryIDs.
            Source<LiveBlog_Setting>(); Source<Ventrian_ArticleCategory>(); Source<Ventrian_ArticleTag>();
            Source(new SunBlog_Post { EntryID = 2, PostID = 1, Title = "One" + u }, new SunBlog_Post { EntryID = 3, PostID = 1, Title = "Two" + u });
            using (var ctx = DataContext.Instance())
            {
                ctx.GetRepository<LiveBlog_Setting>().Insert(new LiveBlog_Setting { ModuleID = 7, BlogName = "Live" + u });
                ctx.GetRepository<Ventrian_ArticleCategory>().Insert(new Ventrian_ArticleCategory { ArticleID = 2, CategoryID = 3 });
                ctx.GetRepository<Ventrian_ArticleTag>().Insert(new Ventrian_ArticleTag { ArticleID = 2, TagID = 4 });
                // GetById(3) returning Two shows that SunBlog_Post is keyed by EntryID, not
                // PostID.
                Assert.Equal("Two" + u, ctx.GetRepository<SunBlog_Post>().GetById(3).Title);
            }
            var ic = new ImportController();
            // ImportController reads the inserted rows back by module ID and by article ID.
            Assert.Equal("Live" + u, ic.GetLiveBlogBlogs().Single(b => b.ModuleID == 7).BlogName);
            Assert.Equal(3, ic.GetVentrianArticleCategories(2).Single().CategoryID);
            Assert.Equal(4, ic.GetVentrianArticleTag(2).Single().TagID);
        }

        [Fact]
        public void An_import_with_no_source_rows_reports_nothing_imported()
        {
            // Every Ventrian table is left empty.
            Source<Ventrian_Category>(); Source<Ventrian_Tag>(); Source<Ventrian_Post>(); Source<Ventrian_Page>(); Source<Ventrian_ArticleCategory>(); Source<Ventrian_ArticleTag>();
            Source<Ventrian_Comment>(); Source<Ventrian_Image>(); Source<Ventrian_File>(); Source<Ventrian_CustomField>(); Source<Ventrian_CustomValue>();
            var (page, items) = Import("Ventrian");
            // No items are made, and the page reports that nothing was imported.
            Assert.Empty(items);
            Assert.Contains("Nothing was imported.", page);
        }
    }
}
