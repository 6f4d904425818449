namespace TelmeTro.Wizards.Navigator
{
partial class SequenceMap
{
  /// <summary> 
  /// Required designer variable.
  /// </summary>
  private System.ComponentModel.IContainer components = null;
  private System.Windows.Forms.Panel pnlControlBackground;
  private System.Windows.Forms.PictureBox pictSequenceMapBackground;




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
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SequenceMap));
      this.pnlControlBackground = new System.Windows.Forms.Panel();
      this.pictSequenceMapBackground = new System.Windows.Forms.PictureBox();
      this.pnlControlBackground.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.pictSequenceMapBackground)).BeginInit();
      this.SuspendLayout();
      // 
      // pnlControlBackground
      // 
      this.pnlControlBackground.BackColor = System.Drawing.Color.Transparent;
      this.pnlControlBackground.Controls.Add(this.pictSequenceMapBackground);
      this.pnlControlBackground.Dock = System.Windows.Forms.DockStyle.Fill;
      this.pnlControlBackground.Location = new System.Drawing.Point(0, 0);
      this.pnlControlBackground.Name = "pnlControlBackground";
      this.pnlControlBackground.Size = new System.Drawing.Size(177, 407);
      this.pnlControlBackground.TabIndex = 0;
      // 
      // pictSequenceMapBackground
      // 
      this.pictSequenceMapBackground.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
      this.pictSequenceMapBackground.Image = ((System.Drawing.Image)(resources.GetObject("pictSequenceMapBackground.Image")));
      this.pictSequenceMapBackground.Location = new System.Drawing.Point(0, 0);
      this.pictSequenceMapBackground.Name = "pictSequenceMapBackground";
      this.pictSequenceMapBackground.Size = new System.Drawing.Size(177, 407);
      this.pictSequenceMapBackground.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
      this.pictSequenceMapBackground.TabIndex = 0;
      this.pictSequenceMapBackground.TabStop = false;
      // 
      // SequenceMap
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.pnlControlBackground);
      this.Name = "SequenceMap";
      this.Size = new System.Drawing.Size(177, 407);
      this.pnlControlBackground.ResumeLayout(false);
      this.pnlControlBackground.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.pictSequenceMapBackground)).EndInit();
      this.ResumeLayout(false);

  }
  #endregion
}
}
