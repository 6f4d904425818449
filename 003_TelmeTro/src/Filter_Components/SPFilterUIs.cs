/*
 * Three filter controls derived from filterUIBase, each turning the state of its own widgets into
 * Predicate objects added to a Query through SPUtils.AddPredicate, and turning a saved predicate
 * list back into widget state. Each overrides the same four hooks: hasFilter reports whether
 * anything is selected, addPredicates writes at most one predicate, loadPredicates reads only the
 * first predicate given, and clearFilterUI restores the neutral choice. The priority control maps
 * radio buttons to fixed choice strings, the user control maps Anyone, Me or a typed name, and the
 * checkbox control matches one configured field value.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;

using DraraVan;
using DraraVan.Columns;
using DraraVan.Connectors;

using TelmeTro.ErrorsAndReporting;
using TelmeTro.Data;

namespace TelmeTro.Filter_Components
{
    public class filterUIPriority : filterUIBase
    {
	// The Windows.Form Designer has generated the following code:

        private System.ComponentModel.IContainer components;
	private System.Windows.Forms.ImageList imageList1;
	private System.Windows.Forms.GroupBox grpPriority;
	private System.Windows.Forms.RadioButton rbtnPriAny;
	private System.Windows.Forms.RadioButton rbtnPri3;
	private System.Windows.Forms.RadioButton rbtnPri2;
	private System.Windows.Forms.RadioButton rbtnPri1;

        /// <summary>
        /// loadResources sets labels on controls, so it must follow InitializeComponent, which
        /// creates them.
        /// </summary>
        public filterUIPriority() {
            // This call is required by the Windows.Form Designer.
            InitializeComponent();
            loadResources();
        }

        /// <summary>
        /// True only when one of the three priority buttons is checked; Any gives a blank string.
        /// </summary>
        protected override bool hasFilter() {
            return !Utils.IsBlank(getSelectedPriority());
        }

        /// <summary>
        /// The column is built as a Choice column from SPUtils.SPColumnName.Priority; with rbtnPri2
        /// checked the query gains Priority Equals "(2) Normal", and with Any checked nothing is
        /// added.
        /// </summary>
        protected override void addPredicates(Query spQuery) {
            Predicate spQueryPred = null;
            BaseColumn spPriColumn = new BaseColumn($"{SPUtils.SPColumnName.Priority}", "Choice");

            if (!(rbtnPriAny.Checked)) {
                Predicate.Comparisons comparison = Predicate.Comparisons.Equals;
                string selectedPriority = getSelectedPriority();

                if (!Utils.IsBlank(selectedPriority)) {
                    spQueryPred = new Predicate(spPriColumn, comparison, selectedPriority);
                }
            }

            if (spQueryPred != null) {
                SPUtils.AddPredicate(spQuery, spQueryPred);
            }
        }

        /// <summary>
        /// Only the first predicate's value is used; an empty list throws inside the try, is
        /// logged, and returns false, while an unrecognised value falls back to Any.
        /// </summary>
        protected override bool loadPredicates(List<Predicate> predicates) {
            bool result = true;

            try {
                Predicate first = predicates[0];
                selectPriorityValue(first.Value);
            }
            catch (Exception e) {
                Logging.LogException(e);
                result = false;
            }

            return result;
        }

        protected override void clearFilterUI() {
            rbtnPriAny.Checked = true;
        }

        private void loadResources() {
            rbtnPriAny.Text = Res.Filter_Priority_Any;
            grpPriority.Text = Res.FilterPriority_Title;
        }

        /// <summary>
        /// These strings must stay identical to those in selectPriorityValue, or a saved filter
        /// will reload as Any.
        /// </summary>
        private string getSelectedPriority() {
            string selectedPriority = "";

            if (rbtnPri1.Checked) {
                selectedPriority = "(1) High";
            }
            else if (rbtnPri2.Checked) {
                selectedPriority = "(2) Normal";
            }
            else if (rbtnPri3.Checked) {
                selectedPriority = "(3) Low";
            }
            else {
                selectedPriority = "";
            }

            return selectedPriority;
        }

        private void selectPriorityValue(string priorityValue) {
            if (priorityValue == "(1) High") {
                rbtnPri1.Checked = true;
            }
            else if (priorityValue == "(2) Normal") {
                rbtnPri2.Checked = true;
            }
            else if (priorityValue == "(3) Low") {
                rbtnPri3.Checked = true;
            }
            else {
                rbtnPriAny.Checked = true;
            }
        }

	private void grpPriority_Enter(object sender, EventArgs e) {}

        // Clean up any resources being used.
        protected override void Dispose( bool disposing ) {
            if( disposing ) {
                if(components != null) {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

		#region Component Designer generated code
    		/// <summary>
    		/// Required method for Designer support - do not modify
    		/// the contents of this method with the code editor.
    		/// </summary>
    		private void InitializeComponent()
    		{
                this.components = new System.ComponentModel.Container();
                System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(filterUIPriority));
                this.imageList1 = new System.Windows.Forms.ImageList(this.components);
                this.grpPriority = new System.Windows.Forms.GroupBox();
                this.rbtnPriAny = new System.Windows.Forms.RadioButton();
                this.rbtnPri3 = new System.Windows.Forms.RadioButton();
                this.rbtnPri2 = new System.Windows.Forms.RadioButton();
                this.rbtnPri1 = new System.Windows.Forms.RadioButton();
                this.grpPriority.SuspendLayout();
                this.SuspendLayout();
                // 
                // imageList1
                // 
                this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
                this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
                this.imageList1.Images.SetKeyName(0, "MMPriority1.bmp");
                this.imageList1.Images.SetKeyName(1, "MMPriority2.bmp");
                this.imageList1.Images.SetKeyName(2, "MMPriority3.bmp");
                // 
                // grpPriority
                // 
                this.grpPriority.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
                this.grpPriority.Controls.Add(this.rbtnPriAny);
                this.grpPriority.Controls.Add(this.rbtnPri3);
                this.grpPriority.Controls.Add(this.rbtnPri2);
                this.grpPriority.Controls.Add(this.rbtnPri1);
                this.grpPriority.Location = new System.Drawing.Point(2, 0);
                this.grpPriority.Name = "grpPriority";
                this.grpPriority.Size = new System.Drawing.Size(365, 40);
                this.grpPriority.TabIndex = 3;
                this.grpPriority.TabStop = false;
                this.grpPriority.Text = "Priority[]";
                this.grpPriority.Enter += new System.EventHandler(this.grpPriority_Enter);
                // 
                // rbtnPriAny
                // 
                this.rbtnPriAny.Checked = true;
                this.rbtnPriAny.Location = new System.Drawing.Point(13, 11);
                this.rbtnPriAny.Name = "rbtnPriAny";
                this.rbtnPriAny.Size = new System.Drawing.Size(80, 24);
                this.rbtnPriAny.TabIndex = 0;
                this.rbtnPriAny.TabStop = true;
                this.rbtnPriAny.Text = "Any[]";
                this.rbtnPriAny.UseVisualStyleBackColor = true;
                // 
                // rbtnPri3
                // 
                this.rbtnPri3.ImageKey = "MMPriority3.bmp";
                this.rbtnPri3.ImageList = this.imageList1;
                this.rbtnPri3.Location = new System.Drawing.Point(249, 10);
                this.rbtnPri3.Name = "rbtnPri3";
                this.rbtnPri3.Size = new System.Drawing.Size(37, 24);
                this.rbtnPri3.TabIndex = 3;
                this.rbtnPri3.UseVisualStyleBackColor = true;
                // 
                // rbtnPri2
                // 
                this.rbtnPri2.ImageKey = "MMPriority2.bmp";
                this.rbtnPri2.ImageList = this.imageList1;
                this.rbtnPri2.Location = new System.Drawing.Point(174, 10);
                this.rbtnPri2.Name = "rbtnPri2";
                this.rbtnPri2.Size = new System.Drawing.Size(37, 24);
                this.rbtnPri2.TabIndex = 2;
                this.rbtnPri2.UseVisualStyleBackColor = true;
                // 
                // rbtnPri1
                // 
                this.rbtnPri1.ImageKey = "MMPriority1.bmp";
                this.rbtnPri1.ImageList = this.imageList1;
                this.rbtnPri1.Location = new System.Drawing.Point(99, 10);
                this.rbtnPri1.Name = "rbtnPri1";
                this.rbtnPri1.Size = new System.Drawing.Size(37, 24);
                this.rbtnPri1.TabIndex = 1;
                this.rbtnPri1.UseVisualStyleBackColor = true;
                // 
                // filterUIPriority
                // 
                this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
                this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
                this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
                this.Controls.Add(this.grpPriority);
                this.Name = "filterUIPriority";
                this.Size = new System.Drawing.Size(369, 45);
                this.grpPriority.ResumeLayout(false);
                this.ResumeLayout(false);

    		}
		#endregion
    }



    /// <summary>
    /// Filters a person column by the current user, a typed name or email, or no one in particular.
    /// </summary>
    public class filterUIUser : filterUIBase
    {
	// The Windows.Form Designer has generated the following code:

        private System.ComponentModel.IContainer components;
	private System.Windows.Forms.TextBox txtUserName;
	private System.Windows.Forms.RadioButton rbtnSpecify;
	private System.Windows.Forms.RadioButton rbtnMe;
	private System.Windows.Forms.RadioButton rbtnAnyOne;

        /// <summary>
        /// updateNameField runs here so the text box starts greyed while Anyone is checked, and
        /// typed input is capped at Utils.MaxFilterTextFieldLength.
        /// </summary>
        public filterUIUser() {
            InitializeComponent();
            updateNameField();
            txtUserName.MaxLength = Utils.MaxFilterTextFieldLength;
        }

        /// <summary>
        /// Reads _sharePointField for the Me and Anyone labels, which is why it is called from
        /// InitializeUI rather than from the constructor.
        /// </summary>
        private void loadResources() {
            rbtnMe.Text = SPUtils.GetMeDisplay(_sharePointField);
            rbtnAnyOne.Text = SPUtils.GetAnyoneDisplay(_sharePointField);
            rbtnSpecify.Text = Res.FilterPrompt_EnterNameOrEmail;

            // size the name text field, so that it uses up the entire UI width
            txtUserName.Left = rbtnSpecify.Left + rbtnSpecify.Width;
            // Uses the Left just set, so the box stretches from the end of the Specify button to
            // the control's right edge.
            resizeNameTextBox();
        }

        protected override bool hasFilter() {
            return (!(rbtnAnyOne.Checked));
        }

        // this is the entry point for initialization
        public override void InitializeUI() {
            // The base runs first, before loadResources reads _sharePointField.
            base.InitializeUI();
            loadResources();
        }

        /// <summary>
        /// Returns the token "Me" for the current user, the typed text for Specify unless it still
        /// equals the prompt, and an empty string otherwise.
        /// </summary>
        private string getUsername() {
            string username = "";

            if (rbtnMe.Checked) {
                username = "Me";
            }
            else if (rbtnSpecify.Checked) {
                // make sure we didn't get one of the default prompts
                if (txtUserName.Text != Res.FilterPrompt_EnterNameOrEmail) {
                    username = txtUserName.Text;
                }
            }
            else {
                username = "";
            }

            return username;
        }

        /// <summary>
        /// "Me" and a typed name alike select the person's items.
        /// </summary>
        private Predicate.Comparisons getComparison() {
            return Predicate.Comparisons.Equals;
        }

        /// <summary>
        /// Trimming only decides whether to skip; the untrimmed text goes into the predicate, so "
        /// " adds nothing while " ann " is sent with its spaces.
        /// </summary>
        protected override void addPredicates(Query spQuery) {
            string username = getUsername();
            Predicate.Comparisons comparison = getComparison();

            // if they didn't specify a username, don't add a predicate for it
            if (Utils.IsBlank(username.Trim())) {
                return;
            }

            BaseColumn spColumn = SPUtils.GetBaseColumn(_sharePointField);
            Predicate spQueryPred = new Predicate(spColumn, comparison, username);
            SPUtils.AddPredicate(spQuery, spQueryPred);
        }

        /// <summary>
        /// "Me" restores the Me button and any other non-blank value restores Specify with that
        /// text, so a typed name of exactly "Me" reloads as Me; on any exception the error is
        /// logged, shown with the field name, and false returned.
        /// </summary>
        protected override bool loadPredicates(List<Predicate> predicates) {
            bool result = true;

            try {
                Predicate first = predicates[0];

                if (first.Value == "Me") {
                    rbtnMe.Checked = true;
                }
                else if (!Utils.IsBlank(first.Value)) {
                    rbtnSpecify.Checked = true;
                    txtUserName.Text = first.Value;
                }
                else {
                    rbtnAnyOne.Checked = true;
                }

                updateNameField();
            }
            catch (Exception e) {
                Logging.LogException(e);

                string errMsg = Utils.StringFormat(Res.ErrMsg_UnableToLoadFilter,
                    _sharePointField.ToString());

                UIMessaging.ShowErrorMsg(errMsg);
                result = false;
            }

            return result;
        }

        protected override void clearFilterUI() {
            rbtnAnyOne.Checked = true;
            updateNameField();
        }

        /// <summary>
        /// The text box always stays editable; only its colour signals whether Specify is active,
        /// and choosing Specify clears a leftover prompt.
        /// </summary>
        private void updateNameField() {
            // only enable username field if needed
            setTextEnabledState(rbtnSpecify.Checked);

            if (rbtnSpecify.Checked) {
                // delete any default prompts
                if (txtUserName.Text == Res.FilterPrompt_EnterNameOrEmail) {
                    txtUserName.Text = "";
                }
            }
        }

        /// <summary>
        /// Each radio button's CheckedChanged fires for both the button turning off and the one
        /// turning on, so updateNameField may run twice per switch.
        /// </summary>
        private void rbtnMe_CheckedChanged(object sender, System.EventArgs e) {
            updateNameField();
        }

        private void rbtnAnyOne_CheckedChanged(object sender, System.EventArgs e) {
            updateNameField();
        }

        private void rbtnSpecify_CheckedChanged(object sender, System.EventArgs e) {
            updateNameField();
        }

        private void txtUserName_TextChanged(object sender, System.EventArgs e) {
        }

        /// <summary>
        /// Checking Specify here raises rbtnSpecify_CheckedChanged, which then refreshes the text
        /// colour and clears the prompt.
        /// </summary>
        private void txtUserName_Click(object sender, System.EventArgs e) {
            // automatically select the specify option button
            rbtnSpecify.Checked = true;
        }

        private void setTextEnabledState(bool state) {
            if (state) {
                this.txtUserName.ForeColor = System.Drawing.SystemColors.WindowText;
            }
            else {
                this.txtUserName.ForeColor = System.Drawing.Color.DarkGray;
            }
        }

        private void flowLayoutPanel1_Resize(object sender, System.EventArgs e) {
            Utils.ResizeFlowChildren(sender as FlowLayoutPanel);
        }

        private void filterUIUser_Resize(object sender, System.EventArgs e) {
            resizeNameTextBox();
        }

	/// <summary>
	/// Width is the control width less the offset and the box's left edge: a 339-wide control with
	/// the box at 176 gives 339 - 5 - 176 = 158.
	/// </summary>
	private void resizeNameTextBox() {
	    int offset = 5;

	    // size the name text field, so that it uses up the entire UI width
	    this.txtUserName.Width = this.Width - offset - this.txtUserName.Left;
	}

        // Clean up any resources being used.
        protected override void Dispose( bool disposing ) {
            if( disposing ) {
                if(components != null) {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

		#region Component Designer generated code
    		/// <summary>
    		/// Required method for Designer support - do not modify
    		/// the contents of this method with the code editor.
    		/// </summary>
    		private void InitializeComponent()
    		{
                this.txtUserName = new System.Windows.Forms.TextBox();
                this.rbtnSpecify = new System.Windows.Forms.RadioButton();
                this.rbtnMe = new System.Windows.Forms.RadioButton();
                this.rbtnAnyOne = new System.Windows.Forms.RadioButton();
                this.SuspendLayout();
                // 
                // txtUserName
                // 
                this.txtUserName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                            | System.Windows.Forms.AnchorStyles.Right)));
                this.txtUserName.Location = new System.Drawing.Point(176, 35);
                this.txtUserName.Margin = new System.Windows.Forms.Padding(0, 1, 1, 1);
                this.txtUserName.Name = "txtUserName";
                this.txtUserName.Size = new System.Drawing.Size(161, 20);
                this.txtUserName.TabIndex = 3;
                this.txtUserName.TextChanged += new System.EventHandler(this.txtUserName_TextChanged);
                this.txtUserName.Click += new System.EventHandler(this.txtUserName_Click);
                // 
                // rbtnSpecify
                // 
                this.rbtnSpecify.AutoSize = true;
                this.rbtnSpecify.Location = new System.Drawing.Point(1, 37);
                this.rbtnSpecify.Margin = new System.Windows.Forms.Padding(1, 2, 0, 1);
                this.rbtnSpecify.Name = "rbtnSpecify";
                this.rbtnSpecify.Size = new System.Drawing.Size(176, 17);
                this.rbtnSpecify.TabIndex = 2;
                this.rbtnSpecify.TabStop = true;
                this.rbtnSpecify.Text = "Enter a name or email address:[]";
                this.rbtnSpecify.UseVisualStyleBackColor = true;
                this.rbtnSpecify.CheckedChanged += new System.EventHandler(this.rbtnSpecify_CheckedChanged);
                // 
                // rbtnMe
                // 
                this.rbtnMe.AutoSize = true;
                this.rbtnMe.Location = new System.Drawing.Point(1, 19);
                this.rbtnMe.Margin = new System.Windows.Forms.Padding(1);
                this.rbtnMe.Name = "rbtnMe";
                this.rbtnMe.Size = new System.Drawing.Size(61, 17);
                this.rbtnMe.TabIndex = 1;
                this.rbtnMe.TabStop = true;
                this.rbtnMe.Text = "Myself[]";
                this.rbtnMe.UseVisualStyleBackColor = true;
                this.rbtnMe.CheckedChanged += new System.EventHandler(this.rbtnMe_CheckedChanged);
                // 
                // rbtnAnyOne
                // 
                this.rbtnAnyOne.AutoSize = true;
                this.rbtnAnyOne.Location = new System.Drawing.Point(1, 1);
                this.rbtnAnyOne.Margin = new System.Windows.Forms.Padding(1);
                this.rbtnAnyOne.Name = "rbtnAnyOne";
                this.rbtnAnyOne.Size = new System.Drawing.Size(67, 17);
                this.rbtnAnyOne.TabIndex = 0;
                this.rbtnAnyOne.TabStop = true;
                this.rbtnAnyOne.Text = "Anyone[]";
                this.rbtnAnyOne.UseVisualStyleBackColor = true;
                this.rbtnAnyOne.CheckedChanged += new System.EventHandler(this.rbtnAnyOne_CheckedChanged);
                // 
                // filterUIUser
                // 
                this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
                this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
                this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
                this.Controls.Add(this.rbtnSpecify);
                this.Controls.Add(this.txtUserName);
                this.Controls.Add(this.rbtnAnyOne);
                this.Controls.Add(this.rbtnMe);
                this.Margin = new System.Windows.Forms.Padding(0);
                this.Name = "filterUIUser";
                this.Size = new System.Drawing.Size(339, 58);
                this.Resize += new System.EventHandler(this.filterUIUser_Resize);
                this.ResumeLayout(false);
                this.PerformLayout();

    		}
		#endregion
    }



    /// <summary>
    /// Adds an equality filter on one field for a single value, shown as a checkbox whose label is
    /// set through Prompt.
    /// </summary>
    public class filterUICheckbox : filterUIBase
    {
	// The Windows.Form Designer has generated the following code:

        private System.ComponentModel.IContainer components;
	private System.Windows.Forms.CheckBox chkFilterOn;

        public filterUICheckbox() {
            // This call is required by the Windows.Form Designer.
            InitializeComponent();
        }

        public string Prompt {
            get { return this.chkFilterOn.Text; }
            set { this.chkFilterOn.Text = value; }
        }

        /// <summary>
        /// The value compared against _sharePointField when the box is checked, and matched when a
        /// saved filter is loaded.
        /// </summary>
        public string SharePointFieldValue {
            get { return _fieldValue; }
            set { _fieldValue = value; }
        }

        protected override bool hasFilter() {
            return (chkFilterOn.Checked);
        }

        /// <summary>
        /// When checked, adds _sharePointField Equals _fieldValue; when unchecked, adds nothing.
        /// </summary>
        protected override void addPredicates(Query spQuery) {
            if (chkFilterOn.Checked) {
                BaseColumn spColumn = SPUtils.GetBaseColumn(_sharePointField);
                Predicate spQueryPred = new Predicate(spColumn, Predicate.Comparisons.Equals, _fieldValue);
                SPUtils.AddPredicate(spQuery, spQueryPred);
            }
        }

        /// <summary>
        /// The box is checked only when the first predicate is an Equals on the same value as
        /// _fieldValue; any other predicate leaves the box as it was, and the result is true either
        /// way.
        /// </summary>
        protected override bool loadPredicates(List<Predicate> predicates) {
            bool result = true;

            Predicate first = predicates[0];

            if ((first.Comparison == Predicate.Comparisons.Equals) && (first.Value == _fieldValue)) {
                chkFilterOn.Checked = true;
            }

            return result;
        }

        protected override void clearFilterUI() {
            chkFilterOn.Checked = false;
        }

        // Clean up any resources being used.
        protected override void Dispose( bool disposing ) {
            if( disposing ) {
                if(components != null) {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

		#region Component Designer generated code
    		/// <summary>
    		/// Required method for Designer support - do not modify
    		/// the contents of this method with the code editor.
    		/// </summary>
    		private void InitializeComponent()
    		{
                this.chkFilterOn = new System.Windows.Forms.CheckBox();
                this.SuspendLayout();
                // 
                // chkFilterOn
                // 
                this.chkFilterOn.Location = new System.Drawing.Point(1, 1);
                this.chkFilterOn.Name = "chkFilterOn";
                this.chkFilterOn.Size = new System.Drawing.Size(146, 17);
                this.chkFilterOn.TabIndex = 0;
                this.chkFilterOn.Text = "checkBox1";
                this.chkFilterOn.UseVisualStyleBackColor = true;
                // 
                // filterUICheckbox
                // 
                this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
                this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
                this.Controls.Add(this.chkFilterOn);
                this.Name = "filterUICheckbox";
                this.Size = new System.Drawing.Size(150, 18);
                this.ResumeLayout(false);

    		}
		#endregion
    }
}
