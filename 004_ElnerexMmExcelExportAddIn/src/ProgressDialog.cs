/*
 * Shows the progress of an export that runs on a BackgroundWorker and, once the work ends, lets
 * the user close the dialog or open the result. The caller must call Initialize before ShowDialog,
 * because ShowDialog blocks and the worker is only started from OnShown. Worker progress and
 * completion events update the text boxes, the bar and the button set. The button clicks only
 * record a UserSelectedOption, which the caller reads after ShowDialog returns.
 */
namespace Elnerex.MmExcelExportAddIn
{
   using System;
   using System.ComponentModel;
   using Elnerex.MmExcelExportAddIn.Resources;

   /// <summary>
   /// A dialog showing the progress of an export running in a background worker.
   /// </summary>
   internal class ProgressDialog : System.Windows.Forms.Form
   {
      /// <summary>
      /// Cancelled is the first member, so it is the default of _userSelectedOption. A dialog left
      /// through the close button therefore reports Cancelled, and the caller opens nothing.
      /// </summary>
      public enum UserSelectedOption
      {
	 Cancelled,
	 OpenFolder,
	 OpenDocument
      };

      /// <summary>
      /// constructor
      /// </summary>
      public ProgressDialog()
      {
         InitializeComponent();
         InitializeResources();
      }

      /// <summary>
      /// gets or sets a flag whether the open file and open folder buttons are available.
      /// </summary>
      public bool IsOpenUiEnabled
      {
         get { return _isOpenUiEnabled; }
         set { _isOpenUiEnabled = value; }
      }

      /// <summary>
      /// gets the option the user selected.
      /// </summary>
      public UserSelectedOption UserSelection
      {
         get { return _userSelectedOption; }
      }

      /// <summary>
      /// Attaches the background worker whose progress is shown.
      /// </summary>
      /// <param name="backgroundWorker">background worker</param>
      public void Initialize(BackgroundWorker backgroundWorker)
      {
         if (backgroundWorker != null)
         {
            _backgroundWorker = backgroundWorker;
            // Both handlers are attached before OnShown calls RunWorkerAsync, so no progress or
            // completion event can be missed.
            _backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(OnCompleted);
            _backgroundWorker.ProgressChanged += new ProgressChangedEventHandler(WorkerProgressChanged);
         }
      }

      /// <summary>
      /// Switches the buttons once the work is completed.
      /// </summary>
      private void OnCompleted(object sender, RunWorkerCompletedEventArgs e)
      {
         // This runs for any ending, including cancellation or a failed export: the cancel button
         // is replaced by close and, only when enabled, the two open buttons.
         cancelButton.Enabled = false;
         cancelButton.Visible = false;
         if (_isOpenUiEnabled)
         {
            openButton.Visible = true;
            openButton.Enabled = true;
            openFolderButton.Visible = true;
            openFolderButton.Enabled = true;
         }
         closeButton.Visible = true;
         closeButton.Enabled = true;
      }

      /// <summary>
      /// Starts the background work when the dialog is shown.
      /// </summary>
      protected override void OnShown(EventArgs e)
      {
         base.OnShown(e);
         if (!_isOpenUiEnabled)
         {
            openButton.Visible = false;
            openFolderButton.Visible = false;
         }
         // The worker is started from the UI thread after the form is shown, so its
         // ProgressChanged and RunWorkerCompleted events are raised on that thread and may touch
         // the controls directly.
         if (_backgroundWorker != null)
         {
            _backgroundWorker.RunWorkerAsync();
         }
      }

      private void CancelButton_Click(object sender, EventArgs e)
      {
         // CancelAsync only sets CancellationPending, which the export checks between stages.
         // Because this button's DialogResult is Cancel, the modal dialog also closes on this
         // click.
         if (_backgroundWorker != null && _backgroundWorker.WorkerSupportsCancellation)
         {
            _backgroundWorker.CancelAsync();
         }
         _userSelectedOption = UserSelectedOption.Cancelled;
      }

      private void closeButton_Click(object sender, EventArgs e)
      {
         Close();
      }

      /// <summary>
      /// The button's DialogResult of OK closes the dialog, and the caller then opens the export's
      /// folder from UserSelection.
      /// </summary>
      private void openFolderButton_Click(object sender, EventArgs e)
      {
         _userSelectedOption = UserSelectedOption.OpenFolder;
      }

      private void openButton_Click(object sender, EventArgs e)
      {
         _userSelectedOption = UserSelectedOption.OpenDocument;
      }

      /// <summary>
      /// Shows the progress message and percentage.
      /// </summary>
      private void WorkerProgressChanged(object sender, ProgressChangedEventArgs e)
      {
         string message = e.UserState as string;
         if (message != null)
         {
            // A two-line message such as "stage text\nfile.csv" puts the stage in textBox1 and the
            // file name in textBox2. A one-line message leaves textBox2 unchanged.
            string[] lines = message.Split(new char[] { '\n' });
            textBox1.Text = lines[0];
            if (lines.GetLength(0) > 1)
            {
               textBox2.Text = lines[1];
            }
         }
         // The percentage is applied even when no message is sent. It must lie within the bar's
         // Minimum and Maximum, or the setter throws.
         progressBar.Value = e.ProgressPercentage;
      }

      protected override void Dispose(bool disposing)
      {
         if (disposing && components != null)
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProgressDialog));
         this.progressBar = new System.Windows.Forms.ProgressBar();
         this.cancelButton = new System.Windows.Forms.Button();
         this.closeButton = new System.Windows.Forms.Button();
         this.openFolderButton = new System.Windows.Forms.Button();
         this.openButton = new System.Windows.Forms.Button();
         this.textBox2 = new System.Windows.Forms.TextBox();
         this.textBox1 = new System.Windows.Forms.TextBox();
         this.SuspendLayout();
         // 
         // progressBar
         // 
         resources.ApplyResources(this.progressBar, "progressBar");
         this.progressBar.Name = "progressBar";
         // 
         // cancelButton
         // 
         resources.ApplyResources(this.cancelButton, "cancelButton");
         this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
         this.cancelButton.Name = "cancelButton";
         this.cancelButton.UseVisualStyleBackColor = true;
         this.cancelButton.Click += new System.EventHandler(this.CancelButton_Click);
         // 
         // closeButton
         // 
         resources.ApplyResources(this.closeButton, "closeButton");
         this.closeButton.DialogResult = System.Windows.Forms.DialogResult.OK;
         this.closeButton.Name = "closeButton";
         this.closeButton.UseVisualStyleBackColor = true;
         this.closeButton.Click += new System.EventHandler(this.closeButton_Click);
         // 
         // openFolderButton
         // 
         resources.ApplyResources(this.openFolderButton, "openFolderButton");
         this.openFolderButton.DialogResult = System.Windows.Forms.DialogResult.OK;
         this.openFolderButton.Name = "openFolderButton";
         this.openFolderButton.UseVisualStyleBackColor = true;
         this.openFolderButton.Click += new System.EventHandler(this.openFolderButton_Click);
         // 
         // openButton
         // 
         resources.ApplyResources(this.openButton, "openButton");
         this.openButton.DialogResult = System.Windows.Forms.DialogResult.OK;
         this.openButton.Name = "openButton";
         this.openButton.UseVisualStyleBackColor = true;
         this.openButton.Click += new System.EventHandler(this.openButton_Click);
         // 
         // textBox2
         // 
         resources.ApplyResources(this.textBox2, "textBox2");
         this.textBox2.BorderStyle = System.Windows.Forms.BorderStyle.None;
         this.textBox2.Cursor = System.Windows.Forms.Cursors.No;
         this.textBox2.Name = "textBox2";
         this.textBox2.ReadOnly = true;
         this.textBox2.TabStop = false;
         // 
         // textBox1
         // 
         resources.ApplyResources(this.textBox1, "textBox1");
         this.textBox1.BorderStyle = System.Windows.Forms.BorderStyle.None;
         this.textBox1.Cursor = System.Windows.Forms.Cursors.No;
         this.textBox1.Name = "textBox1";
         this.textBox1.ReadOnly = true;
         this.textBox1.TabStop = false;
         // 
         // ProgressDialog
         //
         this.AcceptButton = this.closeButton;
         resources.ApplyResources(this, "$this");
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.Controls.Add(this.textBox1);
         this.Controls.Add(this.textBox2);
         this.Controls.Add(this.openButton);
         this.Controls.Add(this.openFolderButton);
         this.Controls.Add(this.cancelButton);
         this.Controls.Add(this.progressBar);
         this.Controls.Add(this.closeButton);
         this.MaximizeBox = false;
         this.MinimizeBox = false;
         this.Name = "ProgressDialog";
         this.ShowIcon = false;
         this.ShowInTaskbar = false;
         this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
         this.TopMost = true;
         this.ResumeLayout(false);
         this.PerformLayout();
      }

      /// <summary>
      /// Sets the localized texts of the dialog.
      /// </summary>
      private void InitializeResources()
      {
         this.SuspendLayout();
         // These resource strings are set after InitializeComponent, so they replace any button
         // texts applied from the form's own resources.
         this.Text = MmExcelExportAddIn.ResourceManager.GetString("ProgressDialogTitle");
         this.cancelButton.Text = MmExcelExportAddIn.ResourceManager.GetString("CancelButtonText");
         this.closeButton.Text = MmExcelExportAddIn.ResourceManager.GetString("CloseButtonText");
         this.openFolderButton.Text = MmExcelExportAddIn.ResourceManager.GetString("OpenFolderButtonText");
         this.openButton.Text = MmExcelExportAddIn.ResourceManager.GetString("OpenButtonText");
         this.ResumeLayout(false);
      }

      /// <summary>
      /// flag whether the open buttons are available.
      /// </summary>
      private bool _isOpenUiEnabled;

      /// <summary>
      /// background worker doing the export.
      /// </summary>
      private BackgroundWorker _backgroundWorker;

      /// <summary>
      /// option selected by the user.
      /// </summary>
      private UserSelectedOption _userSelectedOption;

      private System.ComponentModel.IContainer components;
      private System.Windows.Forms.ProgressBar progressBar;
      private System.Windows.Forms.Button cancelButton;
      private System.Windows.Forms.Button closeButton;
      private System.Windows.Forms.Button openFolderButton;
      private System.Windows.Forms.Button openButton;
      private System.Windows.Forms.TextBox textBox2;
      private System.Windows.Forms.TextBox textBox1;
   }
}
