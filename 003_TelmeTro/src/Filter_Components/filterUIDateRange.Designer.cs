namespace TelmeTro.Filter_Components
{
    public partial class filterUIDateRange : TelmeTro.Filter_Components.filterUIBase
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
            this.cboDynamicRange = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // cboDynamicRange
            // 
            this.cboDynamicRange.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cboDynamicRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDynamicRange.FormattingEnabled = true;
            this.cboDynamicRange.Location = new System.Drawing.Point(1, 1);
            this.cboDynamicRange.Name = "cboDynamicRange";
            this.cboDynamicRange.Size = new System.Drawing.Size(358, 21);
            this.cboDynamicRange.TabIndex = 0;
            // 
            // filterUIDateRange
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.cboDynamicRange);
            this.Name = "filterUIDateRange";
            this.Size = new System.Drawing.Size(363, 25);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ComboBox cboDynamicRange;
    }
}
