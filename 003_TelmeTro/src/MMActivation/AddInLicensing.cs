namespace TelmeTro.MMActivation
{
    using System;
    using Microsoft.Win32;
    using Elnerex.MindManager.Interop;

    /// <summary>
    /// The add-in's licence state, for AddInActivator. The trial follows the host's trial: it runs
    /// while the host answers that its trial has not expired. The licence key and the reminder
    /// choice are kept under the add-in's settings key in the user's registry. No key validation is
    /// held by this add-in, so no key is accepted. Every member answers without throwing.
    /// </summary>
    public class AddInLicensing
    {
        public enum AddInActivationStatus
        {
            Unknown = 0,
            Activated = 1,
            TrialMode = 2,
            TrialExpired = 3,
            ErrorEncountered = 4
        }

        private readonly string _settingsRegPath;
        private readonly string _installDateRegPath;
        private readonly Application _mmApp;
        private readonly MmLicense _licenseType;

        public AddInLicensing(string settingsRegPath, string installDateRegPath, Application mmApp, MmLicense licenseType, string purchaseUrl)
        {
            _settingsRegPath = settingsRegPath;
            _installDateRegPath = installDateRegPath;
            _mmApp = mmApp;
            _licenseType = licenseType;
            PurchaseUrl = purchaseUrl;
        }

        public string PurchaseUrl { get; set; }

        public string LicenseKey
        {
            get { return readSetting("LicenseKey", ""); }
            set { writeSetting("LicenseKey", value ?? ""); }
        }

        public bool RemindAboutTrialExpiration
        {
            get { return readSetting("RemindAboutTrialExpiration", "1") != "0"; }
            set { writeSetting("RemindAboutTrialExpiration", value ? "1" : "0"); }
        }

        /// <summary>Days since the install date the setup stored, 0 when none is stored.</summary>
        public int DaysSinceInstalled
        {
            get
            {
                try
                {
                    DateTime installed;
                    object value = Registry.GetValue(_installDateRegPath, "InstallDate", null);
                    if (value != null && DateTime.TryParse(value.ToString(), out installed))
                        return Math.Max(0, (DateTime.Today - installed.Date).Days);
                }
                catch (Exception ex)
                {
                    Logging.LogException(ex, "Error reading the install date.");
                }
                return 0;
            }
        }

        public bool IsInTrialPeriod
        {
            get
            {
                try { return !_mmApp.GetTrialExpired(); }
                catch (Exception ex)
                {
                    Logging.LogException(ex, "Error reading the trial state.");
                    return false;
                }
            }
        }

        public bool HasValidLicenseKey
        {
            get { return IsValidKey(LicenseKey); }
        }

        /// <summary>No key is accepted: this add-in holds no key validation.</summary>
        public bool IsValidKey(string key)
        {
            return false;
        }

        private string readSetting(string name, string defaultValue)
        {
            try
            {
                using (RegistryKey key = Registry.CurrentUser.OpenSubKey(_settingsRegPath))
                {
                    object value = key == null ? null : key.GetValue(name);
                    return value == null ? defaultValue : value.ToString();
                }
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error reading the add-in's licence settings.");
                return defaultValue;
            }
        }

        private void writeSetting(string name, string value)
        {
            try
            {
                using (RegistryKey key = Registry.CurrentUser.CreateSubKey(_settingsRegPath))
                {
                    key.SetValue(name, value);
                }
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error writing the add-in's licence settings.");
            }
        }
    }
}
