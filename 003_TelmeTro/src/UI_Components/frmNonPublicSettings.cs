using System;
using System.Windows.Forms;

using TelmeTro.Properties;

namespace TelmeTro.UI_Components
{
    /// <summary>
    /// The settings the option pane does not show: the activity window, the activity logs, the
    /// browser-close option and the empty-percent rule. Each box carries its setting's name; OK
    /// saves them, and the reporters read them at the next start.
    /// </summary>
    public partial class frmNonPublicSettings : Form
    {
        public frmNonPublicSettings()
        {
            InitializeComponent();

            Text = Utils.GetAppName();
            btnOK.Text = Res.Activation_OK;
            btnCancel.Text = Res.Wiz_Cancel;

            chkShowSyncActivityWindow.Checked = Settings.Default.ShowSyncActivityWindow;
            chkLogActivityToStandardLog.Checked = Settings.Default.LogActivityToStandardLog;
            chkLogActivityToXmlFile.Checked = Settings.Default.LogActivityToXmlFile;
            chkSaveXmlFileOnEveryUpdate.Checked = Settings.Default.SaveXmlFileOnEveryUpdate;
            chkLogVerbose.Checked = Settings.Default.LogVerbose;
            chkShowUpdateOnBrowserClose.Checked = Settings.Default.ShowUpdateOnBrowserClose;
            chkSPConversionNullPercentEqualsZero.Checked = Settings.Default.SPConversionNullPercentEqualsZero;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            Settings.Default.ShowSyncActivityWindow = chkShowSyncActivityWindow.Checked;
            Settings.Default.LogActivityToStandardLog = chkLogActivityToStandardLog.Checked;
            Settings.Default.LogActivityToXmlFile = chkLogActivityToXmlFile.Checked;
            Settings.Default.SaveXmlFileOnEveryUpdate = chkSaveXmlFileOnEveryUpdate.Checked;
            Settings.Default.LogVerbose = chkLogVerbose.Checked;
            Settings.Default.ShowUpdateOnBrowserClose = chkShowUpdateOnBrowserClose.Checked;
            Settings.Default.SPConversionNullPercentEqualsZero = chkSPConversionNullPercentEqualsZero.Checked;
            Settings.Default.Save();
        }
    }
}
