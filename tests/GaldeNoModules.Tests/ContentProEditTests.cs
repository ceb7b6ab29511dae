/*
 * Drives ContentPro's edit screens over HTTP as the signed-in administrator. Each test opens a
 * module control by its ctl name, raises postbacks with form values through Post, then checks the
 * returned HTML, the page URL, rows read back with HostDb, and template files on disk. A random
 * tag added to every name keeps this run's sets, items and templates apart from earlier rows.
 * NewSet builds field sets directly through the controllers when a test only needs one to exist.
 * Row turns the text of a grid row into the index that the grid's row commands expect, and one
 * test drives a real browser to reach client-side validators.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using DotNetNuke.Host;
using galdeno.Modules.ContentPro.Components;
using Xunit;

namespace GaldeNoModules.Tests
{
    /// <summary>The ContentPro editing screens, used through the host as the administrator.</summary>
    public class ContentProEditTests
    {
        /// <summary>
        /// xUnit makes a new instance for every test, so each test gets its own signed-in session
        /// and its own tag.
        /// </summary>
        readonly Site site = new Site().SignIn("admin", "admin123");
        /// <summary>
        /// The first eight of the 32 hex digits of a fresh GUID, enough to tell this test's rows
        /// apart by name.
        /// </summary>
        readonly string tag = Guid.NewGuid().ToString("N").Substring(0, 8);
        /// <summary>
        /// The folder where the template screens write .cshtml files; tests look here to see
        /// whether a template's file follows its row.
        /// </summary>
        static readonly string Templates = Site.SiteDir + "/Portals/0/ContentProTemplates/";

        /// <summary>
        /// Returns the page HTML. The query is appended as it stands, so it must start with
        /// "&amp;".
        /// </summary>
        string Open(string ctl, string query = "") { return site.Get("/Default.aspx?tabid=1&mid=1&ctl=" + ctl + query); }

        /// <summary>
        /// Posts the current page back. arg fills __EVENTARGUMENT with a row command such as
        /// "Edit$1", values holds flat name/value pairs, and target is passed to site.Post along
        /// with them.
        /// </summary>
        string Post(string target, string arg = "", params string[] values)
        {
            var form = new Dictionary<string, string> { { "__EVENTARGUMENT", arg } };
            // Values are read two at a time, so they must come in pairs. A repeated name keeps its
            // last value, and a null value is stored as null.
            for (int i = 0; i < values.Length; i += 2) form[values[i]] = values[i + 1];
            var html = site.Post(form, target);
            // A page showing an exception fails the test at the post that caused it, so later
            // asserts never run against an error page.
            Assert.DoesNotContain("Exception", html);
            return html;
        }

        /// <summary>The grid row holding the text, as the index its row commands post.</summary>
        int Row(string grid, string text)
        {
            // Splits the last page into rows lazily, from each <tr> to the next </tr>. It keeps
            // only rows whose markup holds the grid name followed by the encoded "','" of its
            // postback links. A header row lacks that, so the index counts data rows from 0.
            // FindIndex gives -1 when no kept row has the text as a whole element body, e.g.
            // ">Cars x<".
            var rows = Regex.Matches(site.Html, "<tr.*?</tr>", RegexOptions.Singleline).Cast<Match>()
                .Where(m => m.Value.Contains(grid + "&#39;,&#39;")).ToList();
            return rows.FindIndex(m => m.Value.Contains(">" + text + "<"));
        }

        /// <summary>
        /// Returns the first column of the first row. Counts come back as a long, which is why they
        /// are compared with 1L and 2L.
        /// </summary>
        static object Db(string sql, params object[] args) { return HostDb.Scalar(sql, args); }

        FieldSet NewSet(params int[] types)
        {
            // Makes a set named after the tag, with one required field per given type ID, named
            // F0, F1 and so on, with Sort equal to its position. It relies on CreateFieldSet
            // filling set.FieldSetID before the fields refer to it. For example, NewSet(2, 10)
            // gives F0 of type 2 and F1 of type 10.
            var set = new FieldSet { FieldSetName = "Set " + tag, FSetTypeID = 1, Version = 5 };
            new FieldSetController().CreateFieldSet(set);
            for (int i = 0; i < types.Length; i++)
                new FieldsController().CreateField(new Field { FieldName = "F" + i, TypeID = types[i], FieldSetID = set.FieldSetID, Sort = i, Required = true });
            return set;
        }

        [Fact]
        public void FirstPageNewsPresetMakesItsSetFirstItemAndTemplates()
        {
            // Walks the first-page wizard with the news preset: choose the preset, name the set,
            // add one item, then finish into the display options.
            Open("FirstPage");
            Post("ctr1_FirstPage$BNews");
            Post("ctr1_FirstPage$BNextFieldSet", "", "ctr1_FirstPage$txtFieldSetName", "News " + tag);
            // The new set's ID is read from the fieldsetid value in the URL the wizard lands on.
            // Without that value, the empty string makes Convert.ToInt32 throw.
            int set = Convert.ToInt32(Regex.Match(site.Url, "fieldsetid=(\\d+)").Groups[1].Value);
            // The preset supplies the set's fields in this order.
            Assert.Equal("Body,Author,Image", string.Join(",", new FieldsController().GetFields(set).Select(f => f.FieldName)));
            Post("ctr1_AddContent$BAddArt", "", "ctr1_AddContent$Titletxt", "Flood", "ctr1_AddContent$txtUrlName", "flood-" + tag);
            Post("ctr1_FirstPage$BNextShow");
            Assert.Contains("ctl=DisplayOptions", site.Url);
            Assert.Equal(1L, Db("SELECT COUNT(*) FROM ContentPro_Content WHERE FieldSetID = @0", set));
            // The list template's file is expected under a name made of the preset, the set name
            // with its space turned into a hyphen, and the template kind.
            Assert.True(File.Exists(Templates + "_NewsList-News-" + tag + "-List.cshtml"));
            // Two templates of the set whose names start with News must have non-empty content.
            Assert.Equal(2L, Db("SELECT COUNT(*) FROM ContentPro_Template WHERE FieldSetID = @0 AND TemplateName LIKE 'News%' AND TemplateContent <> ''", set));
        }

        [Fact]
        public void AdminMakesASetWithFieldsAndAddOptionsGivesTheirOptions()
        {
            // Makes the set Cars with three versions and saves its grid row with the Update
            // command. It then goes back and makes Vans with the versions box left out.
            Open("Admin");
            Post("ctr1_admin$BAdd");
            Post("ctr1_admin$BAddFS", "", "ctr1_admin$textName", "Cars " + tag, "ctr1_admin$txtNumberVersions", "3");
            Post("ctr1_admin$DataGrid1", "Update$" + Row("DataGrid1", "Cars " + tag));
            Post("ctr1_admin$BReturn");
            Post("ctr1_admin$BAdd");
            Post("ctr1_admin$BAddFS", "", "ctr1_admin$textName", "Vans " + tag);
            Assert.Equal(2L, Db("SELECT COUNT(*) FROM ContentPro_FieldSet WHERE FieldSetName IN (@0, @1)", "Cars " + tag, "Vans " + tag));
            // Selecting Cars by Version 3 also proves the versions value was stored.
            int set = Convert.ToInt32(Db("SELECT FieldSetID FROM ContentPro_FieldSet WHERE FieldSetName = @0 AND Version = 3", "Cars " + tag));
            Post("ctr1_admin$DataGrid1", "Edit$" + Row("DataGrid1", "Cars " + tag));
            // Each entry is a field name and a field type ID separated by one space, sent through
            // the add-field form.
            foreach (var f in new[] { "Model 2", "Built 5", "Colour 8", "Extras 10" })
            {
                Post("ctr1_admin$AddField");
                Post("ctr1_admin$BAddField", "", "ctr1_admin$txtNameAddField", f.Split(' ')[0], "ctr1_admin$DDAddField", f.Split(' ')[1]);
            }
            Assert.Equal("Model2,Built5,Colour8,Extras10", string.Join(",", new FieldsController().GetFields(set).Select(f => f.FieldName + f.TypeID)));
            // Takes the first AddOptions button of the DGDesign grid in the markup (Regex.Match
            // returns the earliest) and posts its name as the target.
            var colour = Regex.Match(site.Html, "ctr1_admin\\$DGDesign\\$ctl\\d+\\$AddOptions").Value;
            Post(colour);
            // The field starts with no options.
            Assert.Contains("No results", site.Html);
            Post("ctr1_AddOptions$AddFieldOption");
            Post("ctr1_AddOptions$BAddFO", "", "ctr1_AddOptions$FOText", "Red", "ctr1_AddOptions$FOValue", "r");
            Post("ctr1_AddOptions$AddFieldOption");
            Post("ctr1_AddOptions$BAddFO", "", "ctr1_AddOptions$FOText", "Blue", "ctr1_AddOptions$FOValue", "b");
            // Edit$1 selects the second option row (Blue), so the next save renames it to Navy.
            // Delete$0 then removes Red, leaving only Navy.
            Post("ctr1_AddOptions$DGFieldOptions", "Edit$1");
            Post("ctr1_AddOptions$BAddFO", "", "ctr1_AddOptions$FOText", "Navy", "ctr1_AddOptions$FOValue", "n");
            Post("ctr1_AddOptions$DGFieldOptions", "Delete$0");
            Assert.Contains(">Navy<", site.Html);
            // GROUP_CONCAT joins option texts across every field of the set, so a result of "Navy"
            // also shows that no other field gained options.
            Assert.Equal("Navy", Db("SELECT GROUP_CONCAT(o.Text) FROM ContentPro_FieldOptions o JOIN ContentPro_Field f ON f.FieldID = o.FieldID WHERE f.FieldSetID = @0", set));
        }

        [Fact]
        public void ItemsAreAddedWithTagsAndCategoriesEditedWithAVersionAndDeactivated()
        {
            // Three fields: ids[0], of type 2, is posted as a single txtF<id> value. ids[1], of
            // type 10, takes options whose boxes are posted as txtF<id>$<index>.
            var set = NewSet(2, 10, 0);
            var ids = new FieldsController().GetFields(set.FieldSetID).Select(f => f.FieldID).ToList();
            int list = ids[1];
            // The list field gets options AC, GPS and ROOF with values ac, gps and roof. Boxes $0
            // and $2 below tick the first and third options.
            foreach (var v in new[] { "ac", "gps", "roof" }) new FieldOptionsController().CreateFieldOptions(new FieldOptions { FieldID = list, Text = v.ToUpper(), Value = v });
            var cat = new Categories { CatName = "Cat" + tag, CatUrl = "cat" + tag, IsPublic = true };
            var label = new Categories { CatName = "Tag" + tag, CatUrl = "tag" + tag, IsPublic = true, IsTag = true };
            new CategoriesController().CreateCategory(cat);
            new CategoriesController().CreateCategory(label);
            foreach (var title in new[] { "First", "Second" })
            {
                Open("AddContent", "&FieldSetID=" + set.FieldSetID);
                // Finds the name of the category tree checkbox whose label span holds this run's
                // category, so that box can be posted as "on".
                var node = Regex.Match(site.Html, "name=\"([^\"]*_cs_\\d+)\"[^>]*/><span[^>]*>Cat" + tag + "<").Groups[1].Value;
                // Each item gets the text "x", two list options, the tag through DDtags, and the
                // category checkbox.
                Post("ctr1_AddContent$BAddArt", "", "ctr1_AddContent$Titletxt", title, "ctr1_AddContent$txtUrlName", title + " Item " + tag,
                    "ctr1_AddContent$txtF" + ids[0], "x", "ctr1_AddContent$txtF" + list + "$0", "ac", "ctr1_AddContent$txtF" + list + "$2", "roof",
                    "ctr1_AddContent$DDtags", label.CatID.ToString(), node, "on");
            }
            var first = new ContentController().GetArticlesFSet(set.FieldSetID).Single(c => c.Title == "First");
            // The URL name typed as "First Item <tag>" is stored in lower case with hyphens in
            // place of spaces.
            Assert.Equal("first-item-" + tag, first.Url);
            // Two items, each linked to one category and one tag, give four links.
            Assert.Equal(4L, Db("SELECT COUNT(*) FROM ContentPro_ContentCategories l JOIN ContentPro_Content c ON c.ContentID = l.ContentID WHERE c.FieldSetID = @0", set.FieldSetID));

            Open("AddContent", "&id=" + first.ContentID);
            // Reopening the item must show both options stored for it as checked.
            Assert.Equal(2, Regex.Matches(site.Html, "txtF" + list + "\\$\\d\" checked=\"checked\"").Count);
            // The edited title must appear in version row 1 of ContentPro_Versions, and the item
            // keeps two category links.
            Post("ctr1_AddContent$BAddArt", "", "ctr1_AddContent$Titletxt", "First edited", "ctr1_AddContent$DDtags", label.CatID.ToString());
            Assert.Equal("First edited", Db("SELECT Title FROM ContentPro_Versions WHERE ContentID = @0 AND VersionNum = 1", first.ContentID));
            Assert.Equal(2L, Db("SELECT COUNT(*) FROM ContentPro_ContentCategories WHERE ContentID = @0", first.ContentID));

            // With saved set to the field set ID, Admin shows that set's items in the DGArt grid.
            Open("Admin", "&saved=" + set.FieldSetID);
            // The Cancel row command on the item shows its Act checkbox, ticked while the item is
            // active.
            Post("ctr1_admin$DGArt", "Cancel$" + Row("DGArt", "First edited"));
            Assert.Contains("name=\"ctr1_admin$Act\" checked", site.Html);
            // Saving with Act null removes the item from the list and sets Active to 0, while
            // Title and Url keep their edited values.
            Post("ctr1_admin$BRMakeAct", "", "ctr1_admin$Act", null);
            Assert.DoesNotContain(">First edited<", site.Html);
            Assert.Equal("0 First edited first-item-" + tag, Db("SELECT CONCAT_WS(' ', Active, Title, Url) FROM ContentPro_Content WHERE ContentID = @0", first.ContentID));
            // Ticking ActiveC brings inactive items back into the grid. SortC is ticked as well
            // before the check.
            Post("ctr1_admin$ActiveC", "", "ctr1_admin$ActiveC", "on");
            Post("ctr1_admin$SortC", "", "ctr1_admin$SortC", "on");
            Assert.Contains(">First edited<", site.Html);
            // The same form now shows Act unticked, and saving it ticked makes the item active
            // again.
            Post("ctr1_admin$DGArt", "Cancel$" + Row("DGArt", "First edited"));
            Assert.DoesNotContain("name=\"ctr1_admin$Act\" checked", site.Html);
            Post("ctr1_admin$BRMakeAct", "", "ctr1_admin$Act", "on");
            Assert.Equal(1, Convert.ToInt32(Db("SELECT Active FROM ContentPro_Content WHERE ContentID = @0", first.ContentID)));
        }

        [Fact]
        public void InactiveItemsStayListedOnTheNextPage()
        {
            // An empty set holding 21 items, Item0 to Item20, with Sort following the number and
            // only Item0 inactive.
            var set = NewSet();
            for (int i = 0; i <= 20; i++)
                new ContentController().CreateArticles(new ContentData { Title = "Item" + i + " " + tag, Url = "item" + i + "-" + tag, FieldSetID = set.FieldSetID,
                    Active = i == 0 ? 0 : 1, Sort = i, CreatedDT = DateTime.Now, LastModifiedDT = DateTime.Now });
            Open("Admin", "&saved=" + set.FieldSetID);
            // With ActiveC ticked, inactive items are listed too; Page$2 moves the grid to its
            // second page, where Item0 must appear.
            Post("ctr1_admin$ActiveC", "", "ctr1_admin$ActiveC", "on");
            Post("ctr1_admin$DGArt", "Page$2");
            Assert.Contains(">Item0 " + tag + "<", site.Html);
        }

        [Fact]
        public void EditScreenOpensOnlyForThoseWhoMayEditTheModule()
        {
            // An anonymous visitor is sent to the login page with a return URL. A signed-in user
            // who may not edit the module gets the access-denied text.
            var visitor = new Site();
            visitor.Get("/Default.aspx?tabid=1&mid=1&ctl=ImportData");
            Assert.Contains("/Login.aspx?ReturnUrl=", visitor.Url);
            Assert.Contains("Access denied.", new Site().SignIn("user", "user123").Get("/Default.aspx?tabid=1&mid=1&ctl=ImportData"));
        }

        [Fact]
        public void ItemOfASetWithARequiredImageIsAdded()
        {
            // One required field of type 3; posting a FileID of 1 for it must be enough to create
            // the item.
            var set = NewSet(3);
            int image = new FieldsController().GetFields(set.FieldSetID).Single().FieldID;
            Open("AddContent", "&FieldSetID=" + set.FieldSetID);
            Post("ctr1_AddContent$BAddArt", "", "ctr1_AddContent$Titletxt", "Pictured", "ctr1_AddContent$txtUrlName", "pictured-" + tag,
                "ctr1_AddContent$txtF" + image + "$FileID", "1");
            Assert.Equal(1L, Db("SELECT COUNT(*) FROM ContentPro_Content WHERE FieldSetID = @0", set.FieldSetID));
        }

        /// <summary>AddContent's empty required field, and DisplayOptions' category/tag view of a set with no such template.</summary>
        [Fact]
        public void EmptyRequiredChoiceIsRefusedByItsValidatorInTheBrowser()
        {
            // One required field of type 2, left empty below.
            var set = NewSet(2);
            using (var browser = new Browser())
            {
                // click runs a script, waits 1.5 seconds for any postback or client script, then
                // returns "true" if some span with exactly the message text is visible (neither
                // display none nor hidden). Calls that pass an empty message use only the wait.
                Func<string, string, string> click = (script, message) =>
                {
                    browser.Eval(script);
                    System.Threading.Thread.Sleep(1500);
                    return browser.Eval("Array.prototype.some.call(document.querySelectorAll('span'), function (s) { return s.textContent == '" + message +
                        "' && getComputedStyle(s).display != 'none' && getComputedStyle(s).visibility != 'hidden'; })");
                };
                browser.Open(Site.Root + "/Login.aspx");
                // Signs the browser in through the login form, because it does not share the
                // cookies of site.
                click("document.getElementById('txtUsername').value = 'admin'; document.getElementById('txtPassword').value = 'admin123'; " +
                      "document.getElementById('cmdLogin').click()", "");
                browser.Open(Site.Root + "/Default.aspx?tabid=1&mid=1&ctl=AddContent&FieldSetID=" + set.FieldSetID);
                // Only the title is filled, so the validator for the empty required field must
                // show.
                Assert.Equal("true", click("document.getElementById('ctr1_AddContent_Titletxt').value = 'No model'; document.getElementById('ctr1_AddContent_BAddArt').click()", "This field is required."));
                browser.Open(Site.Root + "/Default.aspx?tabid=1&mid=1&ctl=DisplayOptions");
                // Chooses the category/tag view, picks the set and fires the list's onchange by
                // hand, because setting value from script raises no change event.
                click("document.getElementById('ctr1_DisplayOptions_CCategoryTag').click()", "");
                click("var l = document.getElementById('ctr1_DisplayOptions_DDSelectFSet'); l.value = '" + set.FieldSetID + "'; l.onchange()", "");
                // The set has no templates, so Finish must show the template validator's message.
                Assert.Equal("true", click("document.getElementById('ctr1_DisplayOptions_BFinish').click()", "Please select a template."));
            }
            // The refused form left no item in the set.
            Assert.Equal(0L, Db("SELECT COUNT(*) FROM ContentPro_Content WHERE FieldSetID = @0", set.FieldSetID));
        }

        [Fact]
        public void DisplayOptionsSavesAndReloadsListSingleItemAndDynamicViews()
        {
            // An item, a list template (type 1) and a detail template (type 2), all belonging to
            // one set.
            var set = NewSet(2);
            var item = new ContentData { Title = "Only " + tag, Url = "only-" + tag, FieldSetID = set.FieldSetID, Active = 1, CreatedDT = DateTime.Now, LastModifiedDT = DateTime.Now };
            new ContentController().CreateArticles(item);
            var listT = new Templates { TemplateName = "L" + tag, TemplateTypeID = 1, FieldSetID = set.FieldSetID, TemplateContent = "" };
            var itemT = new Templates { TemplateName = "D" + tag, TemplateTypeID = 2, FieldSetID = set.FieldSetID, TemplateContent = "" };
            new TemplatesController().CreateTemplate(listT);
            new TemplatesController().CreateTemplate(itemT);
            // Module 1's view row is removed before and after the test, so the screen starts with
            // no stored view and later tests do not inherit this one.
            HostDb.Execute("DELETE FROM ContentPro_View WHERE ModuleID = 1");
            // d is the name prefix of every DisplayOptions control.
            string fs = set.FieldSetID.ToString(), d = "ctr1_DisplayOptions$";
            try
            {
                Open("DisplayOptions");
                // List view: article view type, list mode, set and list template, then Finish with
                // the detail template, order field -3 and a NumArttxt of 7.
                Post(d + "CArticle", "", d + "ViewType", "CArticle");
                Post(d + "ListMode", "", d + "ListOrArticle", "ListMode");
                Post(d + "DDSelectFSet", "", d + "DDSelectFSet", fs);
                Post(d + "DDSelectTemplate", "", d + "DDSelectTemplate", listT.TemplateID.ToString());
                Post(d + "BFinish", "", d + "DDTemplateList", itemT.TemplateID.ToString(), d + "DDOrderField", "-3", d + "NumArttxt", "7");
                // Reopening the screen must show the saved number, order field and mode.
                Assert.Contains("value=\"7\"", Open("DisplayOptions"));
                Assert.Contains("selected=\"selected\" value=\"-3\"", site.Html);
                Assert.Matches("ListMode\" checked", site.Html);

                // Single-item mode stores the chosen item and leaves ListFieldSetID null.
                Post(d + "ArticleMode", "", d + "ListOrArticle", "ArticleMode");
                Post(d + "DDSelectFSet", "", d + "DDSelectFSet", fs);
                Post(d + "DDSelectTemplate", "", d + "DDSelectTemplate", itemT.TemplateID.ToString());
                Post(d + "BFinish", "", d + "DDSelectArticle", item.ContentID.ToString());
                Assert.Matches("ArticleMode\" checked", Open("DisplayOptions"));
                Assert.Contains("selected=\"selected\" value=\"" + item.ContentID + "\"", site.Html);
                Assert.Null(Db("SELECT ListFieldSetID FROM ContentPro_View WHERE ModuleID = 1"));

                // The dynamic view saves the set and template picked in its own lists, and
                // reopening shows the set selected.
                Post(d + "CDynamic", "", d + "ViewType", "CDynamic");
                Post(d + "DDFSetDyn", "", d + "DDFSetDyn", fs);
                Post(d + "BFinish", "", d + "DDTemplateDyn", itemT.TemplateID.ToString());
                Assert.Contains("selected=\"selected\" value=\"" + fs + "\"", Open("DisplayOptions"));
                Assert.DoesNotContain("Exception", site.Html);
            }
            finally { HostDb.Execute("DELETE FROM ContentPro_View WHERE ModuleID = 1"); }
        }

        /// <summary>A stored list view, then a stored archive view shown on another page, each opened and saved untouched.</summary>
        [Fact]
        public void DisplayOptionsResavesStoredListAndArchiveViewsAsTheyWere()
        {
            var set = NewSet(2);
            // Four templates of the set with type IDs 1, 2, 4 and 4, named R0 to R3 plus the tag.
            var t = new[] { 1, 2, 4, 4 }.Select((type, i) => new Templates { TemplateName = "R" + i + tag, TemplateTypeID = type, FieldSetID = set.FieldSetID, TemplateContent = "" }).ToList();
            t.ForEach(x => new TemplatesController().CreateTemplate(x));
            HostDb.Execute("DELETE FROM ContentPro_View WHERE ModuleID = 1");
            try
            {
                // Stores a list view directly with Bootstrap and Scrolling on. Opening the screen
                // and pressing Finish with nothing changed must leave both at 1; CONCAT_WS joins
                // the columns with spaces.
                new ViewController().CreateView(new Views { ModuleID = 1, ListFieldSetID = set.FieldSetID, TemplateID = t[0].TemplateID, TemplateDetailsID = t[1].TemplateID,
                    SamePage = true, TabID = "1", Bootstrap = true, Scrolling = true, CreatedDT = DateTime.Now, LastModifiedDT = DateTime.Now });
                Open("DisplayOptions");
                Post("ctr1_DisplayOptions$BFinish");
                Assert.Equal("1 1", Db("SELECT CONCAT_WS(' ', Bootstrap, Scrolling) FROM ContentPro_View WHERE ModuleID = 1"));

                // Turns the row into an archive view: the list set becomes the lowest-ID set of
                // type 3, ArchiveFSet becomes this set, the template becomes t[3], and SamePage is
                // turned off. A resave must keep the template, SamePage 0 and TabID 1.
                HostDb.Execute("UPDATE ContentPro_View SET ListFieldSetID = (SELECT MIN(FieldSetID) FROM ContentPro_FieldSet WHERE FSetTypeID = 3), " +
                    "ArchiveFSet = @0, TemplateID = @1, SamePage = 0 WHERE ModuleID = 1", set.FieldSetID, t[3].TemplateID);
                Open("DisplayOptions");
                Post("ctr1_DisplayOptions$BFinish");
                Assert.Equal(t[3].TemplateID + " 0 1", Db("SELECT CONCAT_WS(' ', TemplateID, SamePage, TabID) FROM ContentPro_View WHERE ModuleID = 1"));
            }
            finally { HostDb.Execute("DELETE FROM ContentPro_View WHERE ModuleID = 1"); }
        }

        [Fact]
        public void TemplateIsAddedEditedAndDeletedWithItsFile()
        {
            var set = NewSet(2);
            // The template's file name wraps the template name in a leading underscore and
            // .cshtml.
            string file = Templates + "_T" + tag + ".cshtml";
            Open("Template");
            Post("ctr1_Template$BAddTemplate");
            Post("ctr1_Template$BAddTemplates", "", "ctr1_Template$txtAddTName", "T" + tag, "ctr1_Template$ddlTemplateType", "2", "ctr1_Template$DDAddTFieldSet", set.FieldSetID.ToString());
            // A new template's file starts with default content that includes Model.Content.List.
            Assert.Contains("Model.Content.List", File.ReadAllText(file));
            Post("ctr1_Template$DGTemplates", "Edit$" + Row("DGTemplates", "T" + tag));
            // Saving edited text writes it both to the file and to the TemplateContent column.
            Post("ctr1_Template$BEditTemplate", "", "ctr1_Template$textarea", "<b>@Model.Content.Title</b>");
            Assert.Equal("<b>@Model.Content.Title</b>", File.ReadAllText(file));
            Assert.Equal("<b>@Model.Content.Title</b>", Db("SELECT TemplateContent FROM ContentPro_Template WHERE TemplateName = @0", "T" + tag));
            // Deleting the row removes the file as well.
            Post("ctr1_Template$DGTemplates", "Delete$" + Row("DGTemplates", "T" + tag));
            Assert.False(File.Exists(file));
            Assert.Equal(0L, Db("SELECT COUNT(*) FROM ContentPro_Template WHERE TemplateName = @0", "T" + tag));
        }

        [Fact]
        public void TemplateNamedAsItsFileIsOpenedAndDeletedWithIt()
        {
            var set = NewSet(2);
            // This name already carries the underscore and .cshtml, and the file is expected at
            // exactly that name.
            string name = "_U" + tag + ".cshtml";
            Open("Template");
            Post("ctr1_Template$BAddTemplate");
            Post("ctr1_Template$BAddTemplates", "", "ctr1_Template$txtAddTName", name, "ctr1_Template$ddlTemplateType", "2", "ctr1_Template$DDAddTFieldSet", set.FieldSetID.ToString());
            // Edit shows the file's default content, then BREditTemplate is pressed before the
            // delete.
            Assert.Contains("Model.Content.List", Post("ctr1_Template$DGTemplates", "Edit$" + Row("DGTemplates", name)));
            Post("ctr1_Template$BREditTemplate");
            Post("ctr1_Template$DGTemplates", "Delete$" + Row("DGTemplates", name));
            Assert.False(File.Exists(Templates + name));
        }
    }
}
