/*
 * Settings control that edits this module's tab-module settings and the portal-wide license
 * fields. On the first request, LoadSettings fills the checkboxes and the article-count box from
 * the stored Settings table, and fills the serial and key boxes from portal settings. It also
 * shows a license summary built by LicenseValidation. On save, UpdateSettings writes every field
 * back, checks the serial and clears the cached license results. The checkbox and button handlers
 * save one setting each as soon as it changes, using the same keys that UpdateSettings uses.
 */
using System;
using DotNetNuke;
using System.Web;
using System.Web.Caching;
using System.Web.Security;
using System.Web.Compilation;
using System.Web.Profile;
using DotNetNuke.Common;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Portals;
using System.Linq;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Entities.Users;
using DotNetNuke.Common.Utilities;
using LogicNP.CryptoLicensing;
using GaldeNo.Modules.psCookieCompliancy;

namespace galdeno.Modules.ContentPro
{
    /// <summary>
    /// The Settings class provide "module settings" management functionality 
    /// within the context of the ArticlePro system.
    /// It extends the ContentProModuleSettingsBase class which has PortalModuleBase class as the base class in DotNetNuke.
    /// </summary>
    public partial class Settings : ContentProModuleSettingsBase
    {
        #region Base Method Implementations

        /// <summary>
        /// LoadSettings loads the settings from the Database and displays them
        /// </summary>
        public override void LoadSettings()
        {
            try
            {
                // Only fill the controls on the first request, so a postback keeps the values the
                // user has just typed.
                if (Page.IsPostBack == false)
                {


                    if (Settings.Contains("FirstTime").ToString() == "False")
                    {
                        Settings["Setting2"] = "True";
                    }
                    Settings["FirstTime2"] = "True";




                    // Contains returns a bool, so comparing its text with "True" just checks that
                    // the key exists; when it is missing, the checkbox keeps its default from the
                    // markup.
                    if (Settings.Contains("bootstrap").ToString() == "True")
                    {
                        // Only the exact text "True" checks the box, so a stored "true" or "1"
                        // leaves it unchecked.
                        if (Settings["bootstrap"].ToString() == "True")
                        {
                            BYes.Checked = true;

                        }
                        else
                        {
                            BYes.Checked = false;

                        }
                    }

                    if (Settings.Contains("ModuleUrl").ToString() == "True")
                    {
                        if (Settings["ModuleUrl"].ToString() == "True")
                        {
                            ModuleUrlcheck.Checked = true;

                        }
                        else
                        {
                            ModuleUrlcheck.Checked = false;

                        }
                    }

                    // When no NumArt value has been stored, the box shows 3; otherwise it shows
                    // the stored text as it is.
                    if (Settings.Contains("NumArt").ToString() == "True")
                    {
                        if (Settings["NumArt"].ToString() == "3")
                        {
                            NumArttxt.Text = "3";

                        }
                        else
                        {
                            NumArttxt.Text = Settings["NumArt"].ToString();

                        }
                    }
                    else
                    { NumArttxt.Text = "3"; }

                    // Serial and key are portal settings, so every instance of the module in the
                    // portal shares them, while the other fields belong to this tab module only.
                    txtSerial.Text = PortalController.GetPortalSetting("psArticlesSerial", this.PortalId, "");
                    txtKey.Text = PortalController.GetPortalSetting("psArticlesKey", this.PortalId, "");

                    LicenseValidation lv = new LicenseValidation();

                    // LicenseValidation is identified by the desktop module name, the same name
                    // used for the cache keys in UpdateSettings.
                    lv.Name = ModuleConfiguration.DesktopModule.ModuleName;
                    litLicensingSummary.Text = lv.getLicenseSummary();
                }
            }
            catch (Exception exc) //Module failed to load
            {
                Exceptions.ProcessModuleLoadException(this, exc);
            }
        }

        /// <summary>
        /// UpdateSettings saves the modified settings to the Database
        /// </summary> 
        public override void UpdateSettings()
        {
            try
            {



                ModuleController objModules = new ModuleController();


                // The text is saved as typed, so an empty box is stored as an empty value, whereas
                // BNumArt_Click stores 3 in that case.
                objModules.UpdateTabModuleSetting(this.TabModuleId, "NumArt", NumArttxt.Text);

                if (BYes.Checked)
                {
                    objModules.UpdateTabModuleSetting(this.TabModuleId, "bootstrap", "True");
                }
                else
                {
                    objModules.UpdateTabModuleSetting(this.TabModuleId, "bootstrap", "False");

                }

                if (ModuleUrlcheck.Checked)
                {
                    objModules.UpdateTabModuleSetting(this.TabModuleId, "ModuleUrl", "True");
                }
                else
                {
                    objModules.UpdateTabModuleSetting(this.TabModuleId, "ModuleUrl", "False");

                }
                
                // The serial and key are written before ValidateSerial runs, so a key that
                // ValidateSerial puts into txtKey is shown on screen but is not stored by this
                // call.
                PortalController.UpdatePortalSetting(this.PortalId, "psArticlesSerial", txtSerial.Text);
                PortalController.UpdatePortalSetting(this.PortalId, "psArticlesKey", txtKey.Text);

                ValidateSerial();

                // Both cache names are the module name plus a fixed suffix; clearing them drops
                // license results cached before this save.
                string liscenseKey = ModuleConfiguration.DesktopModule.ModuleName + "licenseCheckMessage";
                string sLicense = ModuleConfiguration.DesktopModule.ModuleName + "licenseCheck";
                DataCache.ClearCache(liscenseKey);
                DataCache.ClearCache(sLicense);
            }
            catch (Exception exc) //Module failed to load
            {
                Exceptions.ProcessModuleLoadException(this, exc);
            }
        }

        /// <summary>
        /// Handles the click event of the Validate license button
        /// </summary>
        public void ValidateSerialOnClick(object sender, System.EventArgs e)
        {
            ValidateSerial();
        }

        /// <summary>
        /// Used to validate the current license information entered for the module settings
        /// </summary>
        public void ValidateSerial()
        {
            // ValidateSerial fills sError by reference; on success its text is used as the key,
            // and on failure it is ignored.
            string sError = string.Empty;

            LicenseValidation lv = new LicenseValidation();
            lv.Name = ModuleConfiguration.DesktopModule.ModuleName;
            lv.Serial = txtSerial.Text;


            if (lv.ValidateSerial(ref sError))
            {
                txtKey.Text = sError;
            }
            // The summary is refreshed whether or not validation succeeded.
            litLicensingSummary.Text = lv.getLicenseSummary();
        }

        /// <summary>
        /// Used to deactivate the current license assigned to a domain
        /// </summary>
        public void DeactivateLicense(object sender, System.EventArgs e)
        {
            LicenseValidation lv = new LicenseValidation();
            lv.Name = ModuleConfiguration.DesktopModule.ModuleName;
                // The boxes and the stored portal settings are cleared only when deactivation
                // succeeds; on failure nothing changes.
                if (lv.DeactivateLicense())
                {
                    txtKey.Text = "";
                    txtSerial.Text = "";
                    // The boxes were just cleared, so these calls store empty strings for the
                    // serial and the key.
                    PortalController.UpdatePortalSetting(this.PortalId, "psArticlesSerial", txtSerial.Text);
                    PortalController.UpdatePortalSetting(this.PortalId, "psArticlesKey", txtKey.Text);
                    litLicensingSummary.Text = lv.getLicenseSummary();
                }
        }

        /// <summary>
        /// Used to get an evaluation license
        /// </summary>
        public void GetEval(object sender, System.EventArgs e)
        {
            LicenseValidation lv = new LicenseValidation();
            lv.Name = ModuleConfiguration.DesktopModule.ModuleName;

            CryptoLicenseCustom cl = new CryptoLicenseCustom();

            // On success, only the serial box gets the evaluation license code; it is stored when
            // the settings are next saved.
            if(lv.GetEvaluationLicense(ref cl))
            {
                txtSerial.Text = cl.LicenseCode;
            }
        }
        #endregion



        /// <summary>
        /// Saves the bootstrap flag as soon as the box changes, using the same "True"/"False" text
        /// that UpdateSettings writes.
        /// </summary>
        protected void BYes_CheckedChanged(object sender, EventArgs e)
        {


            ModuleController objModules = new ModuleController();
            if (BYes.Checked)
            {
                objModules.UpdateTabModuleSetting(this.TabModuleId, "bootstrap", "True");
            }
            else
            {
                objModules.UpdateTabModuleSetting(this.TabModuleId, "bootstrap", "False");

            }
        }
        protected void BNumArt_Click(object sender, EventArgs e)
        {

            ModuleController objModules = new ModuleController();
            // An empty box is stored as "3", matching the default that LoadSettings shows when no
            // value exists.
            if (NumArttxt.Text == "")
            {
                objModules.UpdateTabModuleSetting(this.TabModuleId, "NumArt", "3");
            }
            else
            {
                objModules.UpdateTabModuleSetting(this.TabModuleId, "NumArt", NumArttxt.Text);
            }

        }

        protected void CAdv_CheckedChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Saves the ModuleUrl flag as soon as the box changes, in the same form that LoadSettings
        /// reads.
        /// </summary>
        protected void ModuleUrlcheck_CheckedChanged(object sender, EventArgs e)
        {
            ModuleController objModules = new ModuleController();
            if (ModuleUrlcheck.Checked)
            {
                objModules.UpdateTabModuleSetting(this.TabModuleId, "ModuleUrl", "True");
            }
            else
            {
                objModules.UpdateTabModuleSetting(this.TabModuleId, "ModuleUrl", "False");

            }
        }
    }
}
