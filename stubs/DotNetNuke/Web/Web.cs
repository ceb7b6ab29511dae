// Stand-in for DNN: DotNetNuke.Web.* (Web API base types, page resources, Razor templates, file picker),
// only what the modules call.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Routing;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.WebPages;
using DotNetNuke.Common;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Users;
using DotNetNuke.Security;
using DotNetNuke.Security.Permissions;
using DotNetNuke.UI.Modules;

namespace DotNetNuke.Web.Api
{
    public abstract partial class DnnApiController : ApiController { }

    /// <summary>Lets signed-in users through.</summary>
    public partial class DnnAuthorizeAttribute : AuthorizeAttribute { }

    /// <summary>Lets super users through.</summary>
    public partial class RequireHostAttribute : AuthorizeAttribute
    {
        public override void OnAuthorization(HttpActionContext actionContext)
        {
            if (!UserController.GetCurrentUserInfo().IsSuperUser) HandleUnauthorizedRequest(actionContext);
        }
    }

    /// <summary>Lets through those with the access level on the module that the request's ModuleId and TabId
    /// headers name (DNN's services framework sends them).</summary>
    public partial class DnnModuleAuthorizeAttribute : AuthorizeAttribute
    {
        public SecurityAccessLevel AccessLevel { get; set; }

        public override void OnAuthorization(HttpActionContext actionContext)
        {
            int moduleId = Header(actionContext.Request, "ModuleId"), tabId = Header(actionContext.Request, "TabId");
            ModuleInfo module = moduleId < 0 || tabId < 0 ? null : new ModuleController().GetModule(moduleId, tabId, false);
            if (module == null || !ModulePermissionController.HasModuleAccess(AccessLevel, "", module)) HandleUnauthorizedRequest(actionContext);
        }

        private static int Header(HttpRequestMessage request, string name)
        {
            IEnumerable<string> values;
            int id;
            return request.Headers.TryGetValues(name, out values) && int.TryParse(values.FirstOrDefault(), out id) ? id : -1;
        }
    }

    public partial interface IMapRoute
    {
        IList<Route> MapHttpRoute(string moduleFolderName, string routeName, string url, string[] namespaces);
    }

    public partial interface IServiceRouteMapper
    {
        void RegisterRoutes(IMapRoute mapRouteManager);
    }
}

namespace DotNetNuke.Web.Client.ClientResourceManagement
{
    /// <summary>Adds script and style-sheet tags to the page header, once per file.</summary>
    public partial class ClientResourceManager
    {
        public static void RegisterScript(Page page, string filePath) { Register(page, filePath, false); }

        public static void RegisterStyleSheet(Page page, string filePath) { Register(page, filePath, true); }

        internal static void Register(Page page, string filePath, bool styleSheet, int index = -1)
        {
            string url = Globals.ResolveUrl(filePath);
            string key = "ClientResource:" + url;
            if (page.Items.Contains(key)) return;
            page.Items[key] = true;
            Control tag = styleSheet ? (Control)new HtmlLink { Href = url } : new LiteralControl("<script type=\"text/javascript\" src=\"" + url + "\"></script>");
            if (styleSheet) { ((HtmlLink)tag).Attributes["rel"] = "stylesheet"; ((HtmlLink)tag).Attributes["type"] = "text/css"; }
            if (page.Header == null) { page.ClientScript.RegisterClientScriptInclude(typeof(Page), key, url); return; }
            if (index < 0) page.Header.Controls.Add(tag); else page.Header.Controls.AddAt(index, tag);
        }
    }
}

namespace DotNetNuke.Web.Razor
{
    /// <summary>The base of a module's Razor template; the template reads Model.</summary>
    public abstract partial class DotNetNukeWebPage<TModel> : WebPage
    {
        public new TModel Model { get; set; }
    }

    /// <summary>Compiles a .cshtml template (System.Web.WebPages) and renders it with a model.</summary>
    public partial class RazorEngine
    {
        private readonly string razorScriptFile;

        public RazorEngine(string razorScriptFile, ModuleInstanceContext moduleContext, string localResourceFile)
        {
            this.razorScriptFile = razorScriptFile;
        }

        public void Render<T>(TextWriter writer, T model)
        {
            WebPageBase page = WebPageBase.CreateInstanceFromVirtualPath(razorScriptFile);
            DotNetNukeWebPage<T> typed = page as DotNetNukeWebPage<T>;
            if (typed != null) typed.Model = model;
            page.ExecutePageHierarchy(new WebPageContext(new HttpContextWrapper(HttpContext.Current), page, model), writer);
        }
    }
}

namespace DotNetNuke.Web.UI.WebControls
{
    /// <summary>Picks a file of the portal by its id (typed into a text box).</summary>
    public partial class DnnFilePickerUploader : UserControl
    {
        private readonly TextBox fileId = new TextBox { ID = "FileID" };

        public string FileFilter { get; set; }

        /// <summary>In DNN a required picker offers no "none" choice; the stand-in's text box has none to drop.</summary>
        public bool Required { get; set; }

        public int FileID
        {
            get { int id; return int.TryParse(fileId.Text, out id) ? id : -1; }
            set { fileId.Text = value.ToString(); }
        }

        protected override void OnInit(EventArgs e) { Controls.Add(fileId); base.OnInit(e); }
    }
}
