namespace TelmeTro.Wizards.Navigator
{
partial class Navigator
{
  /// <summary> 
  /// Required designer variable.
  /// </summary>
  private System.ComponentModel.IContainer components = null;
  private System.Windows.Forms.Button btnNext;
  private System.Windows.Forms.Button btnPrevious;
  private System.Windows.Forms.Button btnFinish;
  private System.Windows.Forms.Button btnCancel;
  private SequenceMap wizardSequenceMap1;
  private System.Windows.Forms.Panel pnlContents;
  private System.Windows.Forms.Label lblStageLongTitle;
  private System.Windows.Forms.Panel panel1;
  private System.Windows.Forms.Panel pnlNavButtons;
  private System.Windows.Forms.Panel panel2;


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
      this.btnNext = new System.Windows.Forms.Button();
      this.btnPrevious = new System.Windows.Forms.Button();
      this.btnFinish = new System.Windows.Forms.Button();
      this.btnCancel = new System.Windows.Forms.Button();
      this.pnlContents = new System.Windows.Forms.Panel();
      this.lblStageLongTitle = new System.Windows.Forms.Label();
      this.panel1 = new System.Windows.Forms.Panel();
      this.pnlNavButtons = new System.Windows.Forms.Panel();
      this.panel2 = new System.Windows.Forms.Panel();
      this.wizardSequenceMap1 = new SequenceMap();
      this.pnlNavButtons.SuspendLayout();
      this.panel2.SuspendLayout();
      this.SuspendLayout();
      // 
      // btnNext
      // 
      this.btnNext.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.btnNext.Location = new System.Drawing.Point(219, 16);
      this.btnNext.Name = "btnNext";
      this.btnNext.Size = new System.Drawing.Size(82, 23);
      this.btnNext.TabIndex = 2;
      this.btnNext.Text = "Next[]";
      this.btnNext.UseVisualStyleBackColor = true;
      this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
      // 
      // btnPrevious
      // 
      this.btnPrevious.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.btnPrevious.Location = new System.Drawing.Point(134, 16);
      this.btnPrevious.Name = "btnPrevious";
      this.btnPrevious.Size = new System.Drawing.Size(82, 23);
      this.btnPrevious.TabIndex = 1;
      this.btnPrevious.Text = "Previous[]";
      this.btnPrevious.UseVisualStyleBackColor = true;
      this.btnPrevious.Click += new System.EventHandler(this.btnPrevious_Click);
      // 
      // btnFinish
      // 
      this.btnFinish.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.btnFinish.Location = new System.Drawing.Point(324, 16);
      this.btnFinish.Name = "btnFinish";
      this.btnFinish.Size = new System.Drawing.Size(82, 23);
      this.btnFinish.TabIndex = 3;
      this.btnFinish.Text = "Finish[]";
      this.btnFinish.UseVisualStyleBackColor = true;
      this.btnFinish.Click += new System.EventHandler(this.btnFinish_Click);
      // 
      // btnCancel
      // 
      this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.btnCancel.Location = new System.Drawing.Point(409, 16);
      this.btnCancel.Name = "btnCancel";
      this.btnCancel.Size = new System.Drawing.Size(82, 23);
      this.btnCancel.TabIndex = 4;
      this.btnCancel.Text = "Cancel[]";
      this.btnCancel.UseVisualStyleBackColor = true;
      this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
      // 
      // pnlContents
      // 
      this.pnlContents.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                  | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.pnlContents.BackColor = System.Drawing.Color.Transparent;
      this.pnlContents.Location = new System.Drawing.Point(2, 45);
      this.pnlContents.Name = "pnlContents";
      this.pnlContents.Size = new System.Drawing.Size(322, 265);
      this.pnlContents.TabIndex = 5;
      // 
      // lblStageLongTitle
      // 
      this.lblStageLongTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.lblStageLongTitle.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.lblStageLongTitle.Location = new System.Drawing.Point(11, 16);
      this.lblStageLongTitle.Name = "lblStageLongTitle";
      this.lblStageLongTitle.Size = new System.Drawing.Size(311, 18);
      this.lblStageLongTitle.TabIndex = 6;
      this.lblStageLongTitle.Text = "<Stage LongTitle>";
      // 
      // panel1
      // 
      this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.panel1.BackColor = System.Drawing.Color.DodgerBlue;
      this.panel1.Location = new System.Drawing.Point(12, 40);
      this.panel1.Name = "panel1";
      this.panel1.Size = new System.Drawing.Size(300, 3);
      this.panel1.TabIndex = 7;
      // 
      // pnlNavButtons
      // 
      this.pnlNavButtons.BackColor = System.Drawing.SystemColors.Control;
      this.pnlNavButtons.Controls.Add(this.btnNext);
      this.pnlNavButtons.Controls.Add(this.btnPrevious);
      this.pnlNavButtons.Controls.Add(this.btnFinish);
      this.pnlNavButtons.Controls.Add(this.btnCancel);
      this.pnlNavButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
      this.pnlNavButtons.Location = new System.Drawing.Point(0, 310);
      this.pnlNavButtons.Name = "pnlNavButtons";
      this.pnlNavButtons.Size = new System.Drawing.Size(502, 53);
      this.pnlNavButtons.TabIndex = 8;
      // 
      // panel2
      // 
      this.panel2.Controls.Add(this.lblStageLongTitle);
      this.panel2.Controls.Add(this.panel1);
      this.panel2.Controls.Add(this.pnlContents);
      this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
      this.panel2.Location = new System.Drawing.Point(177, 0);
      this.panel2.Name = "panel2";
      this.panel2.Size = new System.Drawing.Size(325, 310);
      this.panel2.TabIndex = 9;
      this.panel2.Paint += new System.Windows.Forms.PaintEventHandler(this.panel2_Paint);
      // 
      // wizardSequenceMap1
      // 
      this.wizardSequenceMap1.Dock = System.Windows.Forms.DockStyle.Left;
      this.wizardSequenceMap1.Location = new System.Drawing.Point(0, 0);
      this.wizardSequenceMap1.Margin = new System.Windows.Forms.Padding(4);
      this.wizardSequenceMap1.Name = "wizardSequenceMap1";
      this.wizardSequenceMap1.Size = new System.Drawing.Size(177, 310);
      this.wizardSequenceMap1.TabIndex = 4;
      // 
      // Navigator
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.BackColor = System.Drawing.Color.White;
      this.Controls.Add(this.panel2);
      this.Controls.Add(this.wizardSequenceMap1);
      this.Controls.Add(this.pnlNavButtons);
      this.Name = "Navigator";
      this.Size = new System.Drawing.Size(502, 363);
      this.pnlNavButtons.ResumeLayout(false);
      this.panel2.ResumeLayout(false);
      this.ResumeLayout(false);

  }
  #endregion

}
}
