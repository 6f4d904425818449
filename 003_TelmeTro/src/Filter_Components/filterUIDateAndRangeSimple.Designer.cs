using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace TelmeTro.Filter_Components
{
    partial class filterUIDateAndRangeSimple
    {
        private IContainer components;
        private RadioButton rbtnRange;
        private RadioButton rbtnSpecificDate;

        private filterUIDateSimple filterUIDateSimple1;
        private filterUIDateRange filterUIDynamicDate1;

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
            this.rbtnRange = new System.Windows.Forms.RadioButton();
            this.rbtnSpecificDate = new System.Windows.Forms.RadioButton();
            this.filterUIDateSimple1 = new TelmeTro.Filter_Components.filterUIDateSimple();
            this.filterUIDynamicDate1 = new TelmeTro.Filter_Components.filterUIDateRange();
            this.SuspendLayout();
            // 
            // rbtnRange
            // 
            this.rbtnRange.AutoSize = true;
            this.rbtnRange.Location = new System.Drawing.Point(1, 25);
            this.rbtnRange.Margin = new System.Windows.Forms.Padding(3, 2, 0, 3);
            this.rbtnRange.Name = "rbtnRange";
            this.rbtnRange.Size = new System.Drawing.Size(112, 17);
            this.rbtnRange.TabIndex = 2;
            this.rbtnRange.TabStop = true;
            this.rbtnRange.Text = "Pick a date range:";
            this.rbtnRange.UseVisualStyleBackColor = true;
            this.rbtnRange.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.rbtnRange_PreviewKeyDown);
            this.rbtnRange.KeyUp += new System.Windows.Forms.KeyEventHandler(this.rbtnRange_KeyUp);
            this.rbtnRange.CheckedChanged += new System.EventHandler(this.rbtnRange_CheckedChanged);
            this.rbtnRange.KeyDown += new System.Windows.Forms.KeyEventHandler(this.rbtnRange_KeyDown);
            // 
            // rbtnSpecificDate
            // 
            this.rbtnSpecificDate.AutoSize = true;
            this.rbtnSpecificDate.Location = new System.Drawing.Point(1, 4);
            this.rbtnSpecificDate.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.rbtnSpecificDate.Name = "rbtnSpecificDate";
            this.rbtnSpecificDate.Size = new System.Drawing.Size(82, 17);
            this.rbtnSpecificDate.TabIndex = 0;
            this.rbtnSpecificDate.TabStop = true;
            this.rbtnSpecificDate.Text = "Pick a date:";
            this.rbtnSpecificDate.UseVisualStyleBackColor = true;
            this.rbtnSpecificDate.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.rbtnSpecificDate_PreviewKeyDown);
            this.rbtnSpecificDate.KeyUp += new System.Windows.Forms.KeyEventHandler(this.rbtnSpecificDate_KeyUp);
            this.rbtnSpecificDate.CheckedChanged += new System.EventHandler(this.rbtnSpecificDate_CheckedChanged);
            this.rbtnSpecificDate.KeyDown += new System.Windows.Forms.KeyEventHandler(this.rbtnSpecificDate_KeyDown);
            // 
            // filterUIDateSimple1
            // 
            this.filterUIDateSimple1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUIDateSimple1.BackColor = System.Drawing.Color.Transparent;
            this.filterUIDateSimple1.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.Unknown;
            this.filterUIDateSimple1.IsNull = true;
            this.filterUIDateSimple1.Location = new System.Drawing.Point(78, 1);
            this.filterUIDateSimple1.Margin = new System.Windows.Forms.Padding(1);
            this.filterUIDateSimple1.Name = "filterUIDateSimple1";
            this.filterUIDateSimple1.SharePointField = TelmeTro.SPUtils.SPColumnName.Unknown;
            this.filterUIDateSimple1.Size = new System.Drawing.Size(186, 22);
            this.filterUIDateSimple1.TabIndex = 1;
            // 
            // filterUIDynamicDate1
            // 
            this.filterUIDynamicDate1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUIDynamicDate1.BackColor = System.Drawing.Color.Transparent;
            this.filterUIDynamicDate1.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.Unknown;
            this.filterUIDynamicDate1.Location = new System.Drawing.Point(110, 23);
            this.filterUIDynamicDate1.Margin = new System.Windows.Forms.Padding(0, 1, 1, 1);
            this.filterUIDynamicDate1.Name = "filterUIDynamicDate1";
            this.filterUIDynamicDate1.SharePointField = TelmeTro.SPUtils.SPColumnName.Unknown;
            this.filterUIDynamicDate1.Size = new System.Drawing.Size(154, 27);
            this.filterUIDynamicDate1.TabIndex = 3;
            // 
            // filterUIDateAndRangeSimple
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.filterUIDateSimple1);
            this.Controls.Add(this.filterUIDynamicDate1);
            this.Controls.Add(this.rbtnRange);
            this.Controls.Add(this.rbtnSpecificDate);
            this.Name = "filterUIDateAndRangeSimple";
            this.Size = new System.Drawing.Size(265, 50);
            this.Resize += new System.EventHandler(this.filterUIDateAndRange_Resize);
            this.Enter += new System.EventHandler(this.filterUIDateAndRange_Enter);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.filterUIDateAndRange_KeyDown);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
