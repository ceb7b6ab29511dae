using System;
using System.Collections.Generic;
using System.Web;
using DotNetNuke.Services.Sitemap;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Modules;

namespace galdeno.Modules.ContentPro.Components
{
    public class Sitemap : SitemapProvider
    {
        /// <summary>
        /// Only views that have the sitemap flag set and whose module exists in the portal and is not deleted add
        /// URLs. Passing true and -1 to the content queries, along with 0 for the sort type and
        /// limit, lists content without group or view limits. Any exception discards the rest of
        /// the work and returns the URLs collected so far.
        /// </summary>
        public override List<SitemapUrl> GetUrls(int portalId, PortalSettings ps, string version)
        {
            List<SitemapUrl> urls = new List<SitemapUrl>();
            try
            {
                ViewController vc = new ViewController();
                IEnumerable<Views> views = vc.GetViews();
                IEnumerable<ContentData> contents;
                ContentController cc = new ContentController();
                int fieldSetId;
                SitemapUrl url;
                ModuleController mc = new ModuleController();
                Boolean flagDel = false;

                foreach (Views view in views)
                {
                    flagDel = false;
                    ModuleInfo modInfo = mc.GetModule(view.ModuleID);
                    if (modInfo != null && modInfo.IsDeleted == false && modInfo.PortalID == portalId)
                    { flagDel = true; }
                    if ((view.Sitemap == true) && flagDel == true)
                    {
                        fieldSetId = Convert.ToInt32(view.ListFieldSetID);
                        if (view.CategoryOneFilter)
                        {
                            ViewCategoriesController vcc = new ViewCategoriesController();
                            contents = cc.GetContentByCategorySortSP(true, -1, vcc.GetCategoriesByView(view.ViewID), 0, fieldSetId, view.OrderField, view.OrderFilter, 0);
                        }
                        else
                        {
                            contents = cc.GetArticlesDelSort(true, -1, fieldSetId, view.OrderField, view.OrderFilter);
                        }
                        foreach (ContentData content in contents)
                        {
                            url = new SitemapUrl();
                            // Each URL points to the view's tab, with the article's friendly URL
                            // and its id in the query string.
                            url.Url = DotNetNuke.Common.Globals.NavigateURL(Convert.ToInt32(view.TabID), false, ps, "", "", content.Url, "id=" + content.ContentID);
                            url.Priority = 0.5F;
                            url.LastModified = content.LastModifiedDT;
                            url.ChangeFrequency = SitemapChangeFrequency.Daily;
                            urls.Add(url);
                        }
                    }
                }
            }
            catch (Exception) { }
            return urls;
        }
    }
}
