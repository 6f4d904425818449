/*
 * Decides in the background whether the add-in is enabled. doWork runs CheckLicenseKey, which
 * builds an AddInActivator and records only whether a valid license key exists. finished then
 * either marks the add-in enabled from that result or falls back to CheckActivation, which asks
 * the activator for its full status and logs it. _hasLicenseKey carries the result from the work
 * step to finished. Errors in either check are logged and shown to the user instead of being
 * thrown.
 */
using System;
using TelmeTro.MMActivation;

namespace TelmeTro.Utilities
{
    /// <summary>
    /// Checks for a valid purchased key in the background
    /// so that MindManager startup is faster.
    /// </summary>
    public class BackGroundActivator : SPAIBackGroundWorker
    {
        /// <summary>
        /// Stays false until finished or CheckActivation sets it; exposed read-only through
        /// IsEnabled.
        /// </summary>
        private bool _isEnabled;
        public bool IsEnabled
        {
            get { return _isEnabled; }
        }

        /// <summary>
        /// Written by CheckLicenseKey during doWork and read by finished to choose between enabling
        /// directly and the fuller activation check.
        /// </summary>
        private bool _hasLicenseKey;

        #region Registry Paths
        private readonly string _addInSettingsRegPath = @"Software\Elnerex\MindManager\9\AddIns\Elnerex.TelmeTro.2";    
        /// <summary>
        /// These three pieces are joined in order (1 + 2 + 3) into one registry key path, which
        /// both checks pass to AddInActivator.
        /// </summary>
        private readonly string _activationRegPath1 = @"HKEY_CLASSES_ROOT\CLS";
        private readonly string _activationRegPath2 = @"ID\{7897F8F1-DDAC-48";
        private readonly string _activationRegPath3 = @"9E-A387-3BC5510CB87B}";
        #endregion

        public BackGroundActivator()
        {
            _logOperationDescription = "Checking SPAI activation state";
        }

        protected override void doWork()
        {            
            // Only records whether a key is valid; the decision to enable is left to finished.
            CheckLicenseKey();
        }

        protected override void finished()
        {
            // A valid key enables the add-in at once; otherwise CheckActivation sets _isEnabled
            // from the activator's status.
            if (_hasLicenseKey)
                _isEnabled = true;
            else
                CheckActivation();
        }

        private void CheckLicenseKey()
        {
            AddInActivator addInActivation = null;
           
            try
            {
                Logging.Log("Checking to see if Add In is enabled.");
                addInActivation = new AddInActivator(
                    MMAppContext.Instance.MMApp,
                    Elnerex.MindManager.Interop.MmLicense.mmLicensePublish,
                    Utils.GetAppName(),
                    _activationRegPath1 + _activationRegPath2 + _activationRegPath3,
                    _addInSettingsRegPath,
                    Res.AddInPurchaseUrl);

                // informs SPAI of  valid license key, but not SPAI activation id.
                _hasLicenseKey = addInActivation.HasValidLicenseKey(); 
            }
            catch (Exception ex)
            {
                // If an exception is thrown, _hasLicenseKey is not set here, so finished falls
                // through to CheckActivation.
                Logging.LogException(ex, "Error checking activation status.");
                UIMessaging.ShowErrorMsg(Utils.StringFormat(Res.ErrMsg_CheckingActivation,Utils.GetAppName(), ex.Message));
            }
        }

        /// <summary>
        /// Check to see if the License Key is enabled, does not require internet connection.
        /// </summary>
        public void CheckActivation()
        {
            AddInActivator addInActivation = null;
            try
            {
                Logging.Log("Checking to see if Add In is enabled.");
                addInActivation = new AddInActivator(
                    MMAppContext.Instance.MMApp,
                    Elnerex.MindManager.Interop.MmLicense.mmLicensePublish,
                    Utils.GetAppName(),
                    _activationRegPath1 + _activationRegPath2 + _activationRegPath3,
                    _addInSettingsRegPath,
                    Res.AddInPurchaseUrl);
                // The boolean result of CheckStatus becomes the enable flag directly.
                _isEnabled = addInActivation.CheckStatus(false);
                // The status text is used only for the log messages below.
                string activPurchaseState = addInActivation.ActivationStatus.ToString();
                if (_isEnabled)
                    Logging.Log("Add In is enabled.  Activation status is " + activPurchaseState);
                else
                    Logging.Log("Add In is NOT enabled.  Activation status is " + activPurchaseState);
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error checking activation status.");
                UIMessaging.ShowErrorMsg(Utils.StringFormat(Res.ErrMsg_CheckingActivation, Utils.GetAppName(), ex.Message));
            }
        }
    }
}
