namespace TelmeTro.UI_Components
{
    partial class frmNonPublicSettings
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.chkShowSyncActivityWindow = new System.Windows.Forms.CheckBox();
            this.chkLogActivityToStandardLog = new System.Windows.Forms.CheckBox();
            this.chkLogActivityToXmlFile = new System.Windows.Forms.CheckBox();
            this.chkSaveXmlFileOnEveryUpdate = new System.Windows.Forms.CheckBox();
            this.chkLogVerbose = new System.Windows.Forms.CheckBox();
            this.chkShowUpdateOnBrowserClose = new System.Windows.Forms.CheckBox();
            this.chkSPConversionNullPercentEqualsZero = new System.Windows.Forms.CheckBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // chkShowSyncActivityWindow
            // 
            this.chkShowSyncActivityWindow.AutoSize = true;
            this.chkShowSyncActivityWindow.Location = new System.Drawing.Point(12, 12);
            this.chkShowSyncActivityWindow.Name = "chkShowSyncActivityWindow";
            this.chkShowSyncActivityWindow.Size = new System.Drawing.Size(260, 17);
            this.chkShowSyncActivityWindow.TabIndex = 0;
            this.chkShowSyncActivityWindow.Text = "ShowSyncActivityWindow";
            this.chkShowSyncActivityWindow.UseVisualStyleBackColor = true;
            // 
            // chkLogActivityToStandardLog
            // 
            this.chkLogActivityToStandardLog.AutoSize = true;
            this.chkLogActivityToStandardLog.Location = new System.Drawing.Point(12, 35);
            this.chkLogActivityToStandardLog.Name = "chkLogActivityToStandardLog";
            this.chkLogActivityToStandardLog.Size = new System.Drawing.Size(260, 17);
            this.chkLogActivityToStandardLog.TabIndex = 1;
            this.chkLogActivityToStandardLog.Text = "LogActivityToStandardLog";
            this.chkLogActivityToStandardLog.UseVisualStyleBackColor = true;
            // 
            // chkLogActivityToXmlFile
            // 
            this.chkLogActivityToXmlFile.AutoSize = true;
            this.chkLogActivityToXmlFile.Location = new System.Drawing.Point(12, 58);
            this.chkLogActivityToXmlFile.Name = "chkLogActivityToXmlFile";
            this.chkLogActivityToXmlFile.Size = new System.Drawing.Size(260, 17);
            this.chkLogActivityToXmlFile.TabIndex = 2;
            this.chkLogActivityToXmlFile.Text = "LogActivityToXmlFile";
            this.chkLogActivityToXmlFile.UseVisualStyleBackColor = true;
            // 
            // chkSaveXmlFileOnEveryUpdate
            // 
            this.chkSaveXmlFileOnEveryUpdate.AutoSize = true;
            this.chkSaveXmlFileOnEveryUpdate.Location = new System.Drawing.Point(12, 81);
            this.chkSaveXmlFileOnEveryUpdate.Name = "chkSaveXmlFileOnEveryUpdate";
            this.chkSaveXmlFileOnEveryUpdate.Size = new System.Drawing.Size(260, 17);
            this.chkSaveXmlFileOnEveryUpdate.TabIndex = 3;
            this.chkSaveXmlFileOnEveryUpdate.Text = "SaveXmlFileOnEveryUpdate";
            this.chkSaveXmlFileOnEveryUpdate.UseVisualStyleBackColor = true;
            // 
            // chkLogVerbose
            // 
            this.chkLogVerbose.AutoSize = true;
            this.chkLogVerbose.Location = new System.Drawing.Point(12, 104);
            this.chkLogVerbose.Name = "chkLogVerbose";
            this.chkLogVerbose.Size = new System.Drawing.Size(260, 17);
            this.chkLogVerbose.TabIndex = 4;
            this.chkLogVerbose.Text = "LogVerbose";
            this.chkLogVerbose.UseVisualStyleBackColor = true;
            // 
            // chkShowUpdateOnBrowserClose
            // 
            this.chkShowUpdateOnBrowserClose.AutoSize = true;
            this.chkShowUpdateOnBrowserClose.Location = new System.Drawing.Point(12, 127);
            this.chkShowUpdateOnBrowserClose.Name = "chkShowUpdateOnBrowserClose";
            this.chkShowUpdateOnBrowserClose.Size = new System.Drawing.Size(260, 17);
            this.chkShowUpdateOnBrowserClose.TabIndex = 5;
            this.chkShowUpdateOnBrowserClose.Text = "ShowUpdateOnBrowserClose";
            this.chkShowUpdateOnBrowserClose.UseVisualStyleBackColor = true;
            // 
            // chkSPConversionNullPercentEqualsZero
            // 
            this.chkSPConversionNullPercentEqualsZero.AutoSize = true;
            this.chkSPConversionNullPercentEqualsZero.Location = new System.Drawing.Point(12, 150);
            this.chkSPConversionNullPercentEqualsZero.Name = "chkSPConversionNullPercentEqualsZero";
            this.chkSPConversionNullPercentEqualsZero.Size = new System.Drawing.Size(260, 17);
            this.chkSPConversionNullPercentEqualsZero.TabIndex = 6;
            this.chkSPConversionNullPercentEqualsZero.Text = "SPConversionNullPercentEqualsZero";
            this.chkSPConversionNullPercentEqualsZero.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(116, 183);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 7;
            this.btnOK.Text = "OK[]";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(197, 183);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 8;
            this.btnCancel.Text = "Cancel[]";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // frmNonPublicSettings
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(284, 218);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.chkSPConversionNullPercentEqualsZero);
            this.Controls.Add(this.chkShowUpdateOnBrowserClose);
            this.Controls.Add(this.chkLogVerbose);
            this.Controls.Add(this.chkSaveXmlFileOnEveryUpdate);
            this.Controls.Add(this.chkLogActivityToXmlFile);
            this.Controls.Add(this.chkLogActivityToStandardLog);
            this.Controls.Add(this.chkShowSyncActivityWindow);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmNonPublicSettings";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "NonPublicSettings[]";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.CheckBox chkShowSyncActivityWindow;
        private System.Windows.Forms.CheckBox chkLogActivityToStandardLog;
        private System.Windows.Forms.CheckBox chkLogActivityToXmlFile;
        private System.Windows.Forms.CheckBox chkSaveXmlFileOnEveryUpdate;
        private System.Windows.Forms.CheckBox chkLogVerbose;
        private System.Windows.Forms.CheckBox chkShowUpdateOnBrowserClose;
        private System.Windows.Forms.CheckBox chkSPConversionNullPercentEqualsZero;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
    }
}
