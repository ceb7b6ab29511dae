/*
 * A shared xUnit class fixture builds one set of ContentPro rows in the site database, and each
 * test calls the module's controllers with that set's FieldSetID. Tests then compare the titles or
 * ids returned, in order. The fixture is made once for the class, so changes a test makes persist
 * for later tests: the Number field's sort, the comments on Bravo, and the extra field (until that
 * test deletes it).
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml;
using galdeno.Modules.ContentPro.Components;
using Xunit;

namespace GaldeNoModules.Tests
{
    /// <summary>A field set (a number and a text field), four items, categories, a tag and a role
    /// link, made through ContentPro's controllers in the site database.</summary>
    public class ContentProData
    {
        public const int Role = 2;
        public readonly FieldSet Set = new FieldSet { FieldSetName = "Data " + Guid.NewGuid().ToString("N"), FSetTypeID = 1 };
        public readonly Field Number, Text;
        public readonly Categories Parent, Child, Hidden, Tag;
        public readonly ContentData Alpha, Bravo, Charlie, Delta;

        public ContentProData()
        {
            // Every later step reads Set.FieldSetID after this call, so the set must be created
            // first.
            new FieldSetController().CreateFieldSet(Set);
            Number = AddField("Number", 1);
            Text = AddField("Text", 2);
            Parent = AddCategory("Parent", 0, true, false);
            Child = AddCategory("Child", Parent.CatID, true, false);
            Hidden = AddCategory("Hidden", Parent.CatID, false, false);
            Tag = AddCategory("Tag", 0, true, true);
            // Alpha is active with Sort 3, Number 10 and a date of 5 March, and is in Parent and
            // Tag. Bravo is active with Sort 1, Number 9 and a date of 20 March, in Child. Charlie
            // is active with Sort 2, Number 100 and a date of 2 April, in Parent. Delta is
            // inactive, dated 7 March, in Parent.
            Alpha = AddItem("Alpha", 1, 3, "10", new DateTime(2021, 3, 5, 10, 0, 0), Parent, Tag);
            Bravo = AddItem("Bravo", 1, 1, "9", new DateTime(2021, 3, 20), Child);
            Charlie = AddItem("Charlie", 1, 2, "100", new DateTime(2021, 4, 2), Parent);
            Delta = AddItem("Delta", 0, 0, "1", new DateTime(2021, 3, 7), Parent);
            // Only Charlie is linked to Role, which the group-filtered lists check.
            new ContentSocialGroupController().CreateSocialGroup(new SocialGroup { RoleID = Role, ContentID = Charlie.ContentID });
        }

        Field AddField(string name, int type)
        {
            var f = new Field { FieldName = name, TypeID = type, FieldSetID = Set.FieldSetID };
            new FieldsController().CreateField(f);
            return f;
        }

        Categories AddCategory(string name, int parent, bool isPublic, bool isTag)
        {
            // Names and URLs end with the FieldSetID, so these categories differ from any left by
            // other fixtures.
            var c = new Categories { CatName = name + Set.FieldSetID, ParentID = parent, IsPublic = isPublic, IsTag = isTag, CatUrl = name.ToLower() + Set.FieldSetID, FieldSetID = Set.FieldSetID };
            new CategoriesController().CreateCategory(c);
            return c;
        }

        ContentData AddItem(string title, int active, int sort, string number, DateTime created, params Categories[] cats)
        {
            var d = new ContentData
            {
                Title = title, Active = active, Sort = sort, FieldSetID = Set.FieldSetID, PortalID = 0, ModuleID = 1, CreatedBy = 1,
                Url = title.ToLower() + "-" + Set.FieldSetID, CreatedDT = created, LastModifiedDT = created,
                ContentXML = Helper.createxml(Set.FieldSetID, new[] { Number, Text }, new[] { number, title + " text" }),
            };
            new ContentController().CreateArticles(d);
            // One link object is reused; ContentID and CatID are set again before each create, so
            // Alpha gets two links.
            var link = new ContentCategories();
            foreach (var c in cats)
            {
                link.ContentID = d.ContentID;
                link.CatID = c.CatID;
                new ContentCategoriesController().CreateContentCategory(link);
            }
            return d;
        }

        /// <summary>
        /// Builds a one-column CatID table, the form the controllers take their category lists in.
        /// </summary>
        public static DataTable CatIDs(params Categories[] cats)
        {
            var t = new DataTable();
            t.Columns.Add("CatID", typeof(int));
            foreach (var c in cats) t.Rows.Add(c.CatID);
            return t;
        }
    }

    public class ContentProDataTests : IClassFixture<ContentProData>
    {
        readonly ContentProData d;
        readonly ContentController content = new ContentController();
        int Set { get { return d.Set.FieldSetID; } }

        public ContentProDataTests(ContentProData data) { d = data; }

        /// <summary>
        /// Titles are joined in the order returned, so each assertion also checks sorting.
        /// </summary>
        static string Titles(IEnumerable<ContentData> items) { return string.Join(",", items.Select(i => i.Title)); }

        [Fact]
        public void ListsFilterByCategoryMonthAndGroup()
        {
            // Delta is in Parent too but inactive, and Bravo is only in Child, so just Charlie and
            // Alpha remain.
            Assert.Equal("Charlie,Alpha", Titles(content.GetContentByCategorySortSP(true, 0, ContentProData.CatIDs(d.Parent), 2, Set, -3, 1, 0)));
            // March 2021 holds Alpha, Delta and Bravo; Delta is inactive, so it drops out.
            Assert.Equal("Alpha,Bravo", Titles(content.GetContentByDateCategorySortSP(true, 0, 0, Set, 0, 0, "2021", "3")));
            // With Role given, only Charlie qualifies, whichever sort is asked for.
            Assert.Equal("Charlie", Titles(content.GetArticlesDelSort(false, ContentProData.Role, Set, 0, 0)));
            Assert.Equal("Charlie", Titles(content.GetArticlesDelSort(false, ContentProData.Role, Set, -3, 0)));
        }

        [Fact]
        public void ListsSortByBuiltInColumnAndByNumberFieldBothWays()
        {
            // -4 follows the Sort column: Bravo 1, Charlie 2, Alpha 3 ascending, and the reverse
            // with 1.
            Assert.Equal("Bravo,Charlie,Alpha", Titles(content.GetArticlesDelSort(true, 0, Set, -4, 0)));
            Assert.Equal("Alpha,Charlie,Bravo", Titles(content.GetArticlesDelSort(true, 0, Set, -4, 1)));
            // Ordering by Number gives 9, 10, 100; an ordering of the values as text would give
            // 10, 100, 9.
            Assert.Equal("Bravo,Alpha,Charlie", Titles(content.GetArticlesDelSort(true, 0, Set, d.Number.FieldID, 0)));
            Assert.Equal("Charlie,Alpha,Bravo", Titles(content.GetArticlesDelSort(true, 0, Set, d.Number.FieldID, 1)));
        }

        [Fact]
        public void RelatedItemsShareACategoryUpToTheNumberAsked()
        {
            // Child brings Bravo and Tag brings Alpha, below the limit of 5.
            Assert.Equal("Alpha,Bravo", Titles(content.GetRelatedContent(ContentProData.CatIDs(d.Child, d.Tag), Set, 5)));
            // Parent matches Alpha and Charlie, but the limit of 1 leaves one.
            Assert.Single(content.GetRelatedContent(ContentProData.CatIDs(d.Parent), Set, 1));
        }

        [Fact]
        public void CountsPerCategoryTagAndMonthLeaveInactiveItemsOut()
        {
            var counts = new CountCategoriesContentController();
            // Parent counts 2, not 3, because Delta is inactive; Child counts Bravo.
            Assert.Equal(new[] { d.Child.CatName + ":1", d.Parent.CatName + ":2" }, counts.GetCountCategoriesContent(0, Set).Select(c => c.CatName + ":" + c.Count));
            Assert.Equal(d.Tag.CatUrl + ":1", counts.GetCountCategoriesContent(1, Set).Select(c => c.CatUrl + ":" + c.Count).Single());
            // April has Charlie and March has Alpha and Bravo, with Delta left out; the newer
            // month comes first.
            Assert.Equal(new[] { "2021/4:1", "2021/3:2" }, new ArchiveController().GetArchive(Set).Select(a => a.ArchiveYear + "/" + a.ArchiveMonth + ":" + a.Count));
            // Three items are active; Delta, the inactive one, makes no fourth.
            Assert.Equal(3, Helper.GetArchive(content.GetArticlesActive(Set).ToList()));
        }

        [Fact]
        public void LookupsByIdGiveThatRowAndCurrentItemsLeaveInactiveOnesOut()
        {
            var cc = new CategoriesController();
            Assert.Equal(d.Child.CatID, cc.GetCategories(d.Child.CatID).Single().CatID);
            Assert.Equal(cc.GetCategories().Count(), cc.Count());
            Assert.Equal(d.Bravo.ContentID, content.GetArticles(d.Bravo.ContentID).Single().ContentID);
            var current = content.GetArticlesActiveCurrentDates().Select(c => c.ContentID).ToList();
            // Alpha is active and listed; Delta is inactive and must not be.
            Assert.Contains(d.Alpha.ContentID, current);
            Assert.DoesNotContain(d.Delta.ContentID, current);
        }

        [Fact]
        public void FieldSetOfAnItemTakesItsDateAndFirstFieldAndCountsItsFields()
        {
            var sets = new FieldSetController();
            // Sort -1 is saved to the database and to the shared fixture's Number, so later tests
            // in this class see it too.
            d.Number.Sort = -1;
            new FieldsController().UpdateFields(d.Number);
            var set = sets.GetFieldsSetArt(Set, d.Alpha.ContentID).Single();
            Assert.Equal(d.Alpha.CreatedDT + "/" + d.Number.FieldName, set.CreatedDT + "/" + set.FieldName);
            // Two fields, Number and Text, belong to the set.
            Assert.Equal(2, sets.Count(Set));
        }

        [Fact]
        public void CategoryTreeListsChildrenUnderTheirParentWithLevels()
        {
            var ours = new[] { d.Parent.CatID, d.Child.CatID, d.Hidden.CatID, d.Tag.CatID };
            var cc = new CategoriesController();
            var all = cc.CategoryTreeDash(0).Where(c => ours.Contains(c.CatID)).ToList();
            // Parent is at level 0 and its two children at level 1. Tag is not among the rows this
            // call returns.
            Assert.Equal(new[] { d.Parent.CatName + ":0", d.Child.CatName + ":1", d.Hidden.CatName + ":1" }, all.Select(c => c.CatName + ":" + c.LEVEL));
            Assert.All(all, c => Assert.Equal(d.Parent.CatID, c.root));
            // Hidden is the only non-public category, and it is absent when 1 is passed.
            Assert.DoesNotContain(cc.CategoryTreeDash(1), c => c.CatID == d.Hidden.CatID);
            Assert.Equal(new[] { d.Parent.CatID, d.Child.CatID, d.Hidden.CatID }, cc.CategoryTree().Where(c => ours.Contains(c.CatID)).Select(c => c.CatID));
        }

        [Fact]
        public void CommentThreadListsRepliesUnderTheirCommentAndFilterFindsByAuthor()
        {
            var comments = new CommentsController();
            // Authors end with the set id, so the author filter below finds only this test's
            // comments. ParentID -1 makes a top-level comment.
            Func<string, int, Comments> add = (author, parent) =>
            {
                var c = new Comments { ContentID = d.Bravo.ContentID, Author = author + Set, Comment = "on Bravo", Title = "Bravo", ParentID = parent, CreatedOnDate = DateTime.Now, LastModifiedOnDate = DateTime.Now, Approved = true };
                comments.CreateComments(c);
                return c;
            };
            var first = add("Ann", -1);
            var reply = add("Bob", first.CommentID);
            var second = add("Cy", -1);
            var late = add("Bob", first.CommentID);
            // Replies follow their comment in the order they were made (reply before late), and
            // then the next top-level comment, second, comes.
            Assert.Equal(new[] { first.CommentID, reply.CommentID, late.CommentID, second.CommentID }, comments.GetCommentsParent(d.Bravo.ContentID).Select(c => c.CommentID));
            Assert.Equal(4, comments.CountCommentsForContent(d.Bravo.ContentID));
            // Only the two replies by Bob match the author filter.
            Assert.Equal(new[] { reply.CommentID, late.CommentID }, comments.GetFilterComments(Set, 2, "Bob" + Set).Select(c => c.CommentID));
        }

        [Fact]
        public void FieldAddedRenamedAndDeletedInEveryItemOfTheSet()
        {
            var fields = new FieldsController();
            var f = new Field { FieldName = "Extra", TypeID = 2, FieldSetID = Set };
            fields.CreateField(f);
            // Before AddField writes the new field into the items' XML, the item already lists it
            // with an empty value after Number and Text.
            Assert.Equal(new[] { "10", "Alpha text", "" }, fields.GetFieldsSetArt(Set, d.Alpha.ContentID).Select(x => x.ContentXML));
            Assert.NotNull(content.AddField(f.FieldID, f.FieldName, f.TypeID, null, Set));
            Assert.All(content.GetArticlesFSet(Set), i => Assert.Equal("", Utilities.getFieldsFromXml(i.ContentXML, Set)[f.FieldID]));

            f.FieldName = "Renamed";
            f.TypeID = 9;
            // EditField rewrites the field's attributes inside each item's XML, and UpdateFields
            // saves the field row; the checks below read Alpha's XML to see the new name and type.
            content.EditField(f.FieldID, f.FieldName, f.TypeID, Set);
            fields.UpdateFields(f);
            var xml = new XmlDocument();
            xml.LoadXml(content.GetArticlesd(d.Alpha.ContentID).ContentXML);
            var node = (XmlElement)xml.SelectSingleNode("//Field[@FieldID='" + f.FieldID + "']");
            Assert.Equal("Renamed/9", node.GetAttribute("FieldName") + "/" + node.GetAttribute("TypeID"));
            // Other fields' values stay as they were after the rename.
            Assert.Equal("Alpha text", Utilities.getFieldsFromXml(xml.OuterXml, Set)[d.Text.FieldID]);

            // DeleteField strips the field from each item's XML, and DeleteFields removes its row,
            // so the lookup then gives null.
            content.DeleteField(f.FieldID, Set);
            fields.DeleteFields(f.FieldID);
            Assert.All(content.GetArticlesFSet(Set), i => Assert.False(Utilities.getFieldsFromXml(i.ContentXML, Set).ContainsKey(f.FieldID)));
            Assert.Null(fields.GetFieldsd(f.FieldID));
        }
    }
}
