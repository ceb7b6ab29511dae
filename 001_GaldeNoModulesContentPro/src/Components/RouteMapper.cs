/*
 * Registers this module's Web API route, so DNN serves the controllers in the Components namespace
 * under the ContentPro folder name at {controller}/{action}.
 */
using DotNetNuke.Web.Api;


namespace galdeno.Modules.ContentPro.Components
{
    public class RouteMapper : IServiceRouteMapper
    {
       
       public void RegisterRoutes(IMapRoute mapRouteManager)
       {
          mapRouteManager.MapHttpRoute("ContentPro", "default", "{controller}/{action}", new[] { "galdeno.Modules.ContentPro.Components" });
       }
    }
}
