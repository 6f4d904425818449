using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace TelmeTro.Filter_Components
{
    partial class filterUITextSelection
    {
        private IContainer components;
        private PictureBox pictBusy;
        private ComboBox cboSelection;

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
            ComponentResourceManager resources = new ComponentResourceManager(typeof(filterUITextSelection));
            this.cboSelection = new System.Windows.Forms.ComboBox();
            this.pictBusy = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.pictBusy)).BeginInit();
            this.SuspendLayout();
            // 
            // cboSelection
            // 
            this.cboSelection.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboSelection.FormattingEnabled = true;
            this.cboSelection.Location = new System.Drawing.Point(1, 0);
            this.cboSelection.Name = "cboSelection";
            this.cboSelection.Size = new System.Drawing.Size(253, 21);
            this.cboSelection.TabIndex = 0;
            this.cboSelection.SelectedIndexChanged += new System.EventHandler(this.cboSelection_SelectedIndexChanged);
            this.cboSelection.TextChanged += new System.EventHandler(this.cboSelection_TextChanged);
            // 
            // pictBusy
            // 
            this.pictBusy.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictBusy.Image = ((System.Drawing.Image)(resources.GetObject("pictBusy.Image")));
            this.pictBusy.InitialImage = ((System.Drawing.Image)(resources.GetObject("pictBusy.InitialImage")));
            this.pictBusy.Location = new System.Drawing.Point(237, 3);
            this.pictBusy.Name = "pictBusy";
            this.pictBusy.Size = new System.Drawing.Size(16, 16);
            this.pictBusy.TabIndex = 1;
            this.pictBusy.TabStop = false;
            this.pictBusy.Visible = false;
            // 
            // filterUITextSelection
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = Color.Transparent;
            this.Controls.Add(this.pictBusy);
            this.Controls.Add(this.cboSelection);
            this.Name = "filterUITextSelection";
            this.Size = new System.Drawing.Size(257, 24);
            ((System.ComponentModel.ISupportInitialize)(this.pictBusy)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
