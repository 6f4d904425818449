using System.Windows.Forms;
namespace TelmeTro.Filter_Components
{
    public partial class filterUIText : filterUIBase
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
            this.txtBoxFilterVal = new System.Windows.Forms.TextBox();
            this.comparisonText = new TelmeTro.UI_Components.ComparisonSelector();
            this.SuspendLayout();
            // 
            // txtBoxFilterVal
            // 
            this.txtBoxFilterVal.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBoxFilterVal.Location = new System.Drawing.Point(112, 2);
            this.txtBoxFilterVal.Name = "txtBoxFilterVal";
            this.txtBoxFilterVal.Size = new System.Drawing.Size(142, 20);
            this.txtBoxFilterVal.TabIndex = 1;
            this.txtBoxFilterVal.TextChanged += new System.EventHandler(this.txtBoxFilterVal_TextChanged);
            // 
            // comparisonText
            // 
            this.comparisonText.BackColor = System.Drawing.Color.Transparent;
            this.comparisonText.IncludeAllComparison = false;
            this.comparisonText.IncludeRangeComparison = false;
            this.comparisonText.Location = new System.Drawing.Point(1, 1);
            this.comparisonText.Name = "comparisonText";
            this.comparisonText.Size = new System.Drawing.Size(109, 22);
            this.comparisonText.TabIndex = 0;
            this.comparisonText.UseAlternateDateComparisonFormat = false;            // 
            // filterUIText
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.Controls.Add(this.comparisonText);
            this.Controls.Add(this.txtBoxFilterVal);
            this.Name = "filterUIText";
            this.Size = new System.Drawing.Size(257, 24);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private TextBox txtBoxFilterVal;
        private TelmeTro.UI_Components.ComparisonSelector comparisonText;
    }
}
