// Stand-in for the LogicNP.CryptoLicensing library (not served by any registry). It always refuses:
// no serial, key or evaluation profile yields a licence, and it never reports the licence service
// as unreachable. Only the members the modules call are here.
using System;
using System.IO;

namespace LogicNP.CryptoLicensing
{
    // The three modules name the statuses differently; all their names are here.
    public enum LicenseStatus
    {
        OK = 0, Valid = 0, NotLicensed = 1, Expired = 16, LicenseServiceError = 64, EvaluationExpired = 128,
        LeaseExpired = 8192, InvalidDomain = 1048576
    }

    public enum SerialValidationResult { OK = 0, SerialValidated = 0, Success = 0, Failed = 1 }

    public enum LicenseStorageMode { NoStorage = 0, FileStorage = 1, File = 1 }

    public partial class CryptoLicense : IDisposable
    {
        public CryptoLicense() { }
        public CryptoLicense(string validationKey) { }

        public string LicenseServiceURL { get; set; }
        public string LicenseServiceSettingsFilePath { get; set; }
        public LicenseStorageMode StorageMode { get; set; }
        public string FileStoragePath { get; set; }

        // Whatever is stored, loaded or given, nothing validates: the status stays "not licensed".
        public LicenseStatus Status { get { return LicenseStatus.NotLicensed; } }
        public string LicenseCode { get { return null; } }
        public string UserData { get { return ""; } }
        public DateTime LeaseExpires { get { return DateTime.MinValue; } }
        public DateTime DateExpires { get { return DateTime.MinValue; } }
        public short RemainingUsageDays { get { return 0; } }
        public bool HasAllowedDomains { get { return false; } }
        public string AllowedDomains { get { return ""; } }

        public virtual bool IsMachineCodeValid() { return false; }
        protected virtual void SaveEvaluationInfo(byte[] info) { }
        protected virtual byte[] LoadEvaluationInfo() { return null; }

        public bool Load() { return false; }
        public void UpdateLicense(string data) { }
        public void RenewLease() { }
        public void ResetStatus() { }
        public bool IsEvaluationLicense() { return false; }

        public Exception GetStatusException(LicenseStatus status)
        {
            return status == LicenseStatus.OK ? null : new Exception("No valid licence (" + status + ").");
        }

        public SerialValidationResult GetLicenseFromSerial(string serial) { return SerialValidationResult.Failed; }

        public bool GetLicenseFromProfile(string profileName, string userData) { return false; }

        // No licence is ever held, so there is nothing to save or deactivate.
        public void Save() { }
        public string Deactivate() { return ""; }

        public void Remove()
        {
            if (!string.IsNullOrEmpty(FileStoragePath) && File.Exists(FileStoragePath)) File.Delete(FileStoragePath);
        }

        public void Dispose() { }
    }
}
