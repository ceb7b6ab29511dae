using System;
using GaldeNo.Modules.psCookieCompliancy.Components;

namespace GaldeNo.Modules.psCookieCompliancy
{
    /// <summary>
    /// Places the cookie notice on the page once the module's licence check passes.
    /// </summary>
    public class View : LicenceMasterClientModuleBase
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            string licenceMessage = "";
            if (new LicenseValidation().CheckLicense(true, ref licenceMessage, this))
            {
                Shared.SetMessage(Page, Request, ControlPath, ModuleId, PortalId, TabId);
            }
        }
    }
}
