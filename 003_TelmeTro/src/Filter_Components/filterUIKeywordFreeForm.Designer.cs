using System.Drawing;
using System.ComponentModel;

namespace TelmeTro.Filter_Components
{
    partial class filterUIKeywordFreeForm
    {
        private IContainer components;
        private UI_Components.KeywordText keywordText1;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(filterUIKeywordFreeForm));
            this.keywordText1 = new UI_Components.KeywordText();
            this.SuspendLayout();
            // 
            // keywordText1
            // 
            this.keywordText1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.keywordText1.Location = new System.Drawing.Point(0, 0);
            this.keywordText1.Name = "keywordText1";
            this.keywordText1.Size = new System.Drawing.Size(346, 23);
            this.keywordText1.TabIndex = 0;
            this.keywordText1.KeywordValues = ((System.Collections.Generic.List<System.String>)(resources.GetObject("keywordText1.KeywordValues")));
            // 
            // filterUIKeywordFreeForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = Color.Transparent;
            this.Controls.Add(this.keywordText1);
            this.Name = "filterUIKeywordFreeForm";
            this.Size = new System.Drawing.Size(346, 23);
            this.ResumeLayout(false);
        }
    }
}
