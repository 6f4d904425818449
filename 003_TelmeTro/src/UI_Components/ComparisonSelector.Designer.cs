namespace TelmeTro.UI_Components
{
    partial class ComparisonSelector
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
            this.cboOperators = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // cboOperators
            // 
            this.cboOperators.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cboOperators.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboOperators.FormattingEnabled = true;
            this.cboOperators.Location = new System.Drawing.Point(1, 0);
            this.cboOperators.Name = "cboOperators";
            this.cboOperators.Size = new System.Drawing.Size(185, 21);
            this.cboOperators.TabIndex = 0;
            this.cboOperators.SelectedIndexChanged += new System.EventHandler(this.cboOperators_SelectedIndexChanged);
            // 
            // ComparisonSelector
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.cboOperators);
            this.Name = "ComparisonSelector";
            this.Size = new System.Drawing.Size(186, 23);
            this.Enter += new System.EventHandler(this.ComparisonSelector_Enter);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ComboBox cboOperators;
    }
}
