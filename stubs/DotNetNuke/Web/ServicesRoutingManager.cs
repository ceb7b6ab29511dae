// Stand-in for DNN: the Web API route registration DNN runs at start. This HTTP module (site web.config)
// finds each IServiceRouteMapper in the site's assemblies once and lets it map its routes, served at
// ~/DesktopModules/<moduleFolderName>/API/<url>; a route's controller is looked for in the namespaces its
// mapper names (letter case aside, as DNN does).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Http.Dispatcher;
using System.Web.Http.Routing;
using System.Web.Routing;

namespace DotNetNuke.Web.Api
{
    public partial class ServicesRoutingManager : IMapRoute, IHttpModule, IHttpControllerSelector
    {
        private static bool registered;
        private static List<Type> controllers;

        public void Init(HttpApplication app)
        {
            lock (typeof(ServicesRoutingManager))
            {
                if (registered) return;
                registered = true;
                var types = DotNetNuke.Framework.Reflection.SiteTypes().ToList();
                controllers = types.Where(t => typeof(IHttpController).IsAssignableFrom(t) && !t.IsAbstract).ToList();
                GlobalConfiguration.Configuration.Services.Replace(typeof(IHttpControllerSelector), new ServicesRoutingManager());
                foreach (Type t in types)
                    if (typeof(IServiceRouteMapper).IsAssignableFrom(t) && t.IsClass && !t.IsAbstract)
                        ((IServiceRouteMapper)Activator.CreateInstance(t)).RegisterRoutes(this);
            }
        }

        public void Dispose() { }

        public IList<Route> MapHttpRoute(string moduleFolderName, string routeName, string url, string[] namespaces)
        {
            // Only the DesktopModules/<folder>/API/ path is mapped, so the list always holds one
            // route, unlike DNN, which also maps each route under portal alias prefixes and
            // returns all of them.
            Route route = RouteTable.Routes.MapHttpRoute(moduleFolderName + "-" + routeName, "DesktopModules/" + moduleFolderName + "/API/" + url);
            route.DataTokens["namespaces"] = namespaces;
            return new List<Route> { route };
        }

        public HttpControllerDescriptor SelectController(HttpRequestMessage request)
        {
            IHttpRouteData data = request.GetRouteData();
            string[] namespaces = (string[])data.Route.DataTokens["namespaces"];
            Type type = controllers.FirstOrDefault(t => string.Equals(t.Name, data.Values["controller"] + "Controller", StringComparison.OrdinalIgnoreCase)
                && namespaces.Contains(t.Namespace, StringComparer.OrdinalIgnoreCase));
            if (type == null) throw new HttpResponseException(new HttpResponseMessage(HttpStatusCode.NotFound));
            return new HttpControllerDescriptor(GlobalConfiguration.Configuration, (string)data.Values["controller"], type);
        }

        public IDictionary<string, HttpControllerDescriptor> GetControllerMapping() { return null; }
    }
}
