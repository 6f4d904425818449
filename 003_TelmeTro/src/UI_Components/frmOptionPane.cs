/*
 * A borderless options form that moves add-in settings between Settings.Default and its controls.
 * The host calls LoadOptions to fill the controls, then StoreOptions to write them back, save them
 * and restart periodic refresh when its settings change. Site connections come from
 * AppSiteConnections.Connections and are edited through the embedded site connection manager. The
 * periodic refresh interval is stored in milliseconds but shown in whole minutes.
 */
using System;
using System.Windows.Forms;

using TelmeTro.SiteConnections;
using TelmeTro.Commands;
using TelmeTro.Properties;

namespace TelmeTro.UI_Components
{
    public partial class frmOptionPane : Form
    {
        public frmOptionPane()
        {
            InitializeComponent();

            // Only the font and localized texts are guarded here; any failure is logged and the
            // form still opens with the designer's texts.
            try
            {
                Font = Utils.GetDefaultDialogFont();

                loadResources();
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error initializing SPAI options form.");
            }
        }

        private bool _showSiteConnectionsOnly;
        public bool ShowSiteConnectionsOnly
        {
            get
            {
                return _showSiteConnectionsOnly;
            }
            set
            {
                _showSiteConnectionsOnly = value;
            }
        }

        public void LoadOptions()
        {
            // The manager needs its connections bound before InitializeUI builds its display.
            simpleSiteConnectionManager1.SiteConnections = AppSiteConnections.Connections;
            simpleSiteConnectionManager1.InitializeUI();
            chkUpdateOnBrowserClose.Visible = Settings.Default.ShowUpdateOnBrowserClose;
            // Each radio pair is set from one boolean setting, so exactly one button per pair ends
            // up checked.
            if (Settings.Default.DefaultItemURLIsEdit)
            {
                rbtnOpenItemInEditMode.Checked = true;
            }
            else
            {
                rbtnOpenItemInViewMode.Checked = true;
            }
            if (Settings.Default.CollapseNewMapParts)
            {
                rbtnCollapseTopic.Checked = true;
            }
            else
            {
                rbtnExpandTopic.Checked = true;
            }
            chkRefreshOnOpen.Checked = Settings.Default.RefreshOnMapOpen;
            chkEnablePeriodic.Checked = Settings.Default.PeriodicRefreshEnabled;
            chkUpdateOnBrowserClose.Checked = Settings.Default.UpdateOnBrowserClose;
            // The list is filled before Text is assigned, so the stored value can match one of the
            // listed items.
            populatePeriodicIntervals();
            // Zero means no interval has been saved and falls back to the first entry, 5 minutes;
            // otherwise 7200000 ms / 60000 shows as "120".
            if (Settings.Default.PeriodicRefreshInterval == 0)
            {
                cboPeriodicInterval.Text = _availableIntervals[0];
            }
            else
            {
                cboPeriodicInterval.Text = (Settings.Default.PeriodicRefreshInterval / 60000).ToString();
            }
            cboPeriodicInterval.DropDownStyle = ComboBoxStyle.DropDownList;
        }

        public void StoreOptions()
        {
            try
            {
                // Site connections are stored first and on their own path, so they are written
                // even if a later setting fails.
                AppSiteConnections.Store();

                // The comparison must run before the assignment below, or the setting would
                // already equal the checkbox and the warning could never show.
                if (Settings.Default.DefaultItemURLIsEdit != rbtnOpenItemInEditMode.Checked)
                {
                    UIMessaging.ShowMsg(Res.Options_ChangeOpenSettingWarning);
                }
                Settings.Default.DefaultItemURLIsEdit = rbtnOpenItemInEditMode.Checked;
                Settings.Default.CollapseNewMapParts = rbtnCollapseTopic.Checked;
                Settings.Default.RefreshOnMapOpen = chkRefreshOnOpen.Checked;
                // When the checkbox is hidden its value is ignored and the setting is forced off.
                if (chkUpdateOnBrowserClose.Visible)
                {
                    Settings.Default.UpdateOnBrowserClose = chkUpdateOnBrowserClose.Checked;
                }
                else
                {
                    Settings.Default.UpdateOnBrowserClose = false;
                }

                bool oldEnabledSetting = Settings.Default.PeriodicRefreshEnabled;
                bool newEnabledSetting = chkEnablePeriodic.Checked;
                int oldIntervalSetting = Settings.Default.PeriodicRefreshInterval;
                int newIntervalSetting = oldIntervalSetting;
                // A blank interval keeps the stored value. Otherwise minutes become milliseconds,
                // so "15" gives 900000.
                if (!Utils.IsBlank(cboPeriodicInterval.Text.Trim()))
                {
                    newIntervalSetting = Convert.ToInt32(cboPeriodicInterval.Text) * 60000;
                }
                // Refresh is stopped before the new values are written and then started again, so
                // the sync manager reads the new enabled state and interval.
                if (oldEnabledSetting != newEnabledSetting || oldIntervalSetting != newIntervalSetting)
                {
                    SyncManager.Instance.DisablePeriodicRefresh();
                    Settings.Default.PeriodicRefreshEnabled = newEnabledSetting;
                    Settings.Default.PeriodicRefreshInterval = newIntervalSetting;
                    SyncManager.Instance.InitializePeriodicRefresh();
                }
                // An exception earlier in the method, such as a non-numeric interval, skips this
                // Save, and the error goes to HandleException.
                Settings.Default.Save();
            }
            catch (Exception e)
            {
                ErrorHandling.HandleException(e, Utils.StringFormat(Res.ErrMsg_SubmitOptions, Utils.GetAppName(), e.Message), true);
            }
        }

        private void populatePeriodicIntervals()
        {
            // Clearing first keeps repeated LoadOptions calls from adding the intervals twice.
            cboPeriodicInterval.Items.Clear();
            foreach (string currAvailableInterval in _availableIntervals)
            {
                cboPeriodicInterval.Items.Add(currAvailableInterval);
            }
        }

        /// <summary>
        /// Replaces the designer's placeholder texts with resource strings.
        /// </summary>
        private void loadResources()
        {
            label3.Text = Res.OptionPane_SharePointSites;
            label1.Text = Res.OptionPane_OpenModePrompt;
            label2.Text = Res.OptionPane_DisplayOptionPrompt;
            rbtnCollapseTopic.Text = Res.OptionPane_DisplayOptionCollapsed;
            rbtnExpandTopic.Text = Res.OptionPane_DisplayOptionExpanded;
            rbtnOpenItemInViewMode.Text = Res.OptionPane_OpenModeView;
            rbtnOpenItemInEditMode.Text = Res.OptionPane_OpenModeEdit;
            btnShareSiteConnections.Text = Res.OptionPane_ShareSites;
            btnImportSiteConnections.Text = Res.OptionPane_ImportSites;
            chkEnablePeriodic.Text = Res.OptionPane_EnablePeriodicRefresh;
            chkRefreshOnOpen.Text = Res.OptionPane_RefreshOnOpen;
            lblPeriodicInterval.Text = Res.OptionPane_RefreshInterval;
            chkUpdateOnBrowserClose.Text = Res.OptionPane_UpdateOnBrowserClose;
        }

        /// <summary>
        /// The interval label and list are usable only while periodic refresh is checked.
        /// </summary>
        private void updatePeriodicFields()
        {
            lblPeriodicInterval.Enabled = chkEnablePeriodic.Checked;
            cboPeriodicInterval.Enabled = chkEnablePeriodic.Checked;
        }

        /// <summary>
        /// Interval choices in minutes, as display strings; the first entry is the default for an
        /// unset interval.
        /// </summary>
        private static string[] _availableIntervals = new string[] {"5", "15", "30", "60", "120"};

        private void frmOptionPane_Shown(object sender, EventArgs e)
        {
            // Binds the connection list again each time the form is shown.
            simpleSiteConnectionManager1.SiteConnections = AppSiteConnections.Connections;
        }

        private void btnAbout_Click(object sender, EventArgs e)
        {
            Utils.ShowAboutBox();
        }

        private void label3_DoubleClick(object sender, EventArgs e)
        {
            // Advanced options open only if Ctrl, Alt and Shift are all held during the
            // double-click.
            if ((ModifierKeys & Keys.Control) == Keys.Control
                && (ModifierKeys & Keys.Alt) == Keys.Alt
                && (ModifierKeys & Keys.Shift) == Keys.Shift)
            {
                Utils.ShowAdvancedOptions();
            }
        }

        private void btnShareSiteConnections_Click(object sender, EventArgs e)
        {
            try
            {
                // Failures are logged and shown to the user instead of being thrown out of the
                // click handler.
                simpleSiteConnectionManager1.Share();
            }
            catch (Exception ex)
            {
                Logging.LogException(ex);
                UIMessaging.ShowErrorMsg(Utils.StringFormat(Res.ErrMsg_SharingSCs, ex.Message));
            }
        }

        private void btnImportSiteConnections_Click(object sender, EventArgs e)
        {
            try
            {
                simpleSiteConnectionManager1.Import();
            }
            catch (Exception ex)
            {
                // The formatted message, not the exception object, is both logged and displayed.
                string errMsg = Utils.StringFormat(Res.ErrMsg_ImportingSCs, ex.Message);
                Logging.LogError(errMsg);
                UIMessaging.ShowErrorMsg(errMsg);
            }
        }

        private void chkEnablePeriodic_CheckedChanged(object sender, EventArgs e)
        {
            updatePeriodicFields();
        }

        private void lblPeriodicInterval_Click(object sender, EventArgs e)
        {

        }

        private void chkRefreshOnOpen_CheckedChanged(object sender, EventArgs e)
        {

        }
    }
}
