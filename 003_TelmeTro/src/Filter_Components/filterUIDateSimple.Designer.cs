using System.Drawing;
using System.ComponentModel;

namespace TelmeTro.Filter_Components
{
    partial class filterUIDateSimple
    {
        private IContainer components;
        private UI_Components.NullableDateControl nullableDate;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.nullableDate = new TelmeTro.UI_Components.NullableDateControl();
            this.SuspendLayout();
            // 
            // nullableDate
            // 
            this.nullableDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.nullableDate.BackColor = System.Drawing.Color.Transparent;
            this.nullableDate.Location = new System.Drawing.Point(0, 0);
            this.nullableDate.Name = "nullableDate";
            this.nullableDate.Size = new System.Drawing.Size(364, 22);
            this.nullableDate.TabIndex = 1;
            // 
            // filterUIDateSimple
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.nullableDate);
            this.Name = "filterUIDateSimple";
            this.Size = new System.Drawing.Size(363, 22);
            this.ResumeLayout(false);
        }
    }
}
