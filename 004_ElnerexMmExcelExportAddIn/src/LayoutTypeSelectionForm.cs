/*
 * Dialog where the user picks an export layout and sets the header, task info, floating topic and
 * custom property options. Each change is written straight into the settings held in _settings.
 * Initialize must run after construction and before ShowDialog, and the caller reads
 * ExportSettings afterwards. The dialog has a collapsed and an expanded state: ExpandDialog shows
 * or hides the extra option boxes and resizes the form by the gap between two group boxes. That
 * state is read from the current user's registry and written back only on Export. Locked options
 * keep their check boxes disabled in both states.
 */
using System;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Elnerex.MmExcelExportAddIn
{
    internal partial class LayoutTypeSelectionForm : Form
    {
        /// <summary>
        /// The settings being edited; every option handler writes into this field, and
        /// ExportSettings returns it.
        /// </summary>
        private ExcelExportAddInExportSettings _settings;
        private LockableOptions _lockedOptions;
        /// <summary>
        /// True while the extra options section is shown. It is read from the registry in
        /// Initialize and changed by the More and Less buttons.
        /// </summary>
        private bool _expanded;
        /// <summary>
        /// Form height captured in Initialize before any collapse. ExpandDialog uses it to tell
        /// whether the form is already at full height.
        /// </summary>
        private int _maxHeight;

        #region Construction and Initialization

        public LayoutTypeSelectionForm()
        {
            InitializeComponent();
            // Resource texts are applied after InitializeComponent, so they replace any text the
            // designer resources set.
            InitializeResources();
        }

        public ExcelExportAddInExportSettings ExportSettings
        {
            get { return _settings; }
        }

        /// <summary>
        /// Initializes the dialog from the given settings and locked options.
        /// </summary>
        /// <param name="settings"></param>
        /// <param name="lockedOptions"></param>
        public void Initialize(ExcelExportAddInExportSettings settings, LockableOptions lockedOptions)
        {
            // These two fields are assigned first because the Checked assignments below raise the
            // change handlers, which write back into _settings, and ExpandDialog reads both
            // fields.
            _settings = settings;
            _lockedOptions = lockedOptions;
            // Height is captured before ExpandDialog can shrink the form, so it records the full
            // designer height.
            _maxHeight = this.Height;
            _expanded = ReadExpandedStateStatusFromRegistry();
            headerCheckBox.Checked = settings.AddHeader;
            floatingTopicsCheckBox.Checked = settings.IncludeFloatingTopics;
            customPropertiesCheckBox.Checked = settings.AddCustomProperties;

            if (_settings.EnableTaskInfoExport)
            {
                taskInfoCheckBox.Visible = true;
                taskInfoCheckBox.Checked = settings.AddTaskInfo;
            }
            else
            {
                // With task info export disabled the box is hidden, disabled and unchecked, and
                // its handler then stores AddTaskInfo as false.
                taskInfoCheckBox.Visible = false;
                taskInfoCheckBox.Enabled = false;
                taskInfoCheckBox.Checked = false;
            }
            ExpandDialog();

            UpdateLayoutControls();
            UpdateLockableControls();
        }

        #endregion

        #region Private

        /// <summary>
        /// Updates the layout controls from settings.LayoutType
        /// </summary>
        private void UpdateLayoutControls()
        {
            // Setting a radio button's Checked here raises its CheckedChanged handler, which
            // writes the same LayoutType back and calls this method again. The second assignment
            // changes nothing, so the recursion stops after one level. A LayoutType matching none
            // of the three leaves all controls as they were.
            if (_settings.LayoutType == LayoutType.OutlinedLayout)
            {
                outlineFormattingRadioButton.Checked = true;
                layoutInfoTextBox.Text = MmExcelExportAddIn.OutlineLayoutHelpString;
                previewPictureBox.Image = MmExcelExportAddIn.ExportCSVOutline;
            }
            else
                if (_settings.LayoutType == LayoutType.TableLayout)
                {
                    tableFormattingRadioButton.Checked = true;
                    layoutInfoTextBox.Text = MmExcelExportAddIn.TableLayoutHelpString;
                    previewPictureBox.Image = MmExcelExportAddIn.ExportCSVTable;
                }
                else
                    if (_settings.LayoutType == LayoutType.PivotLayout)
                    {
                        pivotFormattingRadioButton.Checked = true;
                        layoutInfoTextBox.Text = MmExcelExportAddIn.PivotLayoutHelpString;
                        previewPictureBox.Image = MmExcelExportAddIn.ExportCSVPivot;
                    }
        }

        /// <summary>
        /// Updates settings.LayoutType
        /// </summary>
        private void outlineFormattingRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            // Unchecking also raises CheckedChanged, so only the button that became checked
            // updates the layout.
            if (outlineFormattingRadioButton.Checked)
            {
                _settings.LayoutType = LayoutType.OutlinedLayout;
                UpdateLayoutControls();
            }
        }

        /// <summary>
        /// Updates settings.LayoutType
        /// </summary>
        private void tableFormattingRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            if (tableFormattingRadioButton.Checked)
            {
                _settings.LayoutType = LayoutType.TableLayout;
                UpdateLayoutControls();
            }
        }

        /// <summary>
        /// Updates settings.LayoutType
        /// </summary>
        private void pivotFormattingRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            if (pivotFormattingRadioButton.Checked)
            {
                _settings.LayoutType = LayoutType.PivotLayout;
                UpdateLayoutControls();
            }
        }

        /// <summary>
        /// Updates settings.AddHeader
        /// </summary>
        private void headerCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            _settings.AddHeader = headerCheckBox.Checked;
        }

        /// <summary>
        /// Updates settings.AddTaskInfo
        /// </summary>
        private void taskInfoCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            _settings.AddTaskInfo = taskInfoCheckBox.Checked;
        }

        /// <summary>
        /// Updates settings.IncludeFloatingTopics
        /// </summary>
        private void floatingTopicsCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            _settings.IncludeFloatingTopics = floatingTopicsCheckBox.Checked;
        }

        /// <summary>
        /// Updates settings.AddCustomProperties
        /// </summary>
        private void customPropertiesCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            _settings.AddCustomProperties = customPropertiesCheckBox.Checked;
        }

        /// <summary>
        ///  Update this dialog when toggling Simple/Detailed button
        /// </summary>
        private void ExpandDialog()
        {
            // get height difference between two states of the form (simple/detailed)
            int formHeight = 0;

            // The height change is the gap between the tops of the two group boxes. With
            // moreOptionsGroupBox at 150 and bottomGroupBox at 300, collapsing gives -150 and
            // expanding gives +150. Expanding while the height still equals _maxHeight, as on
            // first display in the expanded state, gives 0, so the form never grows past its full
            // size.
            if (_expanded)
            {
                // if dialog was already expanded to the maximum, we won't change its height
                formHeight = _maxHeight == this.Height ? 0 : bottomGroupBox.Top - moreOptionsGroupBox.Top;
            }
            else
            {
                formHeight = moreOptionsGroupBox.Top - bottomGroupBox.Top;
            }

            moreOptionLabel.Visible = _expanded;
            lessButton.Enabled = lessButton.Visible = _expanded;

            headerCheckBox.Visible = _expanded;


            // Task info stays hidden whenever its export is disabled, even in the expanded state.
            taskInfoCheckBox.Visible = _settings.EnableTaskInfoExport && _expanded;

            floatingTopicsCheckBox.Visible = _expanded;

            // Enabled states are recomputed here, so collapsing disables the hidden boxes and
            // expanding re-enables only the unlocked ones.
            UpdateLockableControls();

            moreButton.Enabled = moreButton.Visible = !_expanded;

            // enlarge / shrink form to expand / collapse section
            if (formHeight != 0)
            {
                // Both size limits are set to the minimum size shifted by the same delta, which
                // pins the form to the current state's height.
                System.Drawing.Size formSize = MinimumSize;
                formSize.Height += formHeight;
                MinimumSize = this.MaximumSize = formSize;

                this.Height += formHeight;
            }

            // if dialog not fit within working area -> move dialog up to display it properly
            if (_expanded)
            {
                // When expanded, a bottom edge past the primary screen's working area is pulled
                // back up. With a working-area height of 1040 the last row is 1039, so a Bottom of
                // 1100 gives freeSpace -61 and moves the form up 61 pixels.
                int lastDesktopLocationY = Screen.PrimaryScreen.WorkingArea.Height - 1;
                int freeSpace = lastDesktopLocationY - this.Bottom;
                if (freeSpace < 0)
                {
                    this.Top = this.Top + freeSpace;
                }
            }
        }

        private void lessButton_Click(object sender, EventArgs e)
        {
            _expanded = false;
            ExpandDialog();
        }

        private void moreButton_Click(object sender, EventArgs e)
        {
            _expanded = true;
            ExpandDialog();
        }

        private void exportButton_Click(object sender, EventArgs e)
        {
            // The expanded state is saved only on Export, so closing with Cancel leaves the stored
            // state unchanged.
            WriteExpandedStateStatusToRegistry(_expanded);
        }

        private static string GetRegistryKeyString()
        {
            // Both registry helpers use the Settings subkey of the add-in key under
            // HKEY_CURRENT_USER.
            return ExceExportAddInUtilities.GetAddInRegistryKey() + @"\Settings";
        }

        private static bool ReadExpandedStateStatusFromRegistry()
        {
            bool flag = false;
            string name = GetRegistryKeyString();
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(name))
            {
                if (key != null)
                {
                    // Only bit 0 of the stored value is read; a missing key or value means
                    // collapsed.
                    object formState = key.GetValue("LayoutFormState");
                    if (formState != null)
                    {
                        // bitflag stored in registry
                        flag = ((int) formState & 1) != 0;
                    }
                }
            }
            return flag;
        }

        private static void WriteExpandedStateStatusToRegistry(bool expanded)
        {
            // bitflag to be stored in registry
            string name = GetRegistryKeyString();
            // CreateSubKey opens the key or creates it, and the value is written as 1 for expanded
            // or 0 for collapsed.
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(name))
            {
                if (key != null)
                {
                    key.SetValue("LayoutFormState", expanded ? 1 : 0);
                }
            }
        }

        /// <summary>
        /// Enables the option check boxes according to the locked options.
        /// </summary>
        private void UpdateLockableControls()
        {
            // this is called in the context of initializing the instance so it should be OK to secure check LockableOptions and update check boxes here,
            // instead of having to expose explicit property types
            if (_expanded)
            {
                // Each box is enabled only when its flag is clear in _lockedOptions. For example,
                // with FloatingTopics locked, floatingTopicsCheckBox stays disabled while the
                // header box stays editable. The custom properties box is affected neither by
                // locks nor by the collapsed state.
                headerCheckBox.Enabled = (_lockedOptions & LockableOptions.Header) == 0;

                taskInfoCheckBox.Enabled = _settings.EnableTaskInfoExport && (_lockedOptions & LockableOptions.TaskInfo) == 0;

                floatingTopicsCheckBox.Enabled = (_lockedOptions & LockableOptions.FloatingTopics) == 0;
            }
            else
            {
                // When collapsed, all three lockable boxes are disabled whatever the locks say.
                headerCheckBox.Enabled = taskInfoCheckBox.Enabled = floatingTopicsCheckBox.Enabled = false;
            }
        }

        #endregion

        #region Localization
        private void InitializeResources()
        {
            // Layout is suspended while the texts change, and it is resumed without an immediate
            // layout pass.
            SuspendLayout();

            Text = MmExcelExportAddIn.ResourceManager.GetString("ExportDialogTtile");
            cancelButton.Text = MmExcelExportAddIn.ResourceManager.GetString("CancelButtonText");
            exportButton.Text = MmExcelExportAddIn.ResourceManager.GetString("ExportButtonText");
            moreOptionLabel.Text = MmExcelExportAddIn.ResourceManager.GetString("MoreOptionsLabelText");
            layoutLabel.Text = MmExcelExportAddIn.ResourceManager.GetString("LayoutLabelText");

            moreButton.Text = MmExcelExportAddIn.ResourceManager.GetString("MoreButtonText");;
            lessButton.Text = MmExcelExportAddIn.ResourceManager.GetString("LessButtonText");
            outlineFormattingRadioButton.Text = MmExcelExportAddIn.ResourceManager.GetString("OutlineFormattingRadioButtonText");
            tableFormattingRadioButton.Text = MmExcelExportAddIn.ResourceManager.GetString("TableFormattingRadioButtonText");
            pivotFormattingRadioButton.Text = MmExcelExportAddIn.ResourceManager.GetString("PivotFormattingRadioButtonText");
            headerCheckBox.Text = MmExcelExportAddIn.ResourceManager.GetString("HeaderCheckBoxText");
            taskInfoCheckBox.Text = MmExcelExportAddIn.ResourceManager.GetString("TaskInfoCheckBoxText");
            customPropertiesCheckBox.Text = MmExcelExportAddIn.ResourceManager.GetString("CustomPropertiesCheckBoxText");
            floatingTopicsCheckBox.Text = MmExcelExportAddIn.ResourceManager.GetString("FloatingTopicsCheckBoxText");

            ResumeLayout(false);
        }
        #endregion
    }
}
