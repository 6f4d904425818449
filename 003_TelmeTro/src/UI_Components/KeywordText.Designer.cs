namespace TelmeTro.UI_Components
{
  partial class KeywordText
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
      this.txtKeywords = new System.Windows.Forms.TextBox();
      this.SuspendLayout();
      // 
      // txtKeywords
      // 
      this.txtKeywords.Dock = System.Windows.Forms.DockStyle.Fill;
      this.txtKeywords.Location = new System.Drawing.Point(0, 0);
      this.txtKeywords.Name = "txtKeywords";
      this.txtKeywords.Size = new System.Drawing.Size(242, 20);
      this.txtKeywords.TabIndex = 0;
      this.txtKeywords.TextChanged += new System.EventHandler(this.textBox1_TextChanged);
      // 
      // KeywordText
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.txtKeywords);
      this.Name = "KeywordText";
      this.Size = new System.Drawing.Size(242, 20);
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    private System.Windows.Forms.TextBox txtKeywords;
  }
}
