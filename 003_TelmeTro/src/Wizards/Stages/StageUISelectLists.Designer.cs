namespace TelmeTro.Wizards.Stages
{
    partial class StageUISelectLists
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
            this.lblListPrompt = new System.Windows.Forms.Label();
            this.lstLists = new System.Windows.Forms.ListView();
            this.colList = new System.Windows.Forms.ColumnHeader();
            this.colSite = new System.Windows.Forms.ColumnHeader();
            this.lblViewPrompt = new System.Windows.Forms.Label();
            this.cboViews = new System.Windows.Forms.ComboBox();
            this.lblBusy = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblListPrompt
            // 
            this.lblListPrompt.AutoSize = true;
            this.lblListPrompt.Location = new System.Drawing.Point(3, 4);
            this.lblListPrompt.Name = "lblListPrompt";
            this.lblListPrompt.Size = new System.Drawing.Size(80, 13);
            this.lblListPrompt.TabIndex = 0;
            this.lblListPrompt.Text = "Select lists:[]";
            // 
            // lstLists
            // 
            this.lstLists.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstLists.CheckBoxes = true;
            this.lstLists.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colList,
            this.colSite});
            this.lstLists.FullRowSelect = true;
            this.lstLists.HideSelection = false;
            this.lstLists.Location = new System.Drawing.Point(6, 22);
            this.lstLists.MultiSelect = false;
            this.lstLists.Name = "lstLists";
            this.lstLists.Size = new System.Drawing.Size(400, 270);
            this.lstLists.TabIndex = 1;
            this.lstLists.UseCompatibleStateImageBehavior = false;
            this.lstLists.View = System.Windows.Forms.View.Details;
            this.lstLists.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.lstLists_ItemChecked);
            this.lstLists.SelectedIndexChanged += new System.EventHandler(this.lstLists_SelectedIndexChanged);
            // 
            // colList
            // 
            this.colList.Text = "List[]";
            this.colList.Width = 200;
            // 
            // colSite
            // 
            this.colSite.Text = "Site[]";
            this.colSite.Width = 180;
            // 
            // lblViewPrompt
            // 
            this.lblViewPrompt.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblViewPrompt.AutoSize = true;
            this.lblViewPrompt.Location = new System.Drawing.Point(3, 302);
            this.lblViewPrompt.Name = "lblViewPrompt";
            this.lblViewPrompt.Size = new System.Drawing.Size(80, 13);
            this.lblViewPrompt.TabIndex = 2;
            this.lblViewPrompt.Text = "Choose a view:[]";
            // 
            // cboViews
            // 
            this.cboViews.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboViews.DisplayMember = "DisplayName";
            this.cboViews.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboViews.Location = new System.Drawing.Point(110, 298);
            this.cboViews.Name = "cboViews";
            this.cboViews.Size = new System.Drawing.Size(296, 21);
            this.cboViews.TabIndex = 3;
            this.cboViews.SelectedIndexChanged += new System.EventHandler(this.cboViews_SelectedIndexChanged);
            // 
            // lblBusy
            // 
            this.lblBusy.AutoSize = true;
            this.lblBusy.Location = new System.Drawing.Point(200, 4);
            this.lblBusy.Name = "lblBusy";
            this.lblBusy.Size = new System.Drawing.Size(20, 13);
            this.lblBusy.TabIndex = 4;
            this.lblBusy.Text = "...";
            this.lblBusy.Visible = false;
            // 
            // StageUISelectLists
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.lblBusy);
            this.Controls.Add(this.cboViews);
            this.Controls.Add(this.lblViewPrompt);
            this.Controls.Add(this.lstLists);
            this.Controls.Add(this.lblListPrompt);
            this.Name = "StageUISelectLists";
            this.Size = new System.Drawing.Size(410, 325);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblListPrompt;
        private System.Windows.Forms.ListView lstLists;
        private System.Windows.Forms.ColumnHeader colList;
        private System.Windows.Forms.ColumnHeader colSite;
        private System.Windows.Forms.Label lblViewPrompt;
        private System.Windows.Forms.ComboBox cboViews;
        private System.Windows.Forms.Label lblBusy;
    }
}
