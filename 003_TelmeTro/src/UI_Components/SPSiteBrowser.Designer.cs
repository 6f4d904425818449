namespace TelmeTro.UI_Components {
  partial class SPSiteBrowser {
    /// <summary> 
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    /// <summary> 
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing) {
      if (disposing && (components != null)) {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Component Designer generated code

    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent() {
      this.treeSites = new System.Windows.Forms.TreeView();
      this.SuspendLayout();
      // 
      // treeSites
      // 
      this.treeSites.Dock = System.Windows.Forms.DockStyle.Fill;
      this.treeSites.ItemHeight = 18;
      this.treeSites.Location = new System.Drawing.Point(0, 0);
      this.treeSites.Name = "treeSites";
      this.treeSites.Size = new System.Drawing.Size(256, 224);
      this.treeSites.TabIndex = 0;
      this.treeSites.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.treeSites_AfterCheck);
      this.treeSites.BeforeExpand += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeSites_BeforeExpand);
      this.treeSites.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeSites_AfterSelect);
      this.treeSites.BeforeCheck += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeSites_BeforeCheck);
      this.treeSites.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.treeSites_AfterExpand);
      // 
      // SPSiteBrowser
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.treeSites);
      this.Name = "SPSiteBrowser";
      this.Size = new System.Drawing.Size(256, 224);
      this.ResumeLayout(false);

    }

    #endregion

    private System.Windows.Forms.TreeView treeSites;


  }
}
