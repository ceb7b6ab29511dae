/*
 * Module settings page and the licensing logic behind it. The Settings control keeps a serial and
 * a key as module settings and hands them to LicenseValidation. LicenseValidation builds a fresh
 * CryptoLicenseCustom per call, points its storage at a psLicensing folder under the portal home
 * directory through setupLicense, and talks to the licensing service. Validate turns the library
 * status into a LicenceStatus plus an HTML message and caches positive results in the DNN data
 * cache for eight hours; saving settings clears those cache keys so the next check goes back to
 * the library. CryptoLicenseCustom keeps evaluation data in its own file.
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
using DotNetNuke.UI.Skins;

namespace GaldeNo.Modules.psPageCache
{
    /// <summary>
    /// Empty layer over DNN's ModuleSettingsBase that Settings inherits; it adds no members.
    /// </summary>
    public class psPageCacheModuleSettingsBase : DotNetNuke.Entities.Modules.ModuleSettingsBase
    {
    }

    public partial class Settings : psPageCacheModuleSettingsBase
    {
        /// <summary>
        /// Values are filled only on the first request, so a postback keeps whatever the user typed
        /// instead of reloading the stored settings.
        /// </summary>
        public override void LoadSettings()
        {
            try
            {
                if (!(Page.IsPostBack))
                {
                    //check for existing settings and use those on this page
                    if (Settings.Contains("Serial"))
                        txtSerial.Text = Settings["Serial"].ToString();
                    if (Settings.Contains("Key"))
                        txtKey.Text = Settings["Key"].ToString();

                    // The summary reads the license file stored under the desktop module name, so
                    // it shows the saved license state, not the serial that was just typed.
                    LicenseValidation licenseValidator = new LicenseValidation();
                    licenseValidator.Name = ModuleConfiguration.DesktopModule.ModuleName;
                    litLicensingSummary.Text = licenseValidator.getLicenseSummary();
                }
            }
            catch (Exception exc)
            {
                // Failures go to DNN's module load exception handling instead of breaking the
                // settings page.
                Exceptions.ProcessModuleLoadException(this, exc);
            }
        }

        /// <summary>
        /// Both text boxes are saved first and the serial is validated afterwards, so the Key
        /// setting written here is the text box value from before ValidateSerial runs; a key
        /// returned by validation only reaches the text box.
        /// </summary>
        public override void UpdateSettings()
        {
            try
            {
                DotNetNuke.Entities.Modules.ModuleController modules = new DotNetNuke.Entities.Modules.ModuleController();

                modules.UpdateModuleSetting(this.ModuleId, "Serial", txtSerial.Text);
                modules.UpdateModuleSetting(this.ModuleId, "Key", txtKey.Text);
             
                ValidateSerial();
                // Both cache entries read by LicenseValidation.Validate are cleared so the next
                // page view re-checks the license instead of reusing a result for up to eight
                // hours.
                string cacheName = ModuleConfiguration.DesktopModule.ModuleName + "licenseCheckMessage";
                string cacheNameLicence = ModuleConfiguration.DesktopModule.ModuleName + "licenseCheck";
                DotNetNuke.Common.Utilities.DataCache.ClearCache(cacheName);
                DotNetNuke.Common.Utilities.DataCache.ClearCache(cacheNameLicence);
            }
            catch (Exception exc)
            {
                Exceptions.ProcessModuleLoadException(this, exc);
            }
        }
        /// <summary>
        /// Button handler that validates only; nothing is written to module settings on this path.
        /// </summary>
        public void ValidateSerialOnClick(Object sender, EventArgs e)
        {
            ValidateSerial();
        }
        /// <summary>
        /// Asks the service to turn the typed serial into a license; on success the license is
        /// saved to file and its code fills the key box. The summary is refreshed either way, so a
        /// failed attempt shows the library's status text.
        /// </summary>
        public void ValidateSerial()
        {
            string licenseKey = string.Empty;
            LicenseValidation licenseValidator = new LicenseValidation();
            licenseValidator.Name = ModuleConfiguration.DesktopModule.ModuleName;
            licenseValidator.Serial = txtSerial.Text;
            if (licenseValidator.ValidateSerial(ref licenseKey))
            {
                txtKey.Text = licenseKey;
            }
            litLicensingSummary.Text = licenseValidator.getLicenseSummary( );
        }
        /// <summary>
        /// Only when the service accepts the deactivation are both boxes cleared and empty Serial
        /// and Key settings stored; a failed deactivation leaves the boxes and settings unchanged.
        /// </summary>
        public void DeactivateLicense(Object sender, EventArgs e)
        {
            LicenseValidation licenseValidator = new LicenseValidation();
            licenseValidator.Name = ModuleConfiguration.DesktopModule.ModuleName;
            if (licenseValidator.DeactivateLicense())
            {
                txtKey.Text = "";
                txtSerial.Text = "";
                DotNetNuke.Entities.Modules.ModuleController modules = new DotNetNuke.Entities.Modules.ModuleController();
                modules.UpdateModuleSetting(this.ModuleId, "Serial", txtSerial.Text);
                modules.UpdateModuleSetting(this.ModuleId, "Key", txtKey.Text);
                litLicensingSummary.Text = licenseValidator.getLicenseSummary( );
            }
        }
        /// <summary>
        /// Requests an evaluation license and puts its code in the serial box; GetEvaluationLicense
        /// replaces the object created here, and nothing is written to module settings.
        /// </summary>
        public void GetEval(Object sender, EventArgs e)
        {
            LicenseValidation licenseValidator = new LicenseValidation();
            licenseValidator.Name = ModuleConfiguration.DesktopModule.ModuleName;

            CryptoLicenseCustom cryptoLicenseCustom = new CryptoLicenseCustom();
            if (licenseValidator.GetEvaluationLicense(ref cryptoLicenseCustom))
            {
                txtSerial.Text = cryptoLicenseCustom.LicenseCode;
            }
        }
    }
}

// LICENSE VALIDATION


namespace GaldeNo.Modules.psPageCache
{
    /// <summary>
    /// One licensing check for the module named by Name; Name must be set before any call because
    /// it forms the cache keys and the license file names.
    /// </summary>
    public class LicenseValidation
    {
        /// <summary>
        /// Result of Validate; DomainInvalid, Expired and Invalid each come with their own HTML
        /// message.
        /// </summary>
        public enum LicenceStatus { Valid = 1, Invalid = 0, DomainInvalid=2, Evaluation = 3, Expired = 4  }
        private const string validationKey = "YOUR_CRYPTOLICENSING_VALIDATION_KEY";
        private const string validationURL = "http://licensing.modulevendor.example/Service.asmx";
        private const string LicenseServiceSettingsFilePath = @"%AppDomainAppPath%App_Data\";
        private TimeSpan RenewLease = new TimeSpan(4, 0, 0, 0, 0);
        /// <summary>
        /// Lifetime of cached Validate results: a result cached at 09:00 is reused until 17:00
        /// unless the settings page clears it first.
        /// </summary>
        private const int cacheTimeHours = 8;
        public string licenseCode { get; set; }
        public string Serial { get; set; }
        public string Name { get; set; }

        /// <summary>
        /// Returns the license state and sets message to HTML for display. Only Valid and
        /// Evaluation results from an OK status are cached; domain, expired, invalid and offline
        /// outcomes are recomputed on every call.
        /// </summary>
        public LicenceStatus Validate(ref string message)
        {
            try {
                //check for cached validate result
                string cacheName = Name + "licenseCheck";
                string cacheNameMessage = Name + "licenseCheckMessage";

                // The check key marks a cached positive result, and a message key next to it marks
                // that result as an evaluation; the check key without a message key returns Valid
                // and leaves message as it was passed in.
                if (DotNetNuke.Common.Utilities.DataCache.GetCache(cacheName) != null)
                {
                    if (DotNetNuke.Common.Utilities.DataCache.GetCache(cacheNameMessage) != null)
                    {
                        message = DotNetNuke.Common.Utilities.DataCache.GetCache(cacheNameMessage).ToString();
                        return LicenceStatus.Evaluation;
                    }
                    else
                        return LicenceStatus.Valid;
                }

                CryptoLicenseCustom lic = new CryptoLicenseCustom(validationKey);

                setupLicense(ref lic);

                lic.Load();

                // An expired lease triggers a refresh from the service; any failure is swallowed
                // and the status below is judged as it stands.
                if (lic.LeaseExpires < System.DateTime.Now)
                {
                    try
                    {
                        lic.UpdateLicense("");
                        lic.RenewLease();
                        lic.ResetStatus();
                    }
                    catch (Exception)
                    {
                    }
                }

                message = "";
                bool offline = false;
                // A non-OK status is first tested for an unreachable service, because that case is
                // reported differently from a real licensing failure.
                if (lic.Status != LogicNP.CryptoLicensing.LicenseStatus.OK)
                {
                    // check to see if the validation service cannot be contacted
                    if (lic.Status == LogicNP.CryptoLicensing.LicenseStatus.LicenseServiceError)
                    {
                        Exception e = lic.GetStatusException(lic.Status);
                        try
                        {
                            // Only a WebException whose HTTP response is 500, 503, 408 or 405
                            // counts as offline; a null response throws inside this try and leaves
                            // offline false.
                            if (e is System.Net.WebException)
                            {
                                System.Net.HttpWebResponse exResponse = (System.Net.HttpWebResponse)(((System.Net.WebException)e).Response);
                                if (exResponse.StatusCode == System.Net.HttpStatusCode.InternalServerError ||
                                    exResponse.StatusCode == System.Net.HttpStatusCode.ServiceUnavailable ||
                                    exResponse.StatusCode == System.Net.HttpStatusCode.RequestTimeout ||
                                    exResponse.StatusCode == System.Net.HttpStatusCode.MethodNotAllowed)
                                {
                                    offline = true;
                                }
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                    // With the service reachable, specific status values are matched by number to
                    // pick the message; anything else falls through to the generic unlicensed
                    // result.
                    if (offline == false)
                    {
                        if ((int)lic.Status == 1048576)
                        {
                            message = "<strong>Important!</strong> The license does not include the website domain. Please <a href='https://www.modulevendor.example/my-account/my-new-module-licences?utm_source=psPageCache_Module&utm_medium=module&utm_campaign=psPageCache_RegisterLicence' target='_blank'>register the domain</a> and re-validate your license.";
                            lic.Dispose();

                            return LicenceStatus.DomainInvalid;
                        }
                        else if ((int)lic.Status == 26500 ||
                                 (int)lic.Status == 128 ||
                                 (int)lic.Status == 16)
                        {
                            message = "<strong>Important!</strong> This module has expired and is disabled until a purchased serial number has been entered, via the Module Settings, and validated.<br/><br/>To obtain a license, please visit our website where you will need to create an account and <a href='http://www.modulevendor.example/my-account/my-new-module-licences?utm_source=psPageCache_Module&utm_medium=module&utm_campaign=psPageCache' target='_blank'>visit the license page</a>.";
                            lic.Dispose();

                            return LicenceStatus.Expired;
                        }

                        message = "<strong>Important!</strong> This module has not been licensed and is disabled until a valid serial number has been entered via the Module Settings, and validated.<br/><br/>To obtain a license, please visit our website where you will need to create an account and <a href='http://www.modulevendor.example/my-account/my-new-module-licences?utm_source=psPageCache_Module&utm_medium=module&utm_campaign=psPageCache' target='_blank'>visit the license page</a>.";
                    
                        lic.Dispose();
                        return LicenceStatus.Invalid;
                    }
                    else
                    {
                        // license service is unavailable (offline)
                        message = "";
                        // An unreachable service is reported as Valid with an empty message; the
                        // result is not cached, so the next call tries the service again.
                        lic.Dispose();

                        return LicenceStatus.Valid;
                    }
                }
                else
                {
                    // An evaluation stores its message under both keys, which is what makes the
                    // cached path above return Evaluation on later calls.
                    if (lic.IsEvaluationLicense())
                    {
                        // For example, 12 remaining days gives a message ending "has 12 days left
                        // to run."
                        message = "<strong>Important!</strong> The module is an evaluation version and has " + lic.RemainingUsageDays + " days left to run.";
                        DotNetNuke.Common.Utilities.DataCache.SetCache(cacheNameMessage, message, DateTime.Now.AddHours(cacheTimeHours));
                        DotNetNuke.Common.Utilities.DataCache.SetCache(cacheName, message, DateTime.Now.AddHours(cacheTimeHours));
                        lic.Dispose();
                        return LicenceStatus.Evaluation;
                    }
                    // A full license caches the empty message under the check key only, so the
                    // cached path later returns Valid.
                    DotNetNuke.Common.Utilities.DataCache.SetCache(cacheName, message, DateTime.Now.AddHours(cacheTimeHours));
                }
                lic.Dispose();
                return LicenceStatus.Valid;
            }
            catch (Exception e)
            {
                // Any exception ends as Invalid with a generic message; the exception is tagged
                // but neither rethrown nor logged here.
                e.Data.Add("License", "License Validate Failure");
                message = "<strong>Important!</strong> License Validate Failure.";
                return LicenceStatus.Invalid;
            }
        }

        /// <summary>
        /// Exchanges Serial for a license through the service and saves it to the license file.
        /// Only the check cache key is cleared, and licenseKey is set only on success.
        /// </summary>
        public bool ValidateSerial(ref string licenseKey)
        {
            CryptoLicenseCustom lic = new CryptoLicenseCustom(validationKey);
            setupLicense(ref lic);
            DotNetNuke.Common.Utilities.DataCache.RemoveCache(Name + "licenseCheck");
            try
            {
                LogicNP.CryptoLicensing.SerialValidationResult result = lic.GetLicenseFromSerial(Serial);

                // No license code means the serial produced nothing; the stored license is removed
                // and the thrown exception lands in the catch below, which returns false.
                if (string.IsNullOrEmpty(lic.LicenseCode))
                {
                    lic.Remove();
                    throw new Exception();
                }
                if (result != LogicNP.CryptoLicensing.SerialValidationResult.SerialValidated)
                {
                    return false;
                }
                if (lic.Status != LogicNP.CryptoLicensing.LicenseStatus.OK)
                {
                    return false;
                }
                // The license is saved only after both the serial result and the license status
                // have passed.
                lic.Save();
                licenseKey = lic.LicenseCode;
                return true;
            }
            catch (Exception e)
            {
                e.Data.Add("License", "License Validate Failure");
                return false;
            }
        }

        /// <summary>
        /// A null or empty deactivation response means failure and keeps the stored license;
        /// otherwise the license is removed and the check cache key cleared. Exceptions from Load
        /// or Deactivate are not caught here and reach the caller.
        /// </summary>
        public bool DeactivateLicense()
        {
            CryptoLicenseCustom lic = new CryptoLicenseCustom(validationKey);
            setupLicense(ref lic);
            lic.Load();

            if (string.IsNullOrEmpty(lic.Deactivate()))
            {
                return false;
            }
            lic.Remove();

            DotNetNuke.Common.Utilities.DataCache.RemoveCache(Name + "licenseCheck");
            return true;
        }

        /// <summary>
        /// Replaces lic with a fresh object tied to the validation key, so the caller's instance is
        /// discarded; on success the evaluation license is saved and left in lic for the caller to
        /// read.
        /// </summary>
        public bool GetEvaluationLicense(ref CryptoLicenseCustom lic)
        {
            lic = new CryptoLicenseCustom(validationKey);
            setupLicense(ref lic);

            if (lic.GetLicenseFromProfile("Evaluation 30 days", ""))
            {
                lic.Save();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Copies the string's raw UTF-16 code units, two bytes per character in memory order: "ab"
        /// becomes 4 bytes.
        /// </summary>
        private static byte[] GetBytes(string str)
        {
            byte[] b = new byte[str.Length * sizeof(char)];
            Buffer.BlockCopy(str.ToCharArray(), 0, b, 0, b.Length);
            return b;
        }

        /// <summary>
        /// Points the license at the service and at file storage under the current portal's home
        /// directory, creating the psLicensing folder if needed. It needs HttpContext.Current and
        /// the current portal settings, so it works only inside a request. For example, Name
        /// psPageCache gives psLicensing\psPageCache.lic and a settings file named
        /// psPageCache_settings.xml.
        /// </summary>
        protected void setupLicense(ref CryptoLicenseCustom lic)
        {
            lic.LicenseServiceURL = validationURL;
            lic.LicenseServiceSettingsFilePath = LicenseValidation.LicenseServiceSettingsFilePath + Name + "_settings.xml";
            lic.StorageMode = LogicNP.CryptoLicensing.LicenseStorageMode.FileStorage;
            
            string licensingPath = HttpContext.Current.Server.MapPath(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings().HomeDirectory) + "psLicensing\\";

            if (!System.IO.Directory.Exists(licensingPath))
                System.IO.Directory.CreateDirectory(licensingPath);
            lic.FileStoragePath = licensingPath + Name + ".lic";
        }

        /// <summary>
        /// Builds an HTML summary from the stored license file for the settings page.
        /// </summary>
        public string getLicenseSummary()
        {
            string summaryString = string.Empty;
            CryptoLicenseCustom lic = new CryptoLicenseCustom(validationKey);
            setupLicense(ref lic);
            
            // This plain instance serves only to turn a non-OK status into its exception text.
            LogicNP.CryptoLicensing.CryptoLicense license = new LogicNP.CryptoLicensing.CryptoLicense();
            lic.Load();

            lic.StorageMode = LogicNP.CryptoLicensing.LicenseStorageMode.NoStorage;

            
            summaryString += "<strong>License details</strong><br />";
            summaryString += "License status: " + lic.Status.ToString() + "<br />";

            if (lic.Status != LogicNP.CryptoLicensing.LicenseStatus.OK)
            {
                Exception e = license.GetStatusException(lic.Status);
                if (e != null)
                {
                    // The inner exception is appended as text; a null inner exception adds only
                    // the prefix.
                    summaryString += "** " + e.InnerException + "<br />";
                }
            }
            summaryString += "Licensed to: " + lic.UserData + "<br />";

            if (lic.IsEvaluationLicense())
            {
                // The days line is skipped for this value, while the expiry date is shown
                // regardless.
                if (lic.RemainingUsageDays != 32767)
                    summaryString += "License evaluation days left: " + lic.RemainingUsageDays + "<br />";
                summaryString += "License exipry date: " + lic.DateExpires + "<br />";
            }
            else
            {
                summaryString += "License expires: " + lic.DateExpires.ToString() + "<br />";
                summaryString += "Lease expires: " + lic.LeaseExpires.ToString() + "<br />";
            }
            // Allowed domains arrive as one '#'-separated string, so "a.com#b.com" yields two
            // Licensed domain lines.
            if (lic.HasAllowedDomains)
            {
                foreach (string domain in lic.AllowedDomains.Split('#'))
                {
                    summaryString += "Licensed domain: " + domain + "<br />";
                }
            }
            else
            {
                summaryString += "No domain restrictions<br />";
            }

            return summaryString;
        }
    }


    /// <summary>
    /// License subclass that keeps evaluation data in psPageCache.eval inside the same psLicensing
    /// folder, with that fixed file name whatever the module Name is.
    /// </summary>
    public class CryptoLicenseCustom : LogicNP.CryptoLicensing.CryptoLicense
    {
        /// <summary>
        /// Field initialisers run on every construction, so even the parameterless constructor
        /// needs an HTTP request with portal settings.
        /// </summary>
        private string path = HttpContext.Current.Server.MapPath(DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings().HomeDirectory) + "psLicensing\\";
        private string fileName = "psPageCache.eval";

        public CryptoLicenseCustom(string validationKey): base(validationKey)
        {
        
        }
        /// <summary>
        /// Used by GetEval; GetEvaluationLicense replaces this object before it is used.
        /// </summary>
        public CryptoLicenseCustom()
	    {
	    
	    }

        /// <summary>
        /// Overwrites the evaluation file by deleting and recreating it; any I/O error is
        /// swallowed, so a failed write is not reported to the library.
        /// </summary>
        protected override void SaveEvaluationInfo(byte[] info)
        {
            try
            {
                if (!System.IO.Directory.Exists(path))
                    System.IO.Directory.CreateDirectory(path);

                if (System.IO.File.Exists(path + fileName))
                {
                    System.IO.File.Delete(path + fileName);
                }

                using (System.IO.FileStream fs = System.IO.File.Create(path + fileName))
                {
                    fs.Write(info, 0, info.Length);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Returns the whole evaluation file, or null when it is missing or cannot be read.
        /// </summary>
        protected override byte[] LoadEvaluationInfo()
        {
            try
            {
                return System.IO.File.ReadAllBytes(path + fileName);
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
