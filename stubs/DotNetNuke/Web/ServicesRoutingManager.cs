// Stand-in for DNN: the Web API route registration DNN runs at start. This HTTP module (site web.config)
// finds each IServiceRouteMapper in the site's assemblies once and lets it map its routes, served at
// ~/DesktopModules/<moduleFolderName>/API/<url>.
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Http;
using System.Web.Routing;

namespace DotNetNuke.Web.Api
{
    public partial class ServicesRoutingManager : IMapRoute, IHttpModule
    {
        private static bool registered;

        public void Init(HttpApplication app)
        {
            lock (typeof(ServicesRoutingManager))
            {
                if (registered) return;
                registered = true;
                foreach (Type t in DotNetNuke.Framework.Reflection.SiteTypes())
                    if (typeof(IServiceRouteMapper).IsAssignableFrom(t) && t.IsClass && !t.IsAbstract)
                        ((IServiceRouteMapper)Activator.CreateInstance(t)).RegisterRoutes(this);
            }
        }

        public void Dispose() { }

        public IList<Route> MapHttpRoute(string moduleFolderName, string routeName, string url, string[] namespaces)
        {
            return new List<Route> { RouteTable.Routes.MapHttpRoute(moduleFolderName + "-" + routeName, "DesktopModules/" + moduleFolderName + "/API/" + url) };
        }
    }
}
