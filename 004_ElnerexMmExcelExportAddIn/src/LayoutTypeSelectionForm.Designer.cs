namespace Elnerex.MmExcelExportAddIn
{
    partial class LayoutTypeSelectionForm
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LayoutTypeSelectionForm));
            this.layoutLabel = new System.Windows.Forms.Label();
            this.moreOptionLabel = new System.Windows.Forms.Label();
            this.exportButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.outlineFormattingRadioButton = new System.Windows.Forms.RadioButton();
            this.tableFormattingRadioButton = new System.Windows.Forms.RadioButton();
            this.pivotFormattingRadioButton = new System.Windows.Forms.RadioButton();
            this.previewPictureBox = new System.Windows.Forms.PictureBox();
            this.layoutInfoTextBox = new System.Windows.Forms.TextBox();
            this.headerCheckBox = new System.Windows.Forms.CheckBox();
            this.taskInfoCheckBox = new System.Windows.Forms.CheckBox();
            this.floatingTopicsCheckBox = new System.Windows.Forms.CheckBox();
            this.lessButton = new System.Windows.Forms.Button();
            this.moreButton = new System.Windows.Forms.Button();
            this.moreOptionsGroupBox = new System.Windows.Forms.GroupBox();
            this.bottomGroupBox = new System.Windows.Forms.GroupBox();
            this.layoutGroupBox = new System.Windows.Forms.GroupBox();
            this.customPropertiesCheckBox = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.previewPictureBox)).BeginInit();
            this.SuspendLayout();
            // 
            // layoutLabel
            // 
            resources.ApplyResources(this.layoutLabel, "layoutLabel");
            this.layoutLabel.Name = "layoutLabel";
            // 
            // moreOptionLabel
            // 
            resources.ApplyResources(this.moreOptionLabel, "moreOptionLabel");
            this.moreOptionLabel.Name = "moreOptionLabel";
            // 
            // exportButton
            // 
            resources.ApplyResources(this.exportButton, "exportButton");
            this.exportButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.exportButton.Name = "exportButton";
            this.exportButton.UseVisualStyleBackColor = true;
            this.exportButton.Click += new System.EventHandler(this.exportButton_Click);
            // 
            // cancelButton
            // 
            resources.ApplyResources(this.cancelButton, "cancelButton");
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.UseVisualStyleBackColor = true;
            // 
            // outlineFormattingRadioButton
            // 
            resources.ApplyResources(this.outlineFormattingRadioButton, "outlineFormattingRadioButton");
            this.outlineFormattingRadioButton.Name = "outlineFormattingRadioButton";
            this.outlineFormattingRadioButton.TabStop = true;
            this.outlineFormattingRadioButton.UseVisualStyleBackColor = true;
            this.outlineFormattingRadioButton.CheckedChanged += new System.EventHandler(this.outlineFormattingRadioButton_CheckedChanged);
            // 
            // tableFormattingRadioButton
            // 
            resources.ApplyResources(this.tableFormattingRadioButton, "tableFormattingRadioButton");
            this.tableFormattingRadioButton.Name = "tableFormattingRadioButton";
            this.tableFormattingRadioButton.TabStop = true;
            this.tableFormattingRadioButton.UseVisualStyleBackColor = true;
            this.tableFormattingRadioButton.CheckedChanged += new System.EventHandler(this.tableFormattingRadioButton_CheckedChanged);
            // 
            // pivotFormattingRadioButton
            // 
            resources.ApplyResources(this.pivotFormattingRadioButton, "pivotFormattingRadioButton");
            this.pivotFormattingRadioButton.Name = "pivotFormattingRadioButton";
            this.pivotFormattingRadioButton.TabStop = true;
            this.pivotFormattingRadioButton.UseVisualStyleBackColor = true;
            this.pivotFormattingRadioButton.CheckedChanged += new System.EventHandler(this.pivotFormattingRadioButton_CheckedChanged);
            // 
            // previewPictureBox
            // 
            this.previewPictureBox.Image = MmExcelExportAddIn.ExportCSVOutline;
            resources.ApplyResources(this.previewPictureBox, "previewPictureBox");
            this.previewPictureBox.Name = "previewPictureBox";
            this.previewPictureBox.TabStop = false;
            // 
            // layoutInfoTextBox
            // 
            this.layoutInfoTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.layoutInfoTextBox, "layoutInfoTextBox");
            this.layoutInfoTextBox.Name = "layoutInfoTextBox";
            this.layoutInfoTextBox.ReadOnly = true;
            this.layoutInfoTextBox.TabStop = false;
            // 
            // headerCheckBox
            // 
            resources.ApplyResources(this.headerCheckBox, "headerCheckBox");
            this.headerCheckBox.Name = "headerCheckBox";
            this.headerCheckBox.UseVisualStyleBackColor = true;
            this.headerCheckBox.CheckedChanged += new System.EventHandler(this.headerCheckBox_CheckedChanged);
            // 
            // taskInfoCheckBox
            // 
            resources.ApplyResources(this.taskInfoCheckBox, "taskInfoCheckBox");
            this.taskInfoCheckBox.Name = "taskInfoCheckBox";
            this.taskInfoCheckBox.UseVisualStyleBackColor = true;
            this.taskInfoCheckBox.CheckedChanged += new System.EventHandler(this.taskInfoCheckBox_CheckedChanged);
            // 
            // floatingTopicsCheckBox
            // 
            resources.ApplyResources(this.floatingTopicsCheckBox, "floatingTopicsCheckBox");
            this.floatingTopicsCheckBox.Name = "floatingTopicsCheckBox";
            this.floatingTopicsCheckBox.UseVisualStyleBackColor = true;
            this.floatingTopicsCheckBox.CheckedChanged += new System.EventHandler(this.floatingTopicsCheckBox_CheckedChanged);
            // 
            // lessButton
            // 
            resources.ApplyResources(this.lessButton, "lessButton");
            this.lessButton.Name = "lessButton";
            this.lessButton.UseVisualStyleBackColor = true;
            this.lessButton.Click += new System.EventHandler(this.lessButton_Click);
            // 
            // moreButton
            // 
            resources.ApplyResources(this.moreButton, "moreButton");
            this.moreButton.Name = "moreButton";
            this.moreButton.UseVisualStyleBackColor = true;
            this.moreButton.Click += new System.EventHandler(this.moreButton_Click);
            // 
            // moreOptionsGroupBox
            // 
            resources.ApplyResources(this.moreOptionsGroupBox, "moreOptionsGroupBox");
            this.moreOptionsGroupBox.BackColor = System.Drawing.SystemColors.ControlDark;
            this.moreOptionsGroupBox.Name = "moreOptionsGroupBox";
            this.moreOptionsGroupBox.TabStop = false;
            // 
            // bottomGroupBox
            // 
            resources.ApplyResources(this.bottomGroupBox, "bottomGroupBox");
            this.bottomGroupBox.BackColor = System.Drawing.SystemColors.ControlDark;
            this.bottomGroupBox.Name = "bottomGroupBox";
            this.bottomGroupBox.TabStop = false;
            // 
            // layoutGroupBox
            // 
            this.layoutGroupBox.BackColor = System.Drawing.SystemColors.ControlDark;
            this.layoutGroupBox.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this.layoutGroupBox, "layoutGroupBox");
            this.layoutGroupBox.Name = "layoutGroupBox";
            this.layoutGroupBox.TabStop = false;
            // 
            // customPropertiesCheckBox
            // 
            resources.ApplyResources(this.customPropertiesCheckBox, "customPropertiesCheckBox");
            this.customPropertiesCheckBox.Name = "customPropertiesCheckBox";
            this.customPropertiesCheckBox.UseVisualStyleBackColor = true;
            this.customPropertiesCheckBox.CheckedChanged += new System.EventHandler(this.customPropertiesCheckBox_CheckedChanged);
            // 
            // LayoutTypeSelectionForm
            // 
            this.AcceptButton = this.exportButton;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.cancelButton;
            this.Controls.Add(this.customPropertiesCheckBox);
            this.Controls.Add(this.layoutLabel);
            this.Controls.Add(this.layoutGroupBox);
            this.Controls.Add(this.moreOptionLabel);
            this.Controls.Add(this.bottomGroupBox);
            this.Controls.Add(this.moreOptionsGroupBox);
            this.Controls.Add(this.lessButton);
            this.Controls.Add(this.floatingTopicsCheckBox);
            this.Controls.Add(this.taskInfoCheckBox);
            this.Controls.Add(this.headerCheckBox);
            this.Controls.Add(this.layoutInfoTextBox);
            this.Controls.Add(this.previewPictureBox);
            this.Controls.Add(this.pivotFormattingRadioButton);
            this.Controls.Add(this.tableFormattingRadioButton);
            this.Controls.Add(this.outlineFormattingRadioButton);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.exportButton);
            this.Controls.Add(this.moreButton);
            this.Cursor = System.Windows.Forms.Cursors.Default;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "LayoutTypeSelectionForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            ((System.ComponentModel.ISupportInitialize)(this.previewPictureBox)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Button exportButton;
        private System.Windows.Forms.Button cancelButton;
        private System.Windows.Forms.RadioButton outlineFormattingRadioButton;
        private System.Windows.Forms.RadioButton tableFormattingRadioButton;
        private System.Windows.Forms.RadioButton pivotFormattingRadioButton;
        private System.Windows.Forms.PictureBox previewPictureBox;
        private System.Windows.Forms.TextBox layoutInfoTextBox;
        private System.Windows.Forms.CheckBox headerCheckBox;
        private System.Windows.Forms.CheckBox taskInfoCheckBox;
        private System.Windows.Forms.CheckBox floatingTopicsCheckBox;
        private System.Windows.Forms.Button lessButton;
        private System.Windows.Forms.Button moreButton;
        private System.Windows.Forms.Label moreOptionLabel;
        private System.Windows.Forms.GroupBox moreOptionsGroupBox;
        private System.Windows.Forms.GroupBox bottomGroupBox;
        private System.Windows.Forms.Label layoutLabel;
        private System.Windows.Forms.GroupBox layoutGroupBox;
        private System.Windows.Forms.CheckBox customPropertiesCheckBox;
    }
}
