namespace TelmeTro.Wizards.Stages
{
    partial class StageUISelectOrCreateSites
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblPrompt = new System.Windows.Forms.Label();
            this.siteBrowser = new TelmeTro.UI_Components.SPSiteBrowser();
            this.chkIncludeSubSites = new System.Windows.Forms.CheckBox();
            this.btnAddSite = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblPrompt
            // 
            this.lblPrompt.AutoSize = true;
            this.lblPrompt.Location = new System.Drawing.Point(3, 4);
            this.lblPrompt.Name = "lblPrompt";
            this.lblPrompt.Size = new System.Drawing.Size(80, 13);
            this.lblPrompt.TabIndex = 0;
            this.lblPrompt.Text = "Select sites:[]";
            // 
            // siteBrowser
            // 
            this.siteBrowser.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.siteBrowser.IncludeSubsites = false;
            this.siteBrowser.Location = new System.Drawing.Point(6, 22);
            this.siteBrowser.MultiSelect = true;
            this.siteBrowser.Name = "siteBrowser";
            this.siteBrowser.Size = new System.Drawing.Size(400, 300);
            this.siteBrowser.TabIndex = 1;
            this.siteBrowser.SelectionsChanged += new TelmeTro.UI_Components.SPSiteBrowser.SiteSelectionsCangedHandler(this.siteBrowser_SelectionsChanged);
            this.siteBrowser.IncludeSubsitesChanged += new TelmeTro.UI_Components.SPSiteBrowser.IncludeSubsitesChangedHandler(this.siteBrowser_IncludeSubsitesChanged);
            // 
            // chkIncludeSubSites
            // 
            this.chkIncludeSubSites.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chkIncludeSubSites.AutoSize = true;
            this.chkIncludeSubSites.Location = new System.Drawing.Point(6, 330);
            this.chkIncludeSubSites.Name = "chkIncludeSubSites";
            this.chkIncludeSubSites.Size = new System.Drawing.Size(120, 17);
            this.chkIncludeSubSites.TabIndex = 2;
            this.chkIncludeSubSites.Text = "Include sub-sites[]";
            this.chkIncludeSubSites.UseVisualStyleBackColor = true;
            this.chkIncludeSubSites.CheckedChanged += new System.EventHandler(this.chkIncludeSubSites_CheckedChanged);
            // 
            // btnAddSite
            // 
            this.btnAddSite.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAddSite.Location = new System.Drawing.Point(318, 326);
            this.btnAddSite.Name = "btnAddSite";
            this.btnAddSite.Size = new System.Drawing.Size(88, 22);
            this.btnAddSite.TabIndex = 3;
            this.btnAddSite.Text = "&Add...[]";
            this.btnAddSite.UseVisualStyleBackColor = true;
            this.btnAddSite.Click += new System.EventHandler(this.btnAddSite_Click);
            // 
            // StageUISelectOrCreateSites
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.btnAddSite);
            this.Controls.Add(this.chkIncludeSubSites);
            this.Controls.Add(this.siteBrowser);
            this.Controls.Add(this.lblPrompt);
            this.Name = "StageUISelectOrCreateSites";
            this.Size = new System.Drawing.Size(410, 352);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblPrompt;
        private TelmeTro.UI_Components.SPSiteBrowser siteBrowser;
        private System.Windows.Forms.CheckBox chkIncludeSubSites;
        private System.Windows.Forms.Button btnAddSite;
    }
}
