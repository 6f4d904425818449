namespace TelmeTro.Filter_Components
{
    partial class filterUITextSimple
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.txtBoxFilterVal = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // txtBoxFilterVal
            // 
            this.txtBoxFilterVal.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBoxFilterVal.Location = new System.Drawing.Point(1, 2);
            this.txtBoxFilterVal.Name = "txtBoxFilterVal";
            this.txtBoxFilterVal.Size = new System.Drawing.Size(255, 20);
            this.txtBoxFilterVal.TabIndex = 1;
            this.txtBoxFilterVal.TextChanged += new System.EventHandler(this.txtBoxFilterVal_TextChanged);
            // 
            // filterUITextSimple
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.Controls.Add(this.txtBoxFilterVal);
            this.Name = "filterUITextSimple";
            this.Size = new System.Drawing.Size(257, 24);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.TextBox txtBoxFilterVal;
    }
}
