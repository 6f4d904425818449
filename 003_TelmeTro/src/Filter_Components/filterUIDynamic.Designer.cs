namespace TelmeTro.Filter_Components
{
    partial class filterUIDynamic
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(filterUIDynamic));
            this.pictBusy = new System.Windows.Forms.PictureBox();
            this.cboField = new System.Windows.Forms.ComboBox();
            this.cboValue = new System.Windows.Forms.ComboBox();
            this.comparisonSelector = new TelmeTro.UI_Components.ComparisonSelector();
            this.txtFreeFormValue = new System.Windows.Forms.TextBox();
            this.nullableDateControl1 = new TelmeTro.UI_Components.NullableDateControl();
            this.numericInput = new System.Windows.Forms.NumericUpDown();
            this.lblBoolOperator = new System.Windows.Forms.Label();
            this.userInput = new TelmeTro.Filter_Components.filterUIUserText();
            this.filterUIDateRange1 = new TelmeTro.Filter_Components.filterUIDateRange();
            ((System.ComponentModel.ISupportInitialize)(this.pictBusy)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericInput)).BeginInit();
            this.SuspendLayout();
            // 
            // pictBusy
            // 
            this.pictBusy.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictBusy.Image = ((System.Drawing.Image)(resources.GetObject("pictBusy.Image")));
            this.pictBusy.InitialImage = ((System.Drawing.Image)(resources.GetObject("pictBusy.InitialImage")));
            this.pictBusy.Location = new System.Drawing.Point(125, 2);
            this.pictBusy.Name = "pictBusy";
            this.pictBusy.Size = new System.Drawing.Size(16, 16);
            this.pictBusy.TabIndex = 1;
            this.pictBusy.TabStop = false;
            this.pictBusy.Visible = false;
            // 
            // cboField
            // 
            this.cboField.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboField.FormattingEnabled = true;
            this.cboField.Location = new System.Drawing.Point(1, 0);
            this.cboField.Name = "cboField";
            this.cboField.Size = new System.Drawing.Size(141, 21);
            this.cboField.TabIndex = 0;
            this.cboField.SelectedIndexChanged += new System.EventHandler(this.cboField_SelectedIndexChanged);
            // 
            // cboValue
            // 
            this.cboValue.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cboValue.FormattingEnabled = true;
            this.cboValue.Location = new System.Drawing.Point(301, 27);
            this.cboValue.Name = "cboValue";
            this.cboValue.Size = new System.Drawing.Size(148, 21);
            this.cboValue.TabIndex = 3;
            // 
            // comparisonSelector
            // 
            this.comparisonSelector.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.comparisonSelector.BackColor = System.Drawing.Color.Transparent;
            this.comparisonSelector.IncludeAllComparison = false;
            this.comparisonSelector.IncludeRangeComparison = false;
            this.comparisonSelector.Location = new System.Drawing.Point(148, 0);
            this.comparisonSelector.Name = "comparisonSelector";
            this.comparisonSelector.Size = new System.Drawing.Size(145, 23);
            this.comparisonSelector.TabIndex = 4;
            this.comparisonSelector.UseAlternateDateComparisonFormat = false;
            this.comparisonSelector.SelectionChanged += new TelmeTro.UI_Components.ComparisonSelector.SelectionChangedEventHandler(this.comparisonSelector_SelectionChanged);
            // 
            // txtFreeFormValue
            // 
            this.txtFreeFormValue.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFreeFormValue.Location = new System.Drawing.Point(299, 0);
            this.txtFreeFormValue.Name = "txtFreeFormValue";
            this.txtFreeFormValue.Size = new System.Drawing.Size(148, 20);
            this.txtFreeFormValue.TabIndex = 5;
            // 
            // nullableDateControl1
            // 
            this.nullableDateControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.nullableDateControl1.BackColor = System.Drawing.Color.Transparent;
            this.nullableDateControl1.Location = new System.Drawing.Point(301, 54);
            this.nullableDateControl1.Name = "nullableDateControl1";
            this.nullableDateControl1.Size = new System.Drawing.Size(148, 24);
            this.nullableDateControl1.TabIndex = 6;
            // 
            // numericInput
            // 
            this.numericInput.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.numericInput.Location = new System.Drawing.Point(301, 84);
            this.numericInput.Maximum = new decimal(new int[] {
            1,
            0,
            0,
            -2147483648});
            this.numericInput.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            -2147483648});
            this.numericInput.Name = "numericInput";
            this.numericInput.Size = new System.Drawing.Size(148, 20);
            this.numericInput.TabIndex = 7;
            this.numericInput.Value = new decimal(new int[] {
            1,
            0,
            0,
            -2147483648});
            this.numericInput.ValueChanged += new System.EventHandler(this.numericInput_ValueChanged);
            // 
            // lblBoolOperator
            // 
            this.lblBoolOperator.AutoSize = true;
            this.lblBoolOperator.Location = new System.Drawing.Point(152, 4);
            this.lblBoolOperator.Name = "lblBoolOperator";
            this.lblBoolOperator.Size = new System.Drawing.Size(45, 13);
            this.lblBoolOperator.TabIndex = 8;
            this.lblBoolOperator.Text = "Equals[]";
            // 
            // userInput
            // 
            this.userInput.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.userInput.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.userInput.Comparison = DraraVan.Connectors.Predicate.Comparisons.Like;
            this.userInput.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.userInput.Location = new System.Drawing.Point(301, 111);
            this.userInput.Margin = new System.Windows.Forms.Padding(0);
            this.userInput.Name = "userInput";
            this.userInput.SharePointField = TelmeTro.SPUtils.SPColumnName.Unknown;
            this.userInput.Size = new System.Drawing.Size(148, 21);
            this.userInput.TabIndex = 9;
            this.userInput.Value = Res.Cmd_AddToSC_Accelerator;
            // 
            // filterUIDateRange1
            // 
            this.filterUIDateRange1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.filterUIDateRange1.BackColor = System.Drawing.Color.Transparent;
            this.filterUIDateRange1.InitialConjunction = DraraVan.Connectors.Query.Conjunctions.And;
            this.filterUIDateRange1.Location = new System.Drawing.Point(300, 139);
            this.filterUIDateRange1.Margin = new System.Windows.Forms.Padding(0, 1, 1, 1);
            this.filterUIDateRange1.Name = "filterUIDateRange1";
            this.filterUIDateRange1.SharePointField = TelmeTro.SPUtils.SPColumnName.Unknown;
            this.filterUIDateRange1.Size = new System.Drawing.Size(148, 27);
            this.filterUIDateRange1.TabIndex = 10;
            // 
            // filterUIDynamic
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.filterUIDateRange1);
            this.Controls.Add(this.userInput);
            this.Controls.Add(this.lblBoolOperator);
            this.Controls.Add(this.pictBusy);
            this.Controls.Add(this.numericInput);
            this.Controls.Add(this.nullableDateControl1);
            this.Controls.Add(this.txtFreeFormValue);
            this.Controls.Add(this.comparisonSelector);
            this.Controls.Add(this.cboValue);
            this.Controls.Add(this.cboField);
            this.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.Name = "filterUIDynamic";
            this.Size = new System.Drawing.Size(449, 165);
            this.Load += new System.EventHandler(this.filterUIDynamic_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pictBusy)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericInput)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.PictureBox pictBusy;
        private System.Windows.Forms.ComboBox cboField;
        private System.Windows.Forms.ComboBox cboValue;
        private TelmeTro.UI_Components.ComparisonSelector comparisonSelector;
        private System.Windows.Forms.TextBox txtFreeFormValue;
        private TelmeTro.UI_Components.NullableDateControl nullableDateControl1;
        private System.Windows.Forms.NumericUpDown numericInput;
        private System.Windows.Forms.Label lblBoolOperator;
        private filterUIUserText userInput;
        private filterUIDateRange filterUIDateRange1;
    }
}
