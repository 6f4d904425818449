namespace TelmeTro.UI_Components
{
  partial class NullableDateControl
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

    private void InitializeComponent()
    {
      this.txtDateCover = new System.Windows.Forms.TextBox();
      this.dtpDate = new System.Windows.Forms.DateTimePicker();
      this.SuspendLayout();
      // 
      // txtDateCover
      // 
      this.txtDateCover.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
      this.txtDateCover.BackColor = System.Drawing.SystemColors.Window;
      this.txtDateCover.Enabled = false;
      this.txtDateCover.Location = new System.Drawing.Point(1, 0);
      this.txtDateCover.Name = "txtDateCover";
      this.txtDateCover.Size = new System.Drawing.Size(167, 20);
      this.txtDateCover.TabIndex = 9;
      this.txtDateCover.Click += new System.EventHandler(this.txtDateCover_Click);
      // 
      // dtpDate
      // 
      this.dtpDate.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
      this.dtpDate.Location = new System.Drawing.Point(1, 0);
      this.dtpDate.Name = "dtpDate";
      this.dtpDate.Size = new System.Drawing.Size(199, 20);
      this.dtpDate.TabIndex = 8;
      this.dtpDate.ValueChanged += new System.EventHandler(this.dtpDate_ValueChanged);
      this.dtpDate.DropDown += new System.EventHandler(this.dtpDate_DropDown);
      // 
      // NullableDateControl
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.BackColor = System.Drawing.Color.Turquoise;
      this.Controls.Add(this.txtDateCover);
      this.Controls.Add(this.dtpDate);
      this.Name = "NullableDateControl";
      this.Size = new System.Drawing.Size(203, 24);
      this.Resize += new System.EventHandler(this.NullableDateControl_Resize);
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    private System.Windows.Forms.TextBox txtDateCover;
    private System.Windows.Forms.DateTimePicker dtpDate;
  }
}
