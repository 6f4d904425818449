/*
 * Decides whether the add-in may run by asking an AddInLicensing object for the license and trial
 * state. It records the result as an activation status and, unless told to stay silent, shows a
 * trial or trial-expired dialog owned by the application's main window. CheckStatus is the entry
 * point: it sets the status, may call showTrialDialog (which can raise the status to Activated
 * when the user enters a valid key), and only then computes its return value. WindowWrapper turns
 * the application's integer window handle into the IWin32Window that the dialogs and the error
 * handler take.
 */
namespace TelmeTro.MMActivation
{
    using Elnerex.MindManager.Interop;
    using System;
    using System.Windows.Forms;
    using Application = Elnerex.MindManager.Interop.Application;

    /// <summary>
    /// Adapts a raw integer window handle so it can act as the owner of modal dialogs and error
    /// messages.
    /// </summary>
    internal sealed class WindowWrapper : IWin32Window
    {
        private int _hwnd;

        public WindowWrapper(int handle)
        {
            _hwnd = handle;
        }

        public IntPtr Handle
        {
            get
            {
                // Widens the stored int to IntPtr on each read, since the handle arrives as the
                // int the application's hWnd property supplies.
                return (IntPtr)_hwnd;
            }
        }
    }

    public class AddInActivator
    {
        private Application _mmApp;
        private AddInLicensing _addInLicensing;
        private bool _isEnabledOnError;
        private bool _warnWhenClearingLicenseKey;
        /// <summary>
        /// Holds the result of the last CheckStatus call; before any call it is the enum's default
        /// value.
        /// </summary>
        private AddInLicensing.AddInActivationStatus _activationStatus;
        private string _longAddInName = "";
        private string _addinName  = "";
        private string _installDateRegPath = "";
        private string _addInSettingsRegPath = "";

        public enum ActivationChoice
        {
            Unknown = 0,
            Continue = 1,
            EnterLicenseKey = 2
        }

        public AddInActivator(Application mmApp, MmLicense licenseType, string addinName, string installDateRegPath, string addInSettingsRegPath, string purchaseUrl)
        {
            _mmApp = mmApp;
            _addinName = addinName;
            // The long name pairs the company name from resources with the add-in name and is
            // passed to both trial dialogs and to Errors.
            _longAddInName = Res.Activation_CompanyName + " " + addinName;
            _installDateRegPath = installDateRegPath;
            _addInSettingsRegPath = addInSettingsRegPath;
            _addInLicensing = new AddInLicensing(_addInSettingsRegPath, _installDateRegPath, _mmApp, licenseType, purchaseUrl);
            // Errors.AddInName is static, so the last activator constructed decides the name that
            // every error report shows.
            Errors.AddInName = _longAddInName;
         }

        public AddInLicensing.AddInActivationStatus ActivationStatus
        {
            get { return _activationStatus; }
        }
        
         public bool EnableOnError 
        {
            get { return _isEnabledOnError; }
            set { _isEnabledOnError = value; }
        }
        
        public int DaysSinceInstalled
        {
            get { return _addInLicensing.DaysSinceInstalled; }
        }
        
        public bool RemindAboutTrialExpiration
        {
            get { return _addInLicensing.RemindAboutTrialExpiration; }
            set { _addInLicensing.RemindAboutTrialExpiration = value; }
        }
        
        public bool WarnWhenClearingLicenseKey
        {
            get { return _warnWhenClearingLicenseKey; }
            set { _warnWhenClearingLicenseKey = value; }
        }
		
		public string AddinName
		{
			get { return _addinName; }
			set { _addinName = value; }
		}
            
        public string PurchaseUrl
        {
            get { return _addInLicensing.PurchaseUrl; }
            set { _addInLicensing.PurchaseUrl = value; }
        }
        
        public bool CheckStatus(bool silent)
        {
            bool retval = false;

            try
            {
                // A valid key takes precedence over the trial state, so a licensed user never sees
                // a trial dialog, even during the trial period.
                if (_addInLicensing.HasValidLicenseKey)
                {
                    _activationStatus = AddInLicensing.AddInActivationStatus.Activated;
                }
                else if (_addInLicensing.IsInTrialPeriod)
                {
                    _activationStatus = AddInLicensing.AddInActivationStatus.TrialMode;
                    if (silent == false)
                    {
                        showTrialDialog(false);
                    }
                }
                else
                {
                    _activationStatus = AddInLicensing.AddInActivationStatus.TrialExpired;
                    // Only the expired case honours the reminder flag; during the trial the dialog
                    // always appears unless silent is true.
                    if ((_addInLicensing.RemindAboutTrialExpiration) && (silent == false))
                    {
                        showTrialDialog(true);
                    }
                }

                // This runs after any dialog. For example, a valid key entered in the expired
                // dialog turns TrialExpired into Activated, and the call returns true.
                if ( _activationStatus == AddInLicensing.AddInActivationStatus.Activated ||
                    _activationStatus == AddInLicensing.AddInActivationStatus.TrialMode)
                {
                    retval = true;
                }
            }
            catch (Exception ex)
            {
                Errors.HandleError(new WindowWrapper(_mmApp.hWnd), ex);
                _activationStatus = AddInLicensing.AddInActivationStatus.ErrorEncountered;
                // On failure the caller gets true only if EnableOnError was set; otherwise the
                // add-in is treated as not activated.
                if ( _isEnabledOnError )
                {
                    retval = true;
                }
            }

            return retval;
        }

        public void ClearLicense()
        {
            _addInLicensing.LicenseKey = "";
        }

        public bool HasValidLicenseKey()
        {
            return _addInLicensing.HasValidLicenseKey;
        }

        private void showTrialDialog(bool trialExpired)
        {
            TrialExpiredForm trialExpiredForm = null;
            IntrialForm inTrialForm = null;

            try
            {
				
                DialogResult result = DialogResult.Cancel;
                ActivationChoice choice = ActivationChoice.Unknown;

                // The reminder flag is checked again here, so an expired call with the flag off
                // would fall through to the in-trial form.
                if ((trialExpired) && (_addInLicensing.RemindAboutTrialExpiration))
                {
                    trialExpiredForm = new TrialExpiredForm(_addInLicensing, _addinName, _longAddInName);
                    result = trialExpiredForm.ShowDialog(new WindowWrapper(_mmApp.hWnd));
                    choice = trialExpiredForm.UserChoice;
                    // Ticking this option turns off expired reminders in AddInLicensing, so later
                    // CheckStatus calls skip the expired dialog.
                    if (trialExpiredForm.DontRemindMe)
                    {
                        _addInLicensing.RemindAboutTrialExpiration = false;
                    }
                }
                else
                {
                    inTrialForm = new IntrialForm(_addInLicensing, _addinName, _longAddInName);
                    result = inTrialForm.ShowDialog(new WindowWrapper(_mmApp.hWnd));
                    choice = inTrialForm.UserChoice;
                }

                // A Cancel result discards the user's choice; only a non-cancel result with
                // EnterLicenseKey can change the status.
                if (result != DialogResult.Cancel)
                {
                    switch (choice)
                    {
                        case (ActivationChoice.EnterLicenseKey):
                            {
                                // If the user selected "enter a license key" and then pressed OK,
                                // ask the AddInLicensing object whether the key stored in LicenseKey
                                // is valid. If it is, update _activationStatus to show that we have
                                // a valid key.
                                if (_addInLicensing.IsValidKey(_addInLicensing.LicenseKey))
                                {
                                    _activationStatus = AddInLicensing.AddInActivationStatus.Activated;
                                }
                                break;
                            }
                        // Continue and Unknown leave the status as CheckStatus set it.
                        default:
                            {
                                break;
                            }
                    }
                }
            }
            finally
            {
                trialExpiredForm = null;
                inTrialForm = null;
            }
        }
    }
}
