// Stand-in for the DNN host's sitemap page (site/Sitemap.aspx): the URLs of each sitemap provider the
// site's web.config registers (<dotnetnuke><sitemap>), for the requested portal, as a sitemaps.org url set.
using System.Security;
using System.Web.UI;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Framework.Providers;
using DotNetNuke.Services.Sitemap;

namespace DnnHost
{
    public class SitemapPage : Page
    {
        protected override void Render(HtmlTextWriter writer)
        {
            Response.ContentType = "text/xml";
            PortalAliasInfo alias = PortalAliasController.GetPortalAliasInfo(Request.Url.Authority);
            PortalSettings ps = alias != null ? new PortalSettings(-1, alias) : PortalSettings.Current;
            writer.Write("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n<urlset xmlns=\"http://www.sitemaps.org/schemas/sitemap/0.9\">\n");
            foreach (var provider in ProviderConfiguration.GetProviders("sitemap"))
                foreach (SitemapUrl url in ((SitemapProvider)provider.Key).GetUrls(ps.PortalId, ps, "1.0"))
                    writer.Write("<url><loc>" + SecurityElement.Escape(url.Url) + "</loc><lastmod>" + url.LastModified.ToString("yyyy-MM-dd") +
                                 "</lastmod><changefreq>" + url.ChangeFrequency.ToString().ToLowerInvariant() + "</changefreq><priority>" +
                                 url.Priority.ToString(System.Globalization.CultureInfo.InvariantCulture) + "</priority></url>\n");
            writer.Write("</urlset>\n");
        }
    }
}
