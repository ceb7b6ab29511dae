/*
 * Runs one import chosen in the source drop-down, then finds the field sets that import created
 * and binds a summary of them to a grid. Before importing it records the highest existing
 * field-set ID, and afterwards it summarises only field sets with a higher ID, each with its item
 * titles, category and tag names, and total comment count. Field sets with no items are dropped,
 * and the result label shows one of two localized messages depending on whether any row remains.
 * Any exception is passed to the platform's module-load exception handler.
 */
namespace galdeno.Modules.ContentPro
{
    using System;
    using System.Linq;
    using System.Web.UI.WebControls;
    using DotNetNuke.Services.Exceptions;
    using DotNetNuke.Services.Localization;
    using galdeno.Modules.ContentPro.Components;

    /// <summary>
    /// Runs one import (another article or blog module, the CSV file or a WordPress export) and
    /// lists the field sets it made with their items, categories and tags, and comments.
    /// </summary>
    public partial class ImportData : ContentProModuleBase
    {
        protected Label ImportDatalbl, Sourcelbl, Modulelbl, FSetNamelbl, Filelbl, Resultlbl;
        protected DropDownList DDSource;
        protected TextBox TModule, TFSetName, TFile;
        protected Button BImport;
        protected GridView GVImported;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Each label's text is looked up under a resource key equal to its control ID;
            // Resultlbl is left out because it is set only after an import.
            foreach (var l in new Label[] { ImportDatalbl, Sourcelbl, Modulelbl, FSetNamelbl, Filelbl })
                l.Text = Localization.GetString(l.ID, LocalResourceFile);
            BImport.Text = Localization.GetString("BImport", LocalResourceFile);
        }

        protected void BImport_Click(object sender, EventArgs e)
        {
            try
            {
                FieldSetController fsc = new FieldSetController();
                // DefaultIfEmpty(0) keeps Max from throwing when no field set exists yet. With
                // existing IDs 3 and 7, last is 7, so only field sets 8 and up are treated as new.
                int last = fsc.GetFieldSet().Select(f => f.FieldSetID).DefaultIfEmpty(0).Max();
                // DNNArticle uses the module text and field-set name, CSV uses the portal and file
                // path, and WordPress uses only the file path. Any other selected value is passed
                // as the source name to the general Import.
                switch (DDSource.SelectedValue)
                {
                    case "DNNArticle": ImportHelper.ImportDNNArticles(PortalId, TModule.Text, TFSetName.Text); break;
                    case "CSV": ImportHelper.ImportCSV(PortalId, TFile.Text); break;
                    case "WordPress": ImportHelper.ImportWordPressXML(TFile.Text); break;
                    default: ImportHelper.Import(DDSource.SelectedValue, PortalId); break;
                }
                CategoriesController cc = new CategoriesController();
                // Each new field set is mapped to an anonymous row whose property names are what
                // the grid binds to.
                var rows = fsc.GetFieldSet().Where(f => f.FieldSetID > last).Select(f =>
                {
                    var items = new ContentController().GetArticlesFSet(f.FieldSetID).ToList();
                    // Each category link is looked up first as a category and then as a tag, and
                    // links matching neither are dropped. Distinct below keeps a name shared by
                    // several items from repeating.
                    var cats = items.SelectMany(i => new ContentCategoriesController().GetContentCategory(i.ContentID))
                        .Select(l => cc.GetCategoryByID(l.CatID) ?? cc.GetTagByID(l.CatID)).Where(c => c != null).Select(c => c.CatName);
                    return new
                    {
                        f.FieldSetName,
                        Items = string.Join(", ", items.Select(i => i.Title)),
                        Categories = string.Join(", ", cats.Distinct()),
                        Comments = items.Sum(i => new CommentsController().GetCommentsByContent(i.ContentID).Count()),
                    };
                }).Where(r => r.Items != "").ToList();
                // A field set with no items gives an empty Items string and is filtered out, so an
                // import that only created empty field sets reports NothingImported.
                Resultlbl.Text = Localization.GetString(rows.Count == 0 ? "NothingImported" : "Imported", LocalResourceFile);
                GVImported.DataSource = rows;
                GVImported.DataBind();
            }
            catch (Exception exc)
            {
                Exceptions.ProcessModuleLoadException(this, exc);
            }
        }
    }
}
