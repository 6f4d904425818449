namespace TelmeTro.Wizards.Stages {
    
    
    public partial class StageUISelectObjectType : TelmeTro.Wizards.Stages.BaseSyncDefStageUI {
        
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if ((disposing && (components != null))) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        
        #region Component Designer generated code
        
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.rbtTasks = new System.Windows.Forms.RadioButton();
            this.rbtnCalendar = new System.Windows.Forms.RadioButton();
            this.rbtnIssues = new System.Windows.Forms.RadioButton();
            this.rbntAnnouncements = new System.Windows.Forms.RadioButton();
            this.rbtnLinks = new System.Windows.Forms.RadioButton();
            this.rbtnDocuments = new System.Windows.Forms.RadioButton();
            this.rbtnImages = new System.Windows.Forms.RadioButton();
            this.rbtnOther = new System.Windows.Forms.RadioButton();
            this.SuspendLayout();
            // 
            // rbtTasks
            // 
            this.rbtTasks.AutoSize = true;
            this.rbtTasks.Location = new System.Drawing.Point(27, 16);
            this.rbtTasks.Name = "rbtTasks";
            this.rbtTasks.Size = new System.Drawing.Size(60, 17);
            this.rbtTasks.TabIndex = 0;
            this.rbtTasks.TabStop = true;
            this.rbtTasks.Text = "Tasks[]";
            this.rbtTasks.UseVisualStyleBackColor = true;
            this.rbtTasks.CheckedChanged += new System.EventHandler(this.rbtTasks_CheckedChanged);
            // 
            // rbtnCalendar
            // 
            this.rbtnCalendar.AutoSize = true;
            this.rbtnCalendar.Location = new System.Drawing.Point(27, 48);
            this.rbtnCalendar.Name = "rbtnCalendar";
            this.rbtnCalendar.Size = new System.Drawing.Size(101, 17);
            this.rbtnCalendar.TabIndex = 1;
            this.rbtnCalendar.TabStop = true;
            this.rbtnCalendar.Text = "Calendar Items[]";
            this.rbtnCalendar.UseVisualStyleBackColor = true;
            this.rbtnCalendar.CheckedChanged += new System.EventHandler(this.rbtnCalendar_CheckedChanged);
            // 
            // rbtnIssues
            // 
            this.rbtnIssues.AutoSize = true;
            this.rbtnIssues.Location = new System.Drawing.Point(27, 80);
            this.rbtnIssues.Name = "rbtnIssues";
            this.rbtnIssues.Size = new System.Drawing.Size(61, 17);
            this.rbtnIssues.TabIndex = 2;
            this.rbtnIssues.TabStop = true;
            this.rbtnIssues.Text = "Issues[]";
            this.rbtnIssues.UseVisualStyleBackColor = true;
            this.rbtnIssues.CheckedChanged += new System.EventHandler(this.rbtnIssues_CheckedChanged);
            // 
            // rbntAnnouncements
            // 
            this.rbntAnnouncements.AutoSize = true;
            this.rbntAnnouncements.Location = new System.Drawing.Point(27, 112);
            this.rbntAnnouncements.Name = "rbntAnnouncements";
            this.rbntAnnouncements.Size = new System.Drawing.Size(108, 17);
            this.rbntAnnouncements.TabIndex = 3;
            this.rbntAnnouncements.TabStop = true;
            this.rbntAnnouncements.Text = "Announcements[]";
            this.rbntAnnouncements.UseVisualStyleBackColor = true;
            this.rbntAnnouncements.CheckedChanged += new System.EventHandler(this.rbntAnnouncements_CheckedChanged);
            // 
            // rbtnLinks
            // 
            this.rbtnLinks.AutoSize = true;
            this.rbtnLinks.Location = new System.Drawing.Point(27, 144);
            this.rbtnLinks.Name = "rbtnLinks";
            this.rbtnLinks.Size = new System.Drawing.Size(56, 17);
            this.rbtnLinks.TabIndex = 4;
            this.rbtnLinks.TabStop = true;
            this.rbtnLinks.Text = "Links[]";
            this.rbtnLinks.UseVisualStyleBackColor = true;
            this.rbtnLinks.CheckedChanged += new System.EventHandler(this.rbtnLinks_CheckedChanged);
            // 
            // rbtnDocuments
            // 
            this.rbtnDocuments.AutoSize = true;
            this.rbtnDocuments.Location = new System.Drawing.Point(27, 176);
            this.rbtnDocuments.Name = "rbtnDocuments";
            this.rbtnDocuments.Size = new System.Drawing.Size(85, 17);
            this.rbtnDocuments.TabIndex = 5;
            this.rbtnDocuments.TabStop = true;
            this.rbtnDocuments.Text = "Documents[]";
            this.rbtnDocuments.UseVisualStyleBackColor = true;
            this.rbtnDocuments.CheckedChanged += new System.EventHandler(this.rbtnDocuments_CheckedChanged);
            // 
            // rbtnImages
            // 
            this.rbtnImages.AutoSize = true;
            this.rbtnImages.Location = new System.Drawing.Point(27, 208);
            this.rbtnImages.Name = "rbtnImages";
            this.rbtnImages.Size = new System.Drawing.Size(65, 17);
            this.rbtnImages.TabIndex = 6;
            this.rbtnImages.TabStop = true;
            this.rbtnImages.Text = "Images[]";
            this.rbtnImages.UseVisualStyleBackColor = true;
            this.rbtnImages.CheckedChanged += new System.EventHandler(this.rbtnImages_CheckedChanged);
            // 
            // rbtnOther
            // 
            this.rbtnOther.AutoSize = true;
            this.rbtnOther.Location = new System.Drawing.Point(29, 245);
            this.rbtnOther.Name = "rbtnOther";
            this.rbtnOther.Size = new System.Drawing.Size(57, 17);
            this.rbtnOther.TabIndex = 7;
            this.rbtnOther.TabStop = true;
            this.rbtnOther.Text = "Other[]";
            this.rbtnOther.UseVisualStyleBackColor = true;
            this.rbtnOther.Visible = false;
            this.rbtnOther.CheckedChanged += new System.EventHandler(this.rbtnOther_CheckedChanged);
            // 
            // StageUISelectObjectType
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.rbtnOther);
            this.Controls.Add(this.rbtnImages);
            this.Controls.Add(this.rbtnDocuments);
            this.Controls.Add(this.rbtnLinks);
            this.Controls.Add(this.rbntAnnouncements);
            this.Controls.Add(this.rbtnIssues);
            this.Controls.Add(this.rbtnCalendar);
            this.Controls.Add(this.rbtTasks);
            this.Name = "StageUISelectObjectType";
            this.Size = new System.Drawing.Size(413, 265);
            this.Load += new System.EventHandler(this.StageUISelectObjectType_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
        private System.Windows.Forms.RadioButton rbtTasks;
        private System.Windows.Forms.RadioButton rbtnCalendar;
        private System.Windows.Forms.RadioButton rbtnIssues;
        private System.Windows.Forms.RadioButton rbntAnnouncements;
        private System.Windows.Forms.RadioButton rbtnLinks;
        private System.Windows.Forms.RadioButton rbtnDocuments;
        private System.Windows.Forms.RadioButton rbtnImages;
        private System.Windows.Forms.RadioButton rbtnOther;
    }
}
