namespace TelmeTro.Wizards.Stages
{
    partial class StageUICalendarFilterRanges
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
            this.filterUIEndDate = new TelmeTro.Filter_Components.filterUIDateAndRange();
            this.lblEnd = new System.Windows.Forms.Label();
            this.lblStart = new System.Windows.Forms.Label();
            this.lblCreated = new System.Windows.Forms.Label();
            this.filterUIEventDate = new TelmeTro.Filter_Components.filterUIDateAndRange();
            this.filterUICreatedBy = new TelmeTro.Filter_Components.filterUIUser();
            this.filterUIKeywordsSimple = new TelmeTro.Filter_Components.filterUIKeywordsSimple();
            this.mainPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainPanel
            // 
            this.mainPanel.Controls.Add(this.filterUIEndDate);
            this.mainPanel.Controls.Add(this.lblEnd);
            this.mainPanel.Controls.Add(this.lblStart);
            this.mainPanel.Controls.Add(this.lblCreated);
            this.mainPanel.Controls.Add(this.filterUIEventDate);
            this.mainPanel.Controls.Add(this.filterUICreatedBy);
            this.mainPanel.Controls.Add(this.filterUIKeywordsSimple);
            this.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainPanel.Location = new System.Drawing.Point(0, 0);
            this.mainPanel.Name = "mainPanel";
            this.mainPanel.Size = new System.Drawing.Size(332, 375);
            this.mainPanel.TabIndex = 10;
            // 
            // filterUIEndDate
            // 
            this.filterUIEndDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUIEndDate.BackColor = System.Drawing.Color.Transparent;
            this.filterUIEndDate.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUIEndDate.Location = new System.Drawing.Point(10, 167);
            this.filterUIEndDate.MaximumSize = new System.Drawing.Size(400, 53);
            this.filterUIEndDate.Name = "filterUIEndDate";
            this.filterUIEndDate.SharePointField = SPUtils.SPColumnName.EndDate;
            this.filterUIEndDate.Size = new System.Drawing.Size(310, 53);
            this.filterUIEndDate.TabIndex = 5;
            // 
            // lblEnd
            // 
            this.lblEnd.AutoEllipsis = true;
            this.lblEnd.AutoSize = true;
            this.lblEnd.Location = new System.Drawing.Point(9, 152);
            this.lblEnd.Name = "lblEnd";
            this.lblEnd.Size = new System.Drawing.Size(61, 13);
            this.lblEnd.TabIndex = 4;
            this.lblEnd.Text = "End Date:[]";
            this.lblEnd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblStart
            // 
            this.lblStart.AutoEllipsis = true;
            this.lblStart.AutoSize = true;
            this.lblStart.Location = new System.Drawing.Point(9, 83);
            this.lblStart.Name = "lblStart";
            this.lblStart.Size = new System.Drawing.Size(64, 13);
            this.lblStart.TabIndex = 2;
            this.lblStart.Text = "Start Date:[]";
            this.lblStart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblCreated
            // 
            this.lblCreated.AutoEllipsis = true;
            this.lblCreated.AutoSize = true;
            this.lblCreated.Location = new System.Drawing.Point(9, 4);
            this.lblCreated.Name = "lblCreated";
            this.lblCreated.Size = new System.Drawing.Size(68, 13);
            this.lblCreated.TabIndex = 0;
            this.lblCreated.Text = "Created By:[]";
            this.lblCreated.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // filterUIEventDate
            // 
            this.filterUIEventDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUIEventDate.BackColor = System.Drawing.Color.Transparent;
            this.filterUIEventDate.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUIEventDate.Location = new System.Drawing.Point(10, 97);
            this.filterUIEventDate.MaximumSize = new System.Drawing.Size(400, 53);
            this.filterUIEventDate.Name = "filterUIEventDate";
            this.filterUIEventDate.SharePointField = SPUtils.SPColumnName.EventDate;
            this.filterUIEventDate.Size = new System.Drawing.Size(321, 53);
            this.filterUIEventDate.TabIndex = 3;
            // 
            // filterUICreatedBy
            // 
            this.filterUICreatedBy.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUICreatedBy.BackColor = System.Drawing.Color.Transparent;
            this.filterUICreatedBy.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUICreatedBy.Location = new System.Drawing.Point(10, 19);
            this.filterUICreatedBy.Margin = new System.Windows.Forms.Padding(0);
            this.filterUICreatedBy.Name = "filterUICreatedBy";
            this.filterUICreatedBy.SharePointField = SPUtils.SPColumnName.Author;
            this.filterUICreatedBy.Size = new System.Drawing.Size(307, 65);
            this.filterUICreatedBy.TabIndex = 1;
            // 
            // filterUIKeywordsSimple
            // 
            this.filterUIKeywordsSimple.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUIKeywordsSimple.BackColor = System.Drawing.Color.Transparent;
            this.filterUIKeywordsSimple.Delimiter = Utils.KeyWordDelimiter.KeywordsInQuotes;
            this.filterUIKeywordsSimple.DescriptionColumn = SPUtils.SPColumnName.Description;
            this.filterUIKeywordsSimple.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUIKeywordsSimple.Location = new System.Drawing.Point(7, 227);
            this.filterUIKeywordsSimple.Name = "filterUIKeywordsSimple";
            this.filterUIKeywordsSimple.SharePointField = SPUtils.SPColumnName.Unknown;
            this.filterUIKeywordsSimple.Size = new System.Drawing.Size(310, 78);
            this.filterUIKeywordsSimple.TabIndex = 6;
            // 
            // StageUICalendarFilterRanges
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.mainPanel);
            this.Name = "StageUICalendarFilterRanges";
            this.Size = new System.Drawing.Size(332, 375);
            this.mainPanel.ResumeLayout(false);
            this.mainPanel.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel mainPanel;
        private System.Windows.Forms.Label lblStart;
        private TelmeTro.Filter_Components.filterUIKeywordsSimple filterUIKeywordsSimple;
        private System.Windows.Forms.Label lblEnd;
        private System.Windows.Forms.Label lblCreated;
        private TelmeTro.Filter_Components.filterUIUser filterUICreatedBy;
        private TelmeTro.Filter_Components.filterUIDateAndRange filterUIEventDate;
        private TelmeTro.Filter_Components.filterUIDateAndRange filterUIEndDate;
    }
}
