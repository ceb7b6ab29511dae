/*
 * Licenses the psCookieCompliancy module in DotNetNuke through CryptoLicensing, keeping the
 * license file and evaluation data under the current portal's home directory. Every public
 * LicenseValidation operation first builds a CryptoLicenseCustom and configures it through
 * setupLicense, which fixes the service URL, settings file and storage path from Name. Validate
 * loads the stored license, tries to renew an expired lease, and turns the library status into a
 * LicenceStatus with an HTML message. It caches only good results, per Name, for eight hours.
 * CheckLicense wraps Validate for module code, turning the status into a bool and optionally
 * showing the message on the module. ValidateSerial and DeactivateLicense clear that cache, so the
 * next Validate checks again.
 */
using System;
using System.IO;
using System.Net;
using System.Web;
using LogicNP.CryptoLicensing;
using DotNetNuke.Common;
using DotNetNuke.Tokens;
using DotNetNuke.Services.Log.EventLog;
using DotNetNuke.UI.Skins;
using DotNetNuke.UI.Skins.Controls;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Framework;
using DotNetNuke.Entities.Tabs;


namespace GaldeNo.Modules.psCookieCompliancy
{
    /// <summary>
    /// Provides client module licencing (module specific).
    /// </summary>
    public class LicenceMasterClientSkinObjectBase : DotNetNuke.UI.Skins.SkinObjectBase
    {
        #region Fields
        private string sharedResourceFile = Globals.ResolveUrl("~/DesktopModules/psCookieCompliancy/App_LocalResources/View.ascx.resx");
        #endregion

        #region Properties
        private int _PortalID;
        public int PortalId { get { return _PortalID; } set { _PortalID = value; } }
        #endregion

        protected override void OnInit(EventArgs e)
        {
            
        }
    }

    /// <summary>
    /// Provides client module licencing (module specific).
    /// </summary>
    public class LicenceMasterClientModuleBase : DotNetNuke.Entities.Modules.PortalModuleBase
    {
        #region Properties
        /// <summary>
        /// Returns the License Key of the current Module.
        /// </summary>
        protected string LicenceKey
        {
            get
            {
                ModuleController objModules = new ModuleController();
                // The settings come from the module that GetModuleByDefinition returns for this
                // portal and the fixed definition name, not from this instance's own ModuleId. The
                // variable named tmpTabID actually holds that module's ModuleID.
                int tmpTabID = objModules.GetModuleByDefinition(PortalId, "psCookieCompliancy").ModuleID;
                string tmpLicenseKey = (string)objModules.GetModuleSettings(tmpTabID)["LicenceKey"];
                return tmpLicenseKey;
            }
        }
        #endregion

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
        }
    }

    /// <summary>
    /// Provides license validation for associated module (general).
    /// </summary>
    public class LicenseValidation
    {
        #region Enums & Const
        private const string validationKey = "YOUR_VALIDATION_KEY";
        private const string validationURL = "http://licensing.vendor.example/Service.asmx";
        /// <summary>
        /// The placeholder is kept as written; setupLicense appends Name and "_settings.xml". For
        /// example, Name "psCookieCompliancy" gives
        /// %AppDomainAppPath%App_Data\psCookieCompliancy_settings.xml.
        /// </summary>
        private const string LicenseServiceSettingsFilePath = @"%AppDomainAppPath%App_Data\";
        /// <summary>
        /// Sets how long a Valid or Evaluation result stays cached before Validate contacts the
        /// license again.
        /// </summary>
        private const int cacheTimeHours = 8;

        public string licenseCode { get; set; }
        public string Serial { get; set; }
        public string Name { get; set; }
        private TimeSpan RenewLease = new TimeSpan(4, 0, 0, 0);

        /// <summary>
        /// The values are explicit, so Invalid, at 0, is also default(LicenceStatus).
        /// </summary>
        public enum LicenceStatus
        {
            Valid = 1,
            Invalid = 0,
            DomainInvalid = 2,
            Evaluation = 3,
            Expired = 4
        }
        #endregion

        #region Validate
        /// <summary>
        /// Returns the status and, through message, the text to show. On a cache hit no license
        /// object is created, so the cached path is the cheap one.
        /// </summary>
        public LicenceStatus Validate(ref string message)
        {
            try
            {
                // The keys are built from Name, so each module name has its own cache entries. For
                // example, Name "psCookieCompliancy" uses "psCookieCompliancylicenseCheck" and
                // "psCookieCompliancylicenseCheckMessage".
                string cache_License = this.Name + "licenseCheck";
                string cache_message = this.Name + "licenseCheckMessage";

                /* Cache settings */
                object cachekeyFileExists = DotNetNuke.Common.Utilities.DataCache.GetCache(cache_License);
                // Only successful checks are written to these keys (see the evaluation and valid
                // branches at the end). A hit on the license key therefore means Valid, unless a
                // message entry also exists, which marks an Evaluation result whose text is
                // returned again.
                if (cachekeyFileExists != null)
                {
                    if (DotNetNuke.Common.Utilities.DataCache.GetCache(cache_message) != null)
                    {
                        message = (DotNetNuke.Common.Utilities.DataCache.GetCache(cache_message)).ToString();
                        return LicenceStatus.Evaluation;
                    }
                    else
                        return LicenceStatus.Valid;
                }

                /* -------------------------------------------------------------------------------- */
                /* Setup The License */
                /* -------------------------------------------------------------------------------- */
                CryptoLicenseCustom iLicense = new CryptoLicenseCustom(validationKey);
                // Setup License Properties

                setupLicense(ref iLicense);

                /* -------------------------------------------------------------------------------- */
                /* Validate The License */
                /* -------------------------------------------------------------------------------- */
                iLicense.Load();

                // When the lease date has passed, the code tries to refresh the license from the
                // service and reset its status. If any of those calls throws, the code still
                // continues, and the status check below decides the result.
                if (iLicense.LeaseExpires < DateTime.Now)
                {
                        try
                        {
                            iLicense.UpdateLicense("");
                            iLicense.RenewLease();
                            iLicense.ResetStatus();
                        }
                        catch (Exception ex)
                        {
                        }
                }
                
                // This default is also the text that gets cached for a non-evaluation license.
                message = "valid";
                if (iLicense.Status != LogicNP.CryptoLicensing.LicenseStatus.OK)
                {
                    bool bOfflineMode = false;
                    // This first switch only decides whether a failure should count as "service
                    // unreachable". It acts on status 64 alone; every other status leaves
                    // bOfflineMode false.
                    switch ((int)iLicense.Status)
                    {
                        case 64:
                            Exception statusException = iLicense.GetStatusException(iLicense.Status);
                            try
                            {
                                if (statusException is WebException)
                                {
                                    // Response is null when no HTTP response arrived. Reading
                                    // StatusCode then throws, the catch below absorbs it, and
                                    // bOfflineMode stays false.
                                    HttpWebResponse webResponse = (HttpWebResponse)((WebException)statusException).Response;
                                    if (webResponse.StatusCode == HttpStatusCode.InternalServerError ||
                                        webResponse.StatusCode == HttpStatusCode.ServiceUnavailable ||
                                        webResponse.StatusCode == HttpStatusCode.RequestTimeout ||
                                        webResponse.StatusCode == HttpStatusCode.MethodNotAllowed)
                                    {
                                        bOfflineMode = true;
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                            }
                            break;
                    }

                    // In offline mode the license is reported Valid but nothing is cached, so the
                    // next call validates again.
                    if (!bOfflineMode)
                    {
                        switch ((int)iLicense.Status)
                        {
                            // The messages carry HTML because CheckLicense passes them straight to
                            // AddModuleMessage.
                            case 1048576:
                                message = "<strong>Important!</strong> The license does not include the website domain. Please <a href='https://www.vendor.example/my-account/my-new-module-licences?utm_source=ContentPro_Module&utm_medium=module&utm_campaign=ContentPro_RegisterLicence' target='_blank'>register the domain</a> and re-validate your license.";
                                iLicense.Dispose();
                                return LicenceStatus.DomainInvalid;
                            // These three status codes share the Expired message. Any other non-OK
                            // status falls to default and becomes Invalid.
                            case 26500:
                            case 128:
                            case 16:
                                message = "<strong>Important!</strong> This module has expired and is disabled until a purchased serial number has been entered, via the Module Settings, and validated.<br/><br/>To obtain a license, please visit our website where you will need to create an account and <a href='http://www.vendor.example/my-account/my-new-module-licences?utm_source=ContentPro_Module&utm_medium=module&utm_campaign=ContentPro' target='_blank'>visit the license page</a>.";
                                iLicense.Dispose();
                                return LicenceStatus.Expired;
                            default:
                                message = "<strong>Important!</strong> This module has not been licensed and is disabled until a valid serial number has been entered via the Module Settings, and validated.<br/><br/>To obtain a license, please visit our website where you will need to create an account and <a href='http://www.vendor.example/my-account/my-new-module-licences?utm_source=ContentPro_Module&utm_medium=module&utm_campaign=ContentPro' target='_blank'>visit the license page</a>.";
                                iLicense.Dispose();
                                return LicenceStatus.Invalid;
                        }
                    }
                    else
                    {
                        message = "valid";
                        iLicense.Dispose();
                        return LicenceStatus.Valid;
                    }
                }

                // The evaluation text goes under both keys. That is what lets the cached path
                // above return Evaluation together with the same text, including the day count
                // from when it was cached.
                if (iLicense.IsEvaluationLicense())
                {
                    message = "<strong>Important!</strong> The module is an evaluation version and has " + iLicense.RemainingUsageDays.ToString() + " days left to run.";
                    DotNetNuke.Common.Utilities.DataCache.SetCache(cache_message, message, System.DateTime.Now.AddHours(cacheTimeHours));
                    DotNetNuke.Common.Utilities.DataCache.SetCache(cache_License, message, System.DateTime.Now.AddHours(cacheTimeHours));
                    iLicense.Dispose();
                    return LicenceStatus.Evaluation;
                }
                else
                {
                    // Only the license key is set, with message "valid", so a later cache hit
                    // returns Valid.
                    DotNetNuke.Common.Utilities.DataCache.SetCache(cache_License, message, System.DateTime.Now.AddHours(cacheTimeHours));
                    iLicense.Dispose();
                    return LicenceStatus.Valid;
                }
            }
            catch (Exception exception)
            {
                // Any failure in the steps above ends as Invalid with a generic message, and
                // nothing is cached.
                exception.Data.Add("License", "License Validate Failure");
                message = "<strong>Important!</strong> License Validate Failure.";
                return LicenceStatus.Invalid;
            }
        }
        #endregion

        #region ValidateSerial
        /// <summary>
        /// The cache is cleared before the serial is checked, so the next Validate re-reads the
        /// license whatever the outcome. licenseKey is only assigned on success; on every other
        /// path it keeps the caller's value.
        /// </summary>
        public bool ValidateSerial(ref string licenseKey)
        {
            CryptoLicenseCustom iLicense = new CryptoLicenseCustom(validationKey);
            setupLicense(ref iLicense);
            DotNetNuke.Common.Utilities.DataCache.RemoveCache(this.Name + "licenseCheck");
            try
            {
                // Serial must be set on this instance before the call. Name must also be set,
                // because setupLicense uses it for the storage paths.
                SerialValidationResult result = iLicense.GetLicenseFromSerial(Serial);
                // With no license code, the stored license is removed and the throw sends control
                // to the catch, which returns false.
                if (string.IsNullOrEmpty(iLicense.LicenseCode))
                {
                    iLicense.Remove();
                    throw new Exception();
                }
                if (result == SerialValidationResult.OK)
                {
                    if (iLicense.Status == LogicNP.CryptoLicensing.LicenseStatus.OK)
                    {
                        // The license is saved to the file set up by setupLicense only when both
                        // the serial result and the license status are OK.
                        iLicense.Save();
                        licenseKey = iLicense.LicenseCode;
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            catch (Exception exception)
            {
                exception.Data.Add("License", "License Validate Failure");
                return false;
            }
        }
        #endregion

        #region DeactivateLicense
        /// <summary>
        /// If Deactivate returns an empty string, the method returns false and leaves the stored
        /// license and the cache as they were. Otherwise the license file is removed and the cached
        /// result dropped, so the next Validate reports the missing license.
        /// </summary>
        public bool DeactivateLicense()
        {
            CryptoLicenseCustom iLicense = new CryptoLicenseCustom(validationKey);
            setupLicense(ref iLicense);
            iLicense.Load();
            if (string.IsNullOrEmpty(iLicense.Deactivate()))
                return false;
            iLicense.Remove();
            DotNetNuke.Common.Utilities.DataCache.RemoveCache(this.Name + "licenseCheck");
            return true;
        }
        #endregion

        #region GetEvaluationLicense
        /// <summary>
        /// The caller's reference is replaced with a new, configured instance, so lic holds the new
        /// license even when false is returned. The profile is requested by the fixed name
        /// "Evaluation 30 days".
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
            else
                return false;
        }
        #endregion

        #region GetBytes
        private static byte[] GetBytes(string str)
        {
            byte[] bytes = new byte[str.Length * sizeof(char)];
            System.Buffer.BlockCopy(str.ToCharArray(), 0, bytes, 0, bytes.Length);
            return bytes;
        }
        #endregion

        #region setupLicense
        /// <summary>
        /// Needs HttpContext.Current and the current portal settings, so it only works during a web
        /// request. The license file goes to &lt;portal home&gt;\psLicensing\&lt;Name&gt;.lic; for
        /// example, Name "psCookieCompliancy" gives psLicensing\psCookieCompliancy.lic. The folder
        /// is created if it is missing, which is the same folder CryptoLicenseCustom uses for its
        /// evaluation file.
        /// </summary>
        protected void setupLicense(ref CryptoLicenseCustom lic)
        {
            // setup license premissions
            lic.LicenseServiceURL = validationURL;
            lic.LicenseServiceSettingsFilePath = LicenseServiceSettingsFilePath + this.Name + "_settings.xml";
            lic.StorageMode = (LicenseStorageMode)1;

            string filePath = HttpContext.Current.Server.MapPath(
                PortalController.Instance.GetCurrentPortalSettings().HomeDirectory);


            filePath = filePath + @"psLicensing\";
            if (!Directory.Exists(filePath)) // if it doesn't exist, create
                Directory.CreateDirectory(filePath);
            lic.FileStoragePath = filePath + this.Name + ".lic";
        }
        #endregion

        #region GetLicenseSummary
        /// <summary>
        /// Builds an HTML fragment of "label: value&lt;br /&gt;" lines from the stored license. It
        /// shows evaluation details or lease details, then the domain lines.
        /// </summary>
        public string getLicenseSummary()
        {
            string html = string.Empty;
            CryptoLicenseCustom iLicense = new CryptoLicenseCustom(validationKey);
            setupLicense(ref iLicense);
            iLicense.Load();
            html = html + "<strong>License details</strong><br />";
            html = html + "License status: " + iLicense.Status.ToString() + "<br />";
            html = html + "Licensed to: " + iLicense.UserData + "<br />";
            if (iLicense.IsEvaluationLicense())
            {
                // A RemainingUsageDays value equal to Int16.MaxValue is left out of the summary;
                // every other value is printed.
                if (iLicense.RemainingUsageDays != Int16.MaxValue)
                    html = html + "License evaluation days left: " + iLicense.RemainingUsageDays.ToString() + "<br />";
                html = html + "License exipry date: " + iLicense.DateExpires.ToString() + "<br />";
            }
            else
            {
                html = html + "License expires: " + iLicense.DateExpires.ToString() + "<br />";
                html = html + "Lease expires: " + iLicense.LeaseExpires.ToString() + "<br />";
            }
            if ((iLicense.HasAllowedDomains))
            {
                // AllowedDomains is split on '#', and each part gets its own line. For example,
                // "a.example#b.example" produces two "Licensed domain" lines.
                foreach (string domain in iLicense.AllowedDomains.Split(new char[] { '#' }))
                {
                    html = html + "Licensed domain: " + domain + "<br />";
                }
            }
            else
                html += "No domain restrictions<br />";
            return html;
        }
        #endregion

        #region CheckLicence
        /// <summary>
        /// A fresh LicenseValidation is used with only Name set, which is all that Validate and
        /// setupLicense read.
        /// </summary>
        public LicenceStatus CheckLicense(string name, ref string strLicenceMessage)
        {
            LicenseValidation license = new LicenseValidation();
            license.Name = name;
            return license.Validate(ref strLicenceMessage);
        }

        /// <summary>
        /// Maps the status to whether the module may run. Valid gives true. Evaluation also gives
        /// true, and its message is shown only in edit mode. Invalid, Expired and DomainInvalid
        /// give false and show a red or yellow message. For example, Evaluation outside edit mode
        /// returns true with no message.
        /// </summary>
        public bool CheckLicense(bool displayStatus, ref string strLicenceMessage, DotNetNuke.Entities.Modules.PortalModuleBase portalModuleBase)
        {
            LicenceStatus LicenceStatus;
            bool boolLicenceValid = false;
            // The module's DesktopModule name becomes the license Name. Without a module, the
            // fixed name "psCookieCompliancy" is used.
            LicenceStatus = CheckLicense(portalModuleBase != null ? portalModuleBase.ModuleConfiguration.DesktopModule.ModuleName : "psCookieCompliancy", ref strLicenceMessage);
            switch (LicenceStatus)
            {
                case LicenceStatus.Invalid:
                case LicenceStatus.Evaluation:
                case LicenceStatus.Expired:
                case LicenceStatus.DomainInvalid:
                    // AddModuleMessage needs a module control. Turning displayStatus off here
                    // means a null portalModuleBase is never passed to it.
                    if (portalModuleBase == null)// control is embedded and not in a module
                        displayStatus = false;
                    // Starting at true lets Evaluation, which has no case in the inner switch,
                    // stay valid. The other three cases set it back to false.
                    boolLicenceValid = true;
                    switch (LicenceStatus)
                    {
                        case LicenceStatus.Invalid:
                            if (displayStatus)
                                DotNetNuke.UI.Skins.Skin.AddModuleMessage(portalModuleBase, strLicenceMessage, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError);
                            boolLicenceValid = false;
                            break;
                        case LicenceStatus.Expired:
                            if (displayStatus)
                                DotNetNuke.UI.Skins.Skin.AddModuleMessage(portalModuleBase, strLicenceMessage, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.YellowWarning);
                            boolLicenceValid = false;
                            break;
                        case LicenceStatus.DomainInvalid:
                            if (displayStatus)
                                DotNetNuke.UI.Skins.Skin.AddModuleMessage(portalModuleBase, strLicenceMessage, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.YellowWarning);
                            boolLicenceValid = false;
                            break;
                    }
                    if (DotNetNuke.Common.Globals.IsEditMode() && LicenceStatus == LicenceStatus.Evaluation)
                    {
                        if (displayStatus)
                            DotNetNuke.UI.Skins.Skin.AddModuleMessage(portalModuleBase, strLicenceMessage, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.YellowWarning);
                        boolLicenceValid = true;
                    }
                    break;
                default:
                    boolLicenceValid = true;
                    break;
            }
            return boolLicenceValid;
        }
        #endregion
    }

    /// <summary>
    /// Support class for DotNetNuke implementation of Crypto License.
    /// </summary>
    public class CryptoLicenseCustom : CryptoLicense
    {
        #region IsMachineCodeValid
        public override bool IsMachineCodeValid()
        {
            // dot net nuke don't use machine code 
            // it's a bit anoying in provived condrol panels 
            return true;
        }
        #endregion

        #region SaveEvaluationInfo
        /// <summary>
        /// Evaluation data is written to the psLicensing folder under the portal home directory.
        /// Any existing file is deleted first, so the file holds only the latest bytes. Any failure
        /// is swallowed, so the library gets no error.
        /// </summary>
        protected override void SaveEvaluationInfo(byte[] info)
        {
            try
            {
                if (!Directory.Exists(path))
                {
                        Directory.CreateDirectory(path);
                }

                if (File.Exists(path + fileName))
                {
                    File.Delete(path + fileName);
                }
                using (FileStream s = File.Create(path + fileName))
                {
                    s.Write(info, 0, info.Length);
                }
            }
            catch (Exception ex)
            {
            }
        }
        #endregion

        #region LoadEvaluationInfo
        /// <summary>
        /// A missing or unreadable file yields null rather than an exception.
        /// </summary>
        protected override byte[] LoadEvaluationInfo()
        {
            try
            {
                return File.ReadAllBytes(path + fileName);
            }
            catch (Exception ex)
            {
                return null;
            }
        }
        #endregion

        #region Fields
        /// <summary>
        /// The path is computed when the object is built. Construction therefore needs
        /// HttpContext.Current and the current portal, just like setupLicense, which uses the same
        /// folder.
        /// </summary>
        private string path = HttpContext.Current.Server.MapPath(DotNetNuke.Framework.ServiceLocator<DotNetNuke.Entities.Portals.IPortalController, DotNetNuke.Entities.Portals.PortalController>.Instance.GetCurrentPortalSettings().HomeDirectory) +  @"psLicensing\";
        /// <summary>
        /// The name is fixed, not derived from Name, so all license names in a portal share one
        /// evaluation file.
        /// </summary>
        private string fileName = "psCookieCompliancy.eval";
        #endregion

        #region Constructors
        public CryptoLicenseCustom(string validationKey) : base(validationKey)
        {
        }
        public CryptoLicenseCustom()
        {
        }
        #endregion
    }
}
