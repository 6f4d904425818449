namespace TelmeTro.Wizards.Stages
{
    partial class StageUISearchFilter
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
            this.mainPanel = new System.Windows.Forms.Panel();
            this.filterUIKeywords = new TelmeTro.Filter_Components.filterUIKeywords();
            this.lblCreatedBy = new System.Windows.Forms.Label();
            this.filterUICreatedBy = new TelmeTro.Filter_Components.filterUIUser();
            this.mainPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainPanel
            // 
            this.mainPanel.Controls.Add(this.filterUIKeywords);
            this.mainPanel.Controls.Add(this.lblCreatedBy);
            this.mainPanel.Controls.Add(this.filterUICreatedBy);
            this.mainPanel.AutoScroll = true;
            this.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainPanel.Location = new System.Drawing.Point(0, 0);
            this.mainPanel.Name = "mainPanel";
            this.mainPanel.Size = new System.Drawing.Size(332, 300);
            this.mainPanel.TabIndex = 0;
            // 
            // filterUIKeywords
            // 
            this.filterUIKeywords.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUIKeywords.BackColor = System.Drawing.Color.Transparent;
            this.filterUIKeywords.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUIKeywords.Location = new System.Drawing.Point(10, 4);
            this.filterUIKeywords.Name = "filterUIKeywords";
            this.filterUIKeywords.Size = new System.Drawing.Size(310, 128);
            // 
            // lblCreatedBy
            // 
            this.lblCreatedBy.AutoSize = true;
            this.lblCreatedBy.Location = new System.Drawing.Point(9, 136);
            this.lblCreatedBy.Name = "lblCreatedBy";
            this.lblCreatedBy.Size = new System.Drawing.Size(70, 13);
            this.lblCreatedBy.Text = "Created By:[]";
            this.lblCreatedBy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // filterUICreatedBy
            // 
            this.filterUICreatedBy.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUICreatedBy.BackColor = System.Drawing.Color.Transparent;
            this.filterUICreatedBy.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUICreatedBy.Location = new System.Drawing.Point(10, 151);
            this.filterUICreatedBy.Name = "filterUICreatedBy";
            this.filterUICreatedBy.SharePointField = SPUtils.SPColumnName.Author;
            this.filterUICreatedBy.Size = new System.Drawing.Size(310, 63);
            this.filterUICreatedBy.Margin = new System.Windows.Forms.Padding(0);
            this.filterUIKeywords.TabIndex = 0;
            this.lblCreatedBy.TabIndex = 1;
            this.filterUICreatedBy.TabIndex = 2;
            // 
            // StageUISearchFilter
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.mainPanel);
            this.Name = "StageUISearchFilter";
            this.Size = new System.Drawing.Size(332, 300);
            this.mainPanel.ResumeLayout(false);
            this.mainPanel.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel mainPanel;
        private TelmeTro.Filter_Components.filterUIKeywords filterUIKeywords;
        private System.Windows.Forms.Label lblCreatedBy;
        private TelmeTro.Filter_Components.filterUIUser filterUICreatedBy;
    }
}
