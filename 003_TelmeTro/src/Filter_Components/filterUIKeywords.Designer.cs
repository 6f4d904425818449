namespace TelmeTro.Filter_Components
{
    public partial class filterUIKeywords : TelmeTro.Filter_Components.filterUIBase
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
            this.txtNewKeyword = new System.Windows.Forms.TextBox();
            this.btnAddKeyword = new System.Windows.Forms.Button();
            this.lstViewKeywords = new System.Windows.Forms.ListView();
            this.lblPrompt = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // txtNewKeyword
            // 
            this.txtNewKeyword.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtNewKeyword.Location = new System.Drawing.Point(140, 3);
            this.txtNewKeyword.Name = "txtNewKeyword";
            this.txtNewKeyword.Size = new System.Drawing.Size(128, 20);
            this.txtNewKeyword.TabIndex = 0;
            // 
            // btnAddKeyword
            // 
            this.btnAddKeyword.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAddKeyword.Location = new System.Drawing.Point(270, 2);
            this.btnAddKeyword.Name = "btnAddKeyword";
            this.btnAddKeyword.Size = new System.Drawing.Size(72, 23);
            this.btnAddKeyword.TabIndex = 1;
            this.btnAddKeyword.Text = "Add[]";
            this.btnAddKeyword.UseVisualStyleBackColor = true;
            this.btnAddKeyword.Click += new System.EventHandler(this.btnAddKeyword_Click);
            // 
            // lstViewKeywords
            // 
            this.lstViewKeywords.Activation = System.Windows.Forms.ItemActivation.OneClick;
            this.lstViewKeywords.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lstViewKeywords.HideSelection = false;
            this.lstViewKeywords.HoverSelection = true;
            this.lstViewKeywords.LabelEdit = true;
            this.lstViewKeywords.Location = new System.Drawing.Point(3, 27);
            this.lstViewKeywords.Name = "lstViewKeywords";
            this.lstViewKeywords.Size = new System.Drawing.Size(340, 97);
            this.lstViewKeywords.TabIndex = 2;
            this.lstViewKeywords.UseCompatibleStateImageBehavior = false;
            this.lstViewKeywords.View = System.Windows.Forms.View.SmallIcon;
            this.lstViewKeywords.KeyUp += new System.Windows.Forms.KeyEventHandler(this.lstViewKeywords_KeyUp);
            // 
            // lblPrompt
            // 
            this.lblPrompt.Location = new System.Drawing.Point(5, 3);
            this.lblPrompt.Name = "lblPrompt";
            this.lblPrompt.Size = new System.Drawing.Size(130, 19);
            this.lblPrompt.TabIndex = 6;
            this.lblPrompt.Text = "Exclude Keywords[]";
            this.lblPrompt.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // filterUIKeywords
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.txtNewKeyword);
            this.Controls.Add(this.lblPrompt);
            this.Controls.Add(this.btnAddKeyword);
            this.Controls.Add(this.lstViewKeywords);
            this.Name = "filterUIKeywords";
            this.Size = new System.Drawing.Size(346, 128);
            this.Resize += new System.EventHandler(this.filterUIKeywords_Resize);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.TextBox txtNewKeyword;
        private System.Windows.Forms.Button btnAddKeyword;
        private System.Windows.Forms.ListView lstViewKeywords;
        private System.Windows.Forms.Label lblPrompt;
    }
}
