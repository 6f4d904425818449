namespace TelmeTro.Wizards.Stages
{
    partial class StageUIIssuesFilter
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StageUIIssuesFilter));
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.mainPanel = new System.Windows.Forms.Panel();
            this.filterUITextPriority = new TelmeTro.Filter_Components.filterUITextSelection();
            this.filterUICategory = new TelmeTro.Filter_Components.filterUITextSelection();
            this.filterUITextStatus = new TelmeTro.Filter_Components.filterUITextSelection();
            this.lblAssignedTo = new System.Windows.Forms.Label();
            this.lblPriority = new System.Windows.Forms.Label();
            this.lblCategory = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.filterAssignedTo = new TelmeTro.Filter_Components.filterUIUser();
            this.filterDueDate = new TelmeTro.Filter_Components.filterUIDateAndRange();
            this.filterUIKeywordsSimple = new TelmeTro.Filter_Components.filterUIKeywordsSimple();
            this.lblDuePrompt = new System.Windows.Forms.Label();
            this.mainPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "MMPriority1.bmp");
            this.imageList1.Images.SetKeyName(1, "MMPriority2.bmp");
            this.imageList1.Images.SetKeyName(2, "MMPriority3.bmp");
            this.imageList1.Images.SetKeyName(3, "");
            this.imageList1.Images.SetKeyName(4, "");
            // 
            // mainPanel
            // 
            this.mainPanel.Controls.Add(this.filterUITextPriority);
            this.mainPanel.Controls.Add(this.filterUICategory);
            this.mainPanel.Controls.Add(this.filterUITextStatus);
            this.mainPanel.Controls.Add(this.lblAssignedTo);
            this.mainPanel.Controls.Add(this.lblPriority);
            this.mainPanel.Controls.Add(this.lblCategory);
            this.mainPanel.Controls.Add(this.lblStatus);
            this.mainPanel.Controls.Add(this.filterAssignedTo);
            this.mainPanel.Controls.Add(this.filterDueDate);
            this.mainPanel.Controls.Add(this.filterUIKeywordsSimple);
            this.mainPanel.Controls.Add(this.lblDuePrompt);
            this.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainPanel.Location = new System.Drawing.Point(0, 0);
            this.mainPanel.Name = "mainPanel";
            this.mainPanel.Size = new System.Drawing.Size(293, 373);
            this.mainPanel.TabIndex = 10;
            this.mainPanel.Paint += new System.Windows.Forms.PaintEventHandler(this.mainPanel_Paint);
            // 
            // filterUITextPriority
            // 
            this.filterUITextPriority.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUITextPriority.BackColor = System.Drawing.Color.Transparent;
            this.filterUITextPriority.Choices = ((System.Collections.Generic.List<string>)(resources.GetObject("filterUITextPriority.Choices")));
            this.filterUITextPriority.ChoicesRetriever = null;
            this.filterUITextPriority.Comparison = DraraVan.Connectors.Predicate.Comparisons.Equals;
            this.filterUITextPriority.GetChoicesFromSharePoint = true;
            this.filterUITextPriority.HasMultipleValues = false;
            this.filterUITextPriority.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUITextPriority.Location = new System.Drawing.Point(9, 169);
            this.filterUITextPriority.MaximumSize = new System.Drawing.Size(210, 24);
            this.filterUITextPriority.MultipleValueDelimiter = ",";
            this.filterUITextPriority.Name = "filterUITextPriority";
            this.filterUITextPriority.NoValueSelection = Res.Cmd_Transform_Accelerator;
            this.filterUITextPriority.RestrictToList = false;
            this.filterUITextPriority.SharePointField = SPUtils.SPColumnName.Priority;
            this.filterUITextPriority.Size = new System.Drawing.Size(210, 24);
            this.filterUITextPriority.TabIndex = 5;
            // 
            // filterUICategory
            // 
            this.filterUICategory.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUICategory.BackColor = System.Drawing.Color.Transparent;
            this.filterUICategory.Choices = ((System.Collections.Generic.List<string>)(resources.GetObject("filterUICategory.Choices")));
            this.filterUICategory.ChoicesRetriever = null;
            this.filterUICategory.Comparison = DraraVan.Connectors.Predicate.Comparisons.Equals;
            this.filterUICategory.GetChoicesFromSharePoint = true;
            this.filterUICategory.HasMultipleValues = false;
            this.filterUICategory.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUICategory.Location = new System.Drawing.Point(9, 334);
            this.filterUICategory.MaximumSize = new System.Drawing.Size(210, 24);
            this.filterUICategory.MultipleValueDelimiter = ",";
            this.filterUICategory.Name = "filterUICategory";
            this.filterUICategory.NoValueSelection = Res.Cmd_Transform_Accelerator;
            this.filterUICategory.RestrictToList = false;
            this.filterUICategory.SharePointField = SPUtils.SPColumnName.Category;
            this.filterUICategory.Size = new System.Drawing.Size(210, 24);
            this.filterUICategory.TabIndex = 10;
            // 
            // filterUITextStatus
            // 
            this.filterUITextStatus.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUITextStatus.BackColor = System.Drawing.Color.Transparent;
            this.filterUITextStatus.Choices = ((System.Collections.Generic.List<string>)(resources.GetObject("filterUITextStatus.Choices")));
            this.filterUITextStatus.ChoicesRetriever = null;
            this.filterUITextStatus.Comparison = DraraVan.Connectors.Predicate.Comparisons.Equals;
            this.filterUITextStatus.GetChoicesFromSharePoint = true;
            this.filterUITextStatus.HasMultipleValues = false;
            this.filterUITextStatus.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUITextStatus.Location = new System.Drawing.Point(9, 293);
            this.filterUITextStatus.MaximumSize = new System.Drawing.Size(210, 24);
            this.filterUITextStatus.MultipleValueDelimiter = ",";
            this.filterUITextStatus.Name = "filterUITextStatus";
            this.filterUITextStatus.NoValueSelection = Res.Cmd_Transform_Accelerator;
            this.filterUITextStatus.RestrictToList = false;
            this.filterUITextStatus.SharePointField = SPUtils.SPColumnName.Status;
            this.filterUITextStatus.Size = new System.Drawing.Size(210, 24);
            this.filterUITextStatus.TabIndex = 8;
            // 
            // lblAssignedTo
            // 
            this.lblAssignedTo.AutoSize = true;
            this.lblAssignedTo.Location = new System.Drawing.Point(9, 4);
            this.lblAssignedTo.Name = "lblAssignedTo";
            this.lblAssignedTo.Size = new System.Drawing.Size(75, 13);
            this.lblAssignedTo.TabIndex = 0;
            this.lblAssignedTo.Text = "Assigned To:[]";
            this.lblAssignedTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblPriority
            // 
            this.lblPriority.AutoSize = true;
            this.lblPriority.Location = new System.Drawing.Point(9, 151);
            this.lblPriority.Name = "lblPriority";
            this.lblPriority.Size = new System.Drawing.Size(47, 13);
            this.lblPriority.TabIndex = 4;
            this.lblPriority.Text = "Priority:[]";
            this.lblPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblCategory
            // 
            this.lblCategory.AutoSize = true;
            this.lblCategory.Location = new System.Drawing.Point(9, 318);
            this.lblCategory.Name = "lblCategory";
            this.lblCategory.Size = new System.Drawing.Size(58, 13);
            this.lblCategory.TabIndex = 9;
            this.lblCategory.Text = "Category:[]";
            this.lblCategory.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblStatus
            // 
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new System.Drawing.Point(9, 276);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(46, 13);
            this.lblStatus.TabIndex = 7;
            this.lblStatus.Text = "Status:[]";
            this.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // filterAssignedTo
            // 
            this.filterAssignedTo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterAssignedTo.BackColor = System.Drawing.Color.Transparent;
            this.filterAssignedTo.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterAssignedTo.Location = new System.Drawing.Point(10, 19);
            this.filterAssignedTo.Margin = new System.Windows.Forms.Padding(0);
            this.filterAssignedTo.Name = "filterAssignedTo";
            this.filterAssignedTo.SharePointField = SPUtils.SPColumnName.AssignedTo;
            this.filterAssignedTo.Size = new System.Drawing.Size(270, 63);
            this.filterAssignedTo.TabIndex = 1;
            // 
            // filterDueDate
            // 
            this.filterDueDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterDueDate.BackColor = System.Drawing.Color.Transparent;
            this.filterDueDate.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterDueDate.Location = new System.Drawing.Point(10, 95);
            this.filterDueDate.MaximumSize = new System.Drawing.Size(400, 53);
            this.filterDueDate.Name = "filterDueDate";
            this.filterDueDate.SharePointField = SPUtils.SPColumnName.DueDate;
            this.filterDueDate.Size = new System.Drawing.Size(270, 53);
            this.filterDueDate.TabIndex = 3;
            // 
            // filterUIKeywordsSimple
            // 
            this.filterUIKeywordsSimple.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUIKeywordsSimple.BackColor = System.Drawing.Color.Transparent;
            this.filterUIKeywordsSimple.Delimiter = Utils.KeyWordDelimiter.KeywordsInQuotes;
            this.filterUIKeywordsSimple.DescriptionColumn = SPUtils.SPColumnName.Body;
            this.filterUIKeywordsSimple.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUIKeywordsSimple.Location = new System.Drawing.Point(9, 194);
            this.filterUIKeywordsSimple.Name = "filterUIKeywordsSimple";
            this.filterUIKeywordsSimple.SharePointField = SPUtils.SPColumnName.Unknown;
            this.filterUIKeywordsSimple.Size = new System.Drawing.Size(268, 78);
            this.filterUIKeywordsSimple.TabIndex = 6;
            this.filterUIKeywordsSimple.Load += new System.EventHandler(this.filterUIKeywordsSimple_Load);
            // 
            // lblDuePrompt
            // 
            this.lblDuePrompt.AutoSize = true;
            this.lblDuePrompt.Location = new System.Drawing.Point(9, 80);
            this.lblDuePrompt.Name = "lblDuePrompt";
            this.lblDuePrompt.Size = new System.Drawing.Size(36, 13);
            this.lblDuePrompt.TabIndex = 2;
            this.lblDuePrompt.Text = "Due:[]";
            this.lblDuePrompt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // StageUIIssuesFilter
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.mainPanel);
            this.Name = "StageUIIssuesFilter";
            this.Size = new System.Drawing.Size(293, 373);
            this.mainPanel.ResumeLayout(false);
            this.mainPanel.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.Panel mainPanel;
        private TelmeTro.Filter_Components.filterUIUser filterAssignedTo;
        private System.Windows.Forms.Label lblDuePrompt;
        private TelmeTro.Filter_Components.filterUIKeywordsSimple filterUIKeywordsSimple;
        private System.Windows.Forms.Label lblAssignedTo;
        private TelmeTro.Filter_Components.filterUIDateAndRange filterDueDate;
        private System.Windows.Forms.Label lblStatus;
        private TelmeTro.Filter_Components.filterUITextSelection filterUITextStatus;
        private System.Windows.Forms.Label lblPriority;
        private TelmeTro.Filter_Components.filterUITextSelection filterUITextPriority;
        private System.Windows.Forms.Label lblCategory;
        private TelmeTro.Filter_Components.filterUITextSelection filterUICategory;
    }
}
