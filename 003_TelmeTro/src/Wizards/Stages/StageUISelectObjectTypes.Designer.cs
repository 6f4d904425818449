using System.Windows.Forms;

namespace TelmeTro.Wizards.Stages
{
    partial class StageUISelectObjectTypes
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
			this.chkTasks = new System.Windows.Forms.CheckBox();
			this.chkCalendarItems = new System.Windows.Forms.CheckBox();
			this.chkIssues = new System.Windows.Forms.CheckBox();
			this.chkAnnouncements = new System.Windows.Forms.CheckBox();
			this.chkLinks = new System.Windows.Forms.CheckBox();
			this.chkDocuments = new System.Windows.Forms.CheckBox();
			this.chkImages = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// chkTasks
			// 
			this.chkTasks.AutoSize = true;
			this.chkTasks.Location = new System.Drawing.Point(27, 15);
			this.chkTasks.Name = "chkTasks";
			this.chkTasks.Size = new System.Drawing.Size(61, 17);
			this.chkTasks.TabIndex = 0;
			this.chkTasks.Text = "Tasks[]";
			this.chkTasks.UseVisualStyleBackColor = true;
			this.chkTasks.CheckedChanged += new System.EventHandler(this.chkTasks_CheckedChanged);
			// 
			// chkCalendarItems
			// 
			this.chkCalendarItems.AutoSize = true;
			this.chkCalendarItems.Location = new System.Drawing.Point(27, 47);
			this.chkCalendarItems.Name = "chkCalendarItems";
			this.chkCalendarItems.Size = new System.Drawing.Size(102, 17);
			this.chkCalendarItems.TabIndex = 1;
			this.chkCalendarItems.Text = "Calendar Items[]";
			this.chkCalendarItems.UseVisualStyleBackColor = true;
			this.chkCalendarItems.CheckedChanged += new System.EventHandler(this.chkCalendarItems_CheckedChanged);
			// 
			// chkIssues
			// 
			this.chkIssues.AutoSize = true;
			this.chkIssues.Location = new System.Drawing.Point(27, 79);
			this.chkIssues.Name = "chkIssues";
			this.chkIssues.Size = new System.Drawing.Size(62, 17);
			this.chkIssues.TabIndex = 2;
			this.chkIssues.Text = "Issues[]";
			this.chkIssues.UseVisualStyleBackColor = true;
			this.chkIssues.CheckedChanged += new System.EventHandler(this.chkIssues_CheckedChanged);
			// 
			// chkAnnouncements
			// 
			this.chkAnnouncements.AutoSize = true;
			this.chkAnnouncements.Location = new System.Drawing.Point(27, 111);
			this.chkAnnouncements.Name = "chkAnnouncements";
			this.chkAnnouncements.Size = new System.Drawing.Size(109, 17);
			this.chkAnnouncements.TabIndex = 3;
			this.chkAnnouncements.Text = "Announcements[]";
			this.chkAnnouncements.UseVisualStyleBackColor = true;
			this.chkAnnouncements.CheckedChanged += new System.EventHandler(this.chkAnnouncements_CheckedChanged);
			// 
			// chkLinks
			// 
			this.chkLinks.AutoSize = true;
			this.chkLinks.Location = new System.Drawing.Point(27, 143);
			this.chkLinks.Name = "chkLinks";
			this.chkLinks.Size = new System.Drawing.Size(57, 17);
			this.chkLinks.TabIndex = 4;
			this.chkLinks.Text = "Links[]";
			this.chkLinks.UseVisualStyleBackColor = true;
			this.chkLinks.CheckedChanged += new System.EventHandler(this.chkLinks_CheckedChanged);
			// 
			// chkDocuments
			// 
			this.chkDocuments.AutoSize = true;
			this.chkDocuments.Location = new System.Drawing.Point(27, 175);
			this.chkDocuments.Name = "chkDocuments";
			this.chkDocuments.Size = new System.Drawing.Size(86, 17);
			this.chkDocuments.TabIndex = 5;
			this.chkDocuments.Text = "Documents[]";
			this.chkDocuments.UseVisualStyleBackColor = true;
			this.chkDocuments.CheckedChanged += new System.EventHandler(this.chkDocuments_CheckedChanged);
			// 
			// chkImages
			// 
			this.chkImages.AutoSize = true;
			this.chkImages.Location = new System.Drawing.Point(27, 207);
			this.chkImages.Name = "chkImages";
			this.chkImages.Size = new System.Drawing.Size(66, 17);
			this.chkImages.TabIndex = 6;
			this.chkImages.Text = "Images[]";
			this.chkImages.UseVisualStyleBackColor = true;
			this.chkImages.CheckedChanged += new System.EventHandler(this.chkImages_CheckedChanged);
			// 
			// StageUISelectObjectTypes
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.chkImages);
            this.Controls.Add(this.chkDocuments);
			this.Controls.Add(this.chkLinks);
			this.Controls.Add(this.chkAnnouncements);
			this.Controls.Add(this.chkIssues);
			this.Controls.Add(this.chkCalendarItems);
			this.Controls.Add(this.chkTasks);
			this.Name = "StageUISelectObjectTypes";
			this.Size = new System.Drawing.Size(413, 265);
			this.ResumeLayout(false);
			this.PerformLayout();

        }

        #endregion

        private CheckBox chkTasks;
        private CheckBox chkCalendarItems;
        private CheckBox chkIssues;
        private CheckBox chkAnnouncements;
        private CheckBox chkLinks;
        private CheckBox chkDocuments;
        private CheckBox chkImages;
    }
}
