namespace TelmeTro.Wizards {
    
    
    public partial class frmSyncDefinitionWizard : System.Windows.Forms.Form {
        
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if ((disposing && (this.components != null))) {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        
        #region Windows Form Designer generated code
        
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSyncDefinitionWizard));
            this.syncDefWizard = new TelmeTro.Wizards.WizardSyncDef();
            this.SuspendLayout();
            // 
            // syncDefWizard
            // 
            this.syncDefWizard.Dock = System.Windows.Forms.DockStyle.Fill;
            this.syncDefWizard.Location = new System.Drawing.Point(0, 0);
            this.syncDefWizard.MapPartDefinition = null;
            this.syncDefWizard.Margin = new System.Windows.Forms.Padding(0);
            this.syncDefWizard.Name = "syncDefWizard";
            this.syncDefWizard.Size = new System.Drawing.Size(652, 460);
            this.syncDefWizard.SyncDefType = TelmeTro.Data.SyncDefinitionType.None;
            this.syncDefWizard.TabIndex = 0;
            // 
            // frmSyncDefinitionWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(652, 460);
            this.Controls.Add(this.syncDefWizard);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmSyncDefinitionWizard";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "SharePoint Connector";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmSyncDefWizard_FormClosing);
            this.ResumeLayout(false);
        }
        #endregion

        private TelmeTro.Wizards.WizardSyncDef syncDefWizard;
    }
}
