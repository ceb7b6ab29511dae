// Stand-in for DNN: DotNetNuke.Framework (service locator, the page class, script registration,
// reflection) and DotNetNuke.ComponentModel.ComponentBase, only what the modules call.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Web;
using System.Web.Compilation;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using DotNetNuke.Web.Client.ClientResourceManagement;

namespace DotNetNuke.Framework
{
    public abstract partial class ServiceLocator<TContract, TSelf> where TSelf : ServiceLocator<TContract, TSelf>, TContract, new()
    {
        public static TContract Instance { get { return new TSelf(); } }
    }

    /// <summary>The page that shows the modules (the host's Default.aspx inherits it).</summary>
    public partial class CDefault : Page
    {
        public string Description { get; set; }
        public string KeyWords { get; set; }

        protected override void OnPreRenderComplete(EventArgs e)
        {
            base.OnPreRenderComplete(e);
            if (Header == null) return;
            if (!string.IsNullOrEmpty(Description)) Header.Controls.Add(new HtmlMeta { Name = "description", Content = Description });
            if (!string.IsNullOrEmpty(KeyWords)) Header.Controls.Add(new HtmlMeta { Name = "keywords", Content = KeyWords });
        }
    }

    public partial class jQuery
    {
        internal const string JQueryFile = "~/Resources/Shared/Scripts/jquery/jquery.js";

        public static void RequestRegistration()
        {
            Page page = HttpContext.Current != null ? HttpContext.Current.Handler as Page : null;
            if (page != null) ClientResourceManager.Register(page, JQueryFile, false, 0); // before the scripts that use it
        }

        /// <summary>The stand-in has no DNN plugins; they need jQuery, which is registered.</summary>
        public static void RequestDnnPluginsRegistration() { RequestRegistration(); }
    }

    public partial class Reflection
    {
        /// <summary>
        /// The provider of the given type for a namespace: the class &lt;namespace&gt;.SqlDataProvider
        /// (DNN's default data provider name), looked up in the named assembly or any loaded one.
        /// </summary>
        public static object CreateObject(string objectProviderType, string objectNamespace, string objectAssemblyName)
        {
            string typeName = objectNamespace + ".SqlDataProvider";
            Type type = !string.IsNullOrEmpty(objectAssemblyName) ? Type.GetType(typeName + ", " + objectAssemblyName)
                : AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType(typeName)).FirstOrDefault(t => t != null);
            if (type == null) throw new TypeLoadException("No provider class " + typeName + " for '" + objectProviderType + "'.");
            return Activator.CreateInstance(type);
        }

        /// <summary>The types of the site's assemblies (those of an assembly that fails to load in part are skipped).</summary>
        internal static IEnumerable<Type> SiteTypes()
        {
            return BuildManager.GetReferencedAssemblies().Cast<Assembly>()
                .SelectMany(a => { try { return a.GetTypes(); } catch (ReflectionTypeLoadException ex) { return ex.Types.Where(t => t != null).ToArray(); } });
        }
    }
}

namespace DotNetNuke.Framework.JavaScriptLibraries
{
    public partial class JavaScript
    {
        /// <summary>Only jQuery is known to the stand-in.</summary>
        public static void RequestRegistration(string jsname)
        {
            if (string.Equals(jsname, "jQuery", StringComparison.OrdinalIgnoreCase)) DotNetNuke.Framework.jQuery.RequestRegistration();
        }
    }
}

namespace DotNetNuke.ComponentModel
{
    public abstract partial class ComponentBase<TContract, TType> where TType : class, TContract, new()
    {
        public static TContract Instance { get { return new TType(); } }
    }
}
