namespace TelmeTro.Wizards.Stages
{
    partial class StageUITasksFilter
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
            this.lblAssignedTo = new System.Windows.Forms.Label();
            this.filterAssignedTo = new TelmeTro.Filter_Components.filterUIUser();
            this.lblDue = new System.Windows.Forms.Label();
            this.filterDueDate = new TelmeTro.Filter_Components.filterUIDateAndRange();
            this.lblTextStatus = new System.Windows.Forms.Label();
            this.filterUITextStatus = new TelmeTro.Filter_Components.filterUITextSelection();
            this.lblTextPriority = new System.Windows.Forms.Label();
            this.filterUITextPriority = new TelmeTro.Filter_Components.filterUITextSelection();
            this.filterUIPercentComplete = new TelmeTro.Filter_Components.filterUIPercentComplete();
            this.filterUIKeywordsSimple = new TelmeTro.Filter_Components.filterUIKeywordsSimple();
            this.mainPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainPanel
            // 
            this.mainPanel.Controls.Add(this.lblAssignedTo);
            this.mainPanel.Controls.Add(this.filterAssignedTo);
            this.mainPanel.Controls.Add(this.lblDue);
            this.mainPanel.Controls.Add(this.filterDueDate);
            this.mainPanel.Controls.Add(this.lblTextStatus);
            this.mainPanel.Controls.Add(this.filterUITextStatus);
            this.mainPanel.Controls.Add(this.lblTextPriority);
            this.mainPanel.Controls.Add(this.filterUITextPriority);
            this.mainPanel.Controls.Add(this.filterUIPercentComplete);
            this.mainPanel.Controls.Add(this.filterUIKeywordsSimple);
            this.mainPanel.AutoScroll = true;
            this.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainPanel.Location = new System.Drawing.Point(0, 0);
            this.mainPanel.Name = "mainPanel";
            this.mainPanel.Size = new System.Drawing.Size(332, 375);
            this.mainPanel.TabIndex = 0;
            // 
            // lblAssignedTo
            // 
            this.lblAssignedTo.AutoSize = true;
            this.lblAssignedTo.Location = new System.Drawing.Point(9, 4);
            this.lblAssignedTo.Name = "lblAssignedTo";
            this.lblAssignedTo.Size = new System.Drawing.Size(70, 13);
            this.lblAssignedTo.Text = "Assigned To:[]";
            this.lblAssignedTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // filterAssignedTo
            // 
            this.filterAssignedTo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterAssignedTo.BackColor = System.Drawing.Color.Transparent;
            this.filterAssignedTo.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterAssignedTo.Location = new System.Drawing.Point(10, 19);
            this.filterAssignedTo.Name = "filterAssignedTo";
            this.filterAssignedTo.SharePointField = SPUtils.SPColumnName.AssignedTo;
            this.filterAssignedTo.Size = new System.Drawing.Size(310, 63);
            this.filterAssignedTo.Margin = new System.Windows.Forms.Padding(0);
            // 
            // lblDue
            // 
            this.lblDue.AutoSize = true;
            this.lblDue.Location = new System.Drawing.Point(9, 86);
            this.lblDue.Name = "lblDue";
            this.lblDue.Size = new System.Drawing.Size(70, 13);
            this.lblDue.Text = "Due:[]";
            this.lblDue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // filterDueDate
            // 
            this.filterDueDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterDueDate.BackColor = System.Drawing.Color.Transparent;
            this.filterDueDate.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterDueDate.Location = new System.Drawing.Point(10, 101);
            this.filterDueDate.Name = "filterDueDate";
            this.filterDueDate.SharePointField = SPUtils.SPColumnName.DueDate;
            this.filterDueDate.Size = new System.Drawing.Size(310, 53);
            this.filterDueDate.MaximumSize = new System.Drawing.Size(400, 53);
            // 
            // lblTextStatus
            // 
            this.lblTextStatus.AutoSize = true;
            this.lblTextStatus.Location = new System.Drawing.Point(9, 158);
            this.lblTextStatus.Name = "lblTextStatus";
            this.lblTextStatus.Size = new System.Drawing.Size(70, 13);
            this.lblTextStatus.Text = "Status:[]";
            this.lblTextStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // filterUITextStatus
            // 
            this.filterUITextStatus.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUITextStatus.BackColor = System.Drawing.Color.Transparent;
            this.filterUITextStatus.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUITextStatus.Location = new System.Drawing.Point(10, 173);
            this.filterUITextStatus.Name = "filterUITextStatus";
            this.filterUITextStatus.SharePointField = SPUtils.SPColumnName.Status;
            this.filterUITextStatus.Size = new System.Drawing.Size(310, 24);
            this.filterUITextStatus.GetChoicesFromSharePoint = true;
            this.filterUITextStatus.MaximumSize = new System.Drawing.Size(210, 24);
            // 
            // lblTextPriority
            // 
            this.lblTextPriority.AutoSize = true;
            this.lblTextPriority.Location = new System.Drawing.Point(9, 201);
            this.lblTextPriority.Name = "lblTextPriority";
            this.lblTextPriority.Size = new System.Drawing.Size(70, 13);
            this.lblTextPriority.Text = "Priority:[]";
            this.lblTextPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // filterUITextPriority
            // 
            this.filterUITextPriority.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUITextPriority.BackColor = System.Drawing.Color.Transparent;
            this.filterUITextPriority.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUITextPriority.Location = new System.Drawing.Point(10, 216);
            this.filterUITextPriority.Name = "filterUITextPriority";
            this.filterUITextPriority.SharePointField = SPUtils.SPColumnName.Priority;
            this.filterUITextPriority.Size = new System.Drawing.Size(310, 24);
            this.filterUITextPriority.GetChoicesFromSharePoint = true;
            this.filterUITextPriority.MaximumSize = new System.Drawing.Size(210, 24);
            // 
            // filterUIPercentComplete
            // 
            this.filterUIPercentComplete.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUIPercentComplete.BackColor = System.Drawing.Color.Transparent;
            this.filterUIPercentComplete.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUIPercentComplete.Location = new System.Drawing.Point(10, 244);
            this.filterUIPercentComplete.Name = "filterUIPercentComplete";
            this.filterUIPercentComplete.SharePointField = SPUtils.SPColumnName.PercentComplete;
            this.filterUIPercentComplete.Size = new System.Drawing.Size(310, 45);
            // 
            // filterUIKeywordsSimple
            // 
            this.filterUIKeywordsSimple.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUIKeywordsSimple.BackColor = System.Drawing.Color.Transparent;
            this.filterUIKeywordsSimple.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUIKeywordsSimple.Location = new System.Drawing.Point(10, 293);
            this.filterUIKeywordsSimple.Name = "filterUIKeywordsSimple";
            this.filterUIKeywordsSimple.SharePointField = SPUtils.SPColumnName.Unknown;
            this.filterUIKeywordsSimple.Size = new System.Drawing.Size(310, 78);
            this.filterUIKeywordsSimple.Delimiter = Utils.KeyWordDelimiter.KeywordsInQuotes;
            this.filterUIKeywordsSimple.DescriptionColumn = SPUtils.SPColumnName.Body;
            this.lblAssignedTo.TabIndex = 0;
            this.filterAssignedTo.TabIndex = 1;
            this.lblDue.TabIndex = 2;
            this.filterDueDate.TabIndex = 3;
            this.lblTextStatus.TabIndex = 4;
            this.filterUITextStatus.TabIndex = 5;
            this.lblTextPriority.TabIndex = 6;
            this.filterUITextPriority.TabIndex = 7;
            this.filterUIPercentComplete.TabIndex = 8;
            this.filterUIKeywordsSimple.TabIndex = 9;
            // 
            // StageUITasksFilter
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.mainPanel);
            this.Name = "StageUITasksFilter";
            this.Size = new System.Drawing.Size(332, 375);
            this.mainPanel.ResumeLayout(false);
            this.mainPanel.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel mainPanel;
        private System.Windows.Forms.Label lblAssignedTo;
        private TelmeTro.Filter_Components.filterUIUser filterAssignedTo;
        private System.Windows.Forms.Label lblDue;
        private TelmeTro.Filter_Components.filterUIDateAndRange filterDueDate;
        private System.Windows.Forms.Label lblTextStatus;
        private TelmeTro.Filter_Components.filterUITextSelection filterUITextStatus;
        private System.Windows.Forms.Label lblTextPriority;
        private TelmeTro.Filter_Components.filterUITextSelection filterUITextPriority;
        private TelmeTro.Filter_Components.filterUIPercentComplete filterUIPercentComplete;
        private TelmeTro.Filter_Components.filterUIKeywordsSimple filterUIKeywordsSimple;
    }
}
