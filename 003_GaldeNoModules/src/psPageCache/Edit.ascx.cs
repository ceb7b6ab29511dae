/*
 * Declares an empty DNN PortalModuleBase subclass for the psPageCache module and an Edit control
 * built on it; Edit's Page_Load is empty, so the control adds no behaviour of its own.
 */
using System;

using DotNetNuke.Common;
using DotNetNuke.Services.Exceptions;

using DNNLibrary = DotNetNuke.Common.Utilities;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using DotNetNuke.Framework;

namespace GaldeNo.Modules.psPageCache
{
    public class psPageCacheModuleBase : DotNetNuke.Entities.Modules.PortalModuleBase
    {
   
    }

    public class Edit : psPageCacheModuleBase
    {
        protected void Page_Load(System.Object sender, System.EventArgs e)
        {
            
        }   
    }
}
