namespace TelmeTro.UI_Components
{
    partial class SPListViewBrowser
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

        #region Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.cboSiteConnections = new System.Windows.Forms.ComboBox();
            this.lblPrompt = new System.Windows.Forms.Label();
            this.lstListItems = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.lstViewItems = new System.Windows.Forms.ListView();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.lblListPrompt = new System.Windows.Forms.Label();
            this.lblSPViewPrompt = new System.Windows.Forms.Label();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // cboSiteConnections
            // 
            this.cboSiteConnections.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboSiteConnections.FormattingEnabled = true;
            this.cboSiteConnections.Location = new System.Drawing.Point(15, 22);
            this.cboSiteConnections.Name = "cboSiteConnections";
            this.cboSiteConnections.Size = new System.Drawing.Size(295, 21);
            this.cboSiteConnections.TabIndex = 0;
            this.cboSiteConnections.SelectedIndexChanged += new System.EventHandler(this.cboSiteConnections_SelectedIndexChanged);
            // 
            // lblPrompt
            // 
            this.lblPrompt.AutoSize = true;
            this.lblPrompt.Location = new System.Drawing.Point(13, 7);
            this.lblPrompt.Name = "lblPrompt";
            this.lblPrompt.Size = new System.Drawing.Size(136, 13);
            this.lblPrompt.TabIndex = 1;
            this.lblPrompt.Text = "Choose a Site Connection[]";
            // 
            // lstListItems
            // 
            this.lstListItems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstListItems.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
            this.lstListItems.Enabled = false;
            this.lstListItems.FullRowSelect = true;
            this.lstListItems.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lstListItems.HideSelection = false;
            this.lstListItems.Location = new System.Drawing.Point(2, 17);
            this.lstListItems.MultiSelect = false;
            this.lstListItems.Name = "lstListItems";
            this.lstListItems.Size = new System.Drawing.Size(295, 73);
            this.lstListItems.TabIndex = 2;
            this.lstListItems.UseCompatibleStateImageBehavior = false;
            this.lstListItems.View = System.Windows.Forms.View.Details;
            this.lstListItems.Resize += new System.EventHandler(this.lstListItems_Resize);
            this.lstListItems.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.lstListItems_ItemSelectionChanged);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "";
            this.columnHeader1.Width = 290;
            // 
            // lstViewItems
            // 
            this.lstViewItems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstViewItems.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader2});
            this.lstViewItems.Enabled = false;
            this.lstViewItems.FullRowSelect = true;
            this.lstViewItems.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lstViewItems.HideSelection = false;
            this.lstViewItems.Location = new System.Drawing.Point(2, 17);
            this.lstViewItems.MultiSelect = false;
            this.lstViewItems.Name = "lstViewItems";
            this.lstViewItems.Size = new System.Drawing.Size(295, 71);
            this.lstViewItems.TabIndex = 3;
            this.lstViewItems.UseCompatibleStateImageBehavior = false;
            this.lstViewItems.View = System.Windows.Forms.View.Details;
            this.lstViewItems.Resize += new System.EventHandler(this.lstViewItems_Resize);
            this.lstViewItems.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.lstViewItems_ItemSelectionChanged);
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "";
            this.columnHeader2.Width = 290;
            // 
            // lblListPrompt
            // 
            this.lblListPrompt.AutoSize = true;
            this.lblListPrompt.Location = new System.Drawing.Point(1, 3);
            this.lblListPrompt.Name = "lblListPrompt";
            this.lblListPrompt.Size = new System.Drawing.Size(132, 13);
            this.lblListPrompt.TabIndex = 4;
            this.lblListPrompt.Text = "Choose a SharePoint List[]";
            // 
            // lblSPViewPrompt
            // 
            this.lblSPViewPrompt.AutoSize = true;
            this.lblSPViewPrompt.Location = new System.Drawing.Point(1, 3);
            this.lblSPViewPrompt.Name = "lblSPViewPrompt";
            this.lblSPViewPrompt.Size = new System.Drawing.Size(103, 13);
            this.lblSPViewPrompt.TabIndex = 5;
            this.lblSPViewPrompt.Text = "Choose a List View[]";
            // 
            // splitContainer1
            // 
            this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainer1.Location = new System.Drawing.Point(13, 49);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.lstListItems);
            this.splitContainer1.Panel1.Controls.Add(this.lblListPrompt);
            this.splitContainer1.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.lstViewItems);
            this.splitContainer1.Panel2.Controls.Add(this.lblSPViewPrompt);
            this.splitContainer1.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.splitContainer1.Size = new System.Drawing.Size(300, 187);
            this.splitContainer1.SplitterDistance = 93;
            this.splitContainer1.TabIndex = 6;
            // 
            // SPListViewBrowser
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.cboSiteConnections);
            this.Controls.Add(this.lblPrompt);
            this.Controls.Add(this.splitContainer1);
            this.Name = "SPListViewBrowser";
            this.Size = new System.Drawing.Size(323, 250);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel1.PerformLayout();
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.Panel2.PerformLayout();
            this.splitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ComboBox cboSiteConnections;
        private System.Windows.Forms.Label lblPrompt;
        private System.Windows.Forms.ListView lstListItems;
        private System.Windows.Forms.ListView lstViewItems;
        private System.Windows.Forms.Label lblListPrompt;
        private System.Windows.Forms.Label lblSPViewPrompt;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.SplitContainer splitContainer1;
    }
}
