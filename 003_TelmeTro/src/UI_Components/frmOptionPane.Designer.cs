namespace TelmeTro.UI_Components
{
    partial class frmOptionPane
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
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.rbtnCollapseTopic = new System.Windows.Forms.RadioButton();
            this.rbtnExpandTopic = new System.Windows.Forms.RadioButton();
            this.panel1 = new System.Windows.Forms.Panel();
            this.rbtnOpenItemInViewMode = new System.Windows.Forms.RadioButton();
            this.rbtnOpenItemInEditMode = new System.Windows.Forms.RadioButton();
            this.pnlAddInOptions = new System.Windows.Forms.Panel();
            this.cboPeriodicInterval = new System.Windows.Forms.ComboBox();
            this.chkUpdateOnBrowserClose = new System.Windows.Forms.CheckBox();
            this.chkRefreshOnOpen = new System.Windows.Forms.CheckBox();
            this.chkEnablePeriodic = new System.Windows.Forms.CheckBox();
            this.lblPeriodicInterval = new System.Windows.Forms.Label();
            this.panel4 = new System.Windows.Forms.Panel();
            this.label3 = new System.Windows.Forms.Label();
            this.btnImportSiteConnections = new System.Windows.Forms.Button();
            this.btnShareSiteConnections = new System.Windows.Forms.Button();
            this.simpleSiteConnectionManager1 = new TelmeTro.SiteConnections.SimpleSiteConnectionManager();
            this.panel2.SuspendLayout();
            this.panel1.SuspendLayout();
            this.pnlAddInOptions.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.BackColor = System.Drawing.Color.Transparent;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(8, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(132, 13);
            this.label1.TabIndex = 16;
            this.label1.Text = "Open SharePoint Item In:[]";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.BackColor = System.Drawing.Color.Transparent;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(8, 67);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(166, 13);
            this.label2.TabIndex = 17;
            this.label2.Text = "Display SharePoint Map Part As:[]";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.rbtnCollapseTopic);
            this.panel2.Controls.Add(this.rbtnExpandTopic);
            this.panel2.Location = new System.Drawing.Point(5, 82);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(212, 41);
            this.panel2.TabIndex = 19;
            // 
            // rbtnCollapseTopic
            // 
            this.rbtnCollapseTopic.AutoSize = true;
            this.rbtnCollapseTopic.BackColor = System.Drawing.Color.Transparent;
            this.rbtnCollapseTopic.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbtnCollapseTopic.Location = new System.Drawing.Point(4, 2);
            this.rbtnCollapseTopic.Name = "rbtnCollapseTopic";
            this.rbtnCollapseTopic.Size = new System.Drawing.Size(107, 17);
            this.rbtnCollapseTopic.TabIndex = 10;
            this.rbtnCollapseTopic.TabStop = true;
            this.rbtnCollapseTopic.Text = "Collapsed Topic[]";
            this.rbtnCollapseTopic.UseVisualStyleBackColor = false;
            // 
            // rbtnExpandTopic
            // 
            this.rbtnExpandTopic.AutoSize = true;
            this.rbtnExpandTopic.BackColor = System.Drawing.Color.Transparent;
            this.rbtnExpandTopic.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbtnExpandTopic.Location = new System.Drawing.Point(4, 20);
            this.rbtnExpandTopic.Name = "rbtnExpandTopic";
            this.rbtnExpandTopic.Size = new System.Drawing.Size(109, 17);
            this.rbtnExpandTopic.TabIndex = 11;
            this.rbtnExpandTopic.TabStop = true;
            this.rbtnExpandTopic.Text = "Expanded Topic[]";
            this.rbtnExpandTopic.UseVisualStyleBackColor = false;
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.Transparent;
            this.panel1.Controls.Add(this.rbtnOpenItemInViewMode);
            this.panel1.Controls.Add(this.rbtnOpenItemInEditMode);
            this.panel1.Location = new System.Drawing.Point(5, 15);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(174, 41);
            this.panel1.TabIndex = 18;
            // 
            // rbtnOpenItemInViewMode
            // 
            this.rbtnOpenItemInViewMode.AutoSize = true;
            this.rbtnOpenItemInViewMode.BackColor = System.Drawing.Color.Transparent;
            this.rbtnOpenItemInViewMode.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbtnOpenItemInViewMode.Location = new System.Drawing.Point(4, 2);
            this.rbtnOpenItemInViewMode.Name = "rbtnOpenItemInViewMode";
            this.rbtnOpenItemInViewMode.Size = new System.Drawing.Size(84, 17);
            this.rbtnOpenItemInViewMode.TabIndex = 5;
            this.rbtnOpenItemInViewMode.TabStop = true;
            this.rbtnOpenItemInViewMode.Text = "View Mode[]";
            this.rbtnOpenItemInViewMode.UseVisualStyleBackColor = false;
            // 
            // rbtnOpenItemInEditMode
            // 
            this.rbtnOpenItemInEditMode.AutoSize = true;
            this.rbtnOpenItemInEditMode.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbtnOpenItemInEditMode.Location = new System.Drawing.Point(4, 20);
            this.rbtnOpenItemInEditMode.Name = "rbtnOpenItemInEditMode";
            this.rbtnOpenItemInEditMode.Size = new System.Drawing.Size(79, 17);
            this.rbtnOpenItemInEditMode.TabIndex = 6;
            this.rbtnOpenItemInEditMode.TabStop = true;
            this.rbtnOpenItemInEditMode.Text = "Edit Mode[]";
            this.rbtnOpenItemInEditMode.UseVisualStyleBackColor = true;
            // 
            // pnlAddInOptions
            // 
            this.pnlAddInOptions.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlAddInOptions.Controls.Add(this.cboPeriodicInterval);
            this.pnlAddInOptions.Controls.Add(this.chkUpdateOnBrowserClose);
            this.pnlAddInOptions.Controls.Add(this.chkRefreshOnOpen);
            this.pnlAddInOptions.Controls.Add(this.chkEnablePeriodic);
            this.pnlAddInOptions.Controls.Add(this.lblPeriodicInterval);
            this.pnlAddInOptions.Controls.Add(this.label1);
            this.pnlAddInOptions.Controls.Add(this.panel1);
            this.pnlAddInOptions.Controls.Add(this.label2);
            this.pnlAddInOptions.Controls.Add(this.panel2);
            this.pnlAddInOptions.Location = new System.Drawing.Point(-5, 144);
            this.pnlAddInOptions.Name = "pnlAddInOptions";
            this.pnlAddInOptions.Size = new System.Drawing.Size(396, 127);
            this.pnlAddInOptions.TabIndex = 1;
            // 
            // cboPeriodicInterval
            // 
            this.cboPeriodicInterval.FormattingEnabled = true;
            this.cboPeriodicInterval.Location = new System.Drawing.Point(317, 15);
            this.cboPeriodicInterval.Name = "cboPeriodicInterval";
            this.cboPeriodicInterval.Size = new System.Drawing.Size(48, 21);
            this.cboPeriodicInterval.TabIndex = 8;
            this.cboPeriodicInterval.Text = "120";
            // 
            // chkUpdateOnBrowserClose
            // 
            this.chkUpdateOnBrowserClose.AutoSize = true;
            this.chkUpdateOnBrowserClose.Location = new System.Drawing.Point(222, 85);
            this.chkUpdateOnBrowserClose.Name = "chkUpdateOnBrowserClose";
            this.chkUpdateOnBrowserClose.Size = new System.Drawing.Size(152, 17);
            this.chkUpdateOnBrowserClose.TabIndex = 23;
            this.chkUpdateOnBrowserClose.Text = "Update on Browser Close[]";
            this.chkUpdateOnBrowserClose.UseVisualStyleBackColor = true;
            this.chkUpdateOnBrowserClose.Visible = false;
            // 
            // chkRefreshOnOpen
            // 
            this.chkRefreshOnOpen.Location = new System.Drawing.Point(193, 37);
            this.chkRefreshOnOpen.Name = "chkRefreshOnOpen";
            this.chkRefreshOnOpen.Size = new System.Drawing.Size(203, 30);
            this.chkRefreshOnOpen.TabIndex = 9;
            this.chkRefreshOnOpen.Text = "Refresh on Map Open []";
            this.chkRefreshOnOpen.UseVisualStyleBackColor = true;
            this.chkRefreshOnOpen.CheckedChanged += new System.EventHandler(this.chkRefreshOnOpen_CheckedChanged);
            // 
            // chkEnablePeriodic
            // 
            this.chkEnablePeriodic.AutoSize = true;
            this.chkEnablePeriodic.Location = new System.Drawing.Point(193, -1);
            this.chkEnablePeriodic.Name = "chkEnablePeriodic";
            this.chkEnablePeriodic.Size = new System.Drawing.Size(146, 17);
            this.chkEnablePeriodic.TabIndex = 7;
            this.chkEnablePeriodic.Text = "Enable Periodic Refresh[]";
            this.chkEnablePeriodic.UseVisualStyleBackColor = true;
            this.chkEnablePeriodic.CheckedChanged += new System.EventHandler(this.chkEnablePeriodic_CheckedChanged);
            // 
            // lblPeriodicInterval
            // 
            this.lblPeriodicInterval.Location = new System.Drawing.Point(195, 15);
            this.lblPeriodicInterval.Name = "lblPeriodicInterval";
            this.lblPeriodicInterval.Size = new System.Drawing.Size(117, 20);
            this.lblPeriodicInterval.TabIndex = 22;
            this.lblPeriodicInterval.Text = "Interval (minutes):[]";
            this.lblPeriodicInterval.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.lblPeriodicInterval.Click += new System.EventHandler(this.lblPeriodicInterval_Click);
            // 
            // panel4
            // 
            this.panel4.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel4.BackColor = System.Drawing.SystemColors.ControlLight;
            this.panel4.Location = new System.Drawing.Point(85, 8);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(307, 1);
            this.panel4.TabIndex = 22;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(0, 1);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(91, 13);
            this.label3.TabIndex = 23;
            this.label3.Text = "SharePoint Sites[]";
            this.label3.DoubleClick += new System.EventHandler(this.label3_DoubleClick);
            // 
            // btnImportSiteConnections
            // 
            this.btnImportSiteConnections.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnImportSiteConnections.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnImportSiteConnections.Location = new System.Drawing.Point(155, 277);
            this.btnImportSiteConnections.Name = "btnImportSiteConnections";
            this.btnImportSiteConnections.Size = new System.Drawing.Size(140, 24);
            this.btnImportSiteConnections.TabIndex = 13;
            this.btnImportSiteConnections.Text = "Import Sites ...[]";
            this.btnImportSiteConnections.UseVisualStyleBackColor = true;
            this.btnImportSiteConnections.Click += new System.EventHandler(this.btnImportSiteConnections_Click);
            // 
            // btnShareSiteConnections
            // 
            this.btnShareSiteConnections.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnShareSiteConnections.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnShareSiteConnections.Location = new System.Drawing.Point(7, 277);
            this.btnShareSiteConnections.Name = "btnShareSiteConnections";
            this.btnShareSiteConnections.Size = new System.Drawing.Size(140, 24);
            this.btnShareSiteConnections.TabIndex = 12;
            this.btnShareSiteConnections.Text = "Share Sites ...[]";
            this.btnShareSiteConnections.UseVisualStyleBackColor = true;
            this.btnShareSiteConnections.Click += new System.EventHandler(this.btnShareSiteConnections_Click);
            // 
            // simpleSiteConnectionManager1
            // 
            this.simpleSiteConnectionManager1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.simpleSiteConnectionManager1.BackColor = System.Drawing.Color.Transparent;
            this.simpleSiteConnectionManager1.Location = new System.Drawing.Point(-2, 20);
            this.simpleSiteConnectionManager1.Name = "simpleSiteConnectionManager1";
            this.simpleSiteConnectionManager1.SiteConnections = null;
            this.simpleSiteConnectionManager1.Size = new System.Drawing.Size(403, 110);
            this.simpleSiteConnectionManager1.TabIndex = 0;
            // 
            // frmOptionPane
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(400, 316);
            this.Controls.Add(this.simpleSiteConnectionManager1);
            this.Controls.Add(this.btnImportSiteConnections);
            this.Controls.Add(this.btnShareSiteConnections);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.panel4);
            this.Controls.Add(this.pnlAddInOptions);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "frmOptionPane";
            this.Text = "OptionPane[]";
            this.Shown += new System.EventHandler(this.frmOptionPane_Shown);
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.pnlAddInOptions.ResumeLayout(false);
            this.pnlAddInOptions.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.RadioButton rbtnCollapseTopic;
        private System.Windows.Forms.RadioButton rbtnExpandTopic;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.RadioButton rbtnOpenItemInViewMode;
        private System.Windows.Forms.RadioButton rbtnOpenItemInEditMode;
        private SiteConnections.SimpleSiteConnectionManager simpleSiteConnectionManager1;
        private System.Windows.Forms.Panel pnlAddInOptions;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Button btnImportSiteConnections;
        private System.Windows.Forms.Button btnShareSiteConnections;
        private System.Windows.Forms.CheckBox chkEnablePeriodic;
        private System.Windows.Forms.CheckBox chkRefreshOnOpen;
        private System.Windows.Forms.ComboBox cboPeriodicInterval;
        private System.Windows.Forms.Label lblPeriodicInterval;
        private System.Windows.Forms.CheckBox chkUpdateOnBrowserClose;
    }
}
