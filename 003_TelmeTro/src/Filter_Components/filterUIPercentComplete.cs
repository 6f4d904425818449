/*
 * Provides a percent-complete range filter in which a checkbox turns the filter on and two spin
 * boxes, each limited to 0 through 100, give the lower and upper bound. When predicates are built,
 * reversed bounds are first swapped in the controls. A full 0–100 range then adds nothing, equal
 * bounds become one Equals predicate, and other ranges become a GreaterThanOrEqual and/or
 * LessThanOrEqual predicate on the Number-typed PercentComplete column, with values divided by 100
 * first. loadPredicates does the reverse, multiplying stored fractions by 100 to restore the spin
 * boxes. Null percent values are added only for ranges starting at 0, and only when the
 * SPConversionNullPercentEqualsZero setting is on.
 */
using Convert = System.Convert;
using Logging = TelmeTro.Logging;
using Utils = TelmeTro.Utils;
using SPUtils = TelmeTro.SPUtils;
using UIMessaging = TelmeTro.UIMessaging;

namespace TelmeTro.Filter_Components
{
    public class filterUIPercentComplete : filterUIBase
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.Label lblAnd;
        /// <summary>
        /// Upper bound shared by the spin box limits, the clamp in checkPercentCompleteValue, the
        /// full-range test and the decision to leave out a LessThanOrEqual predicate.
        /// </summary>
        private readonly int maxPercentComplete = 100;
        private System.Windows.Forms.NumericUpDown numRangeTop;
        /// <summary>
        /// Lower bound. A range starting here gets no GreaterThanOrEqual predicate and can pull in
        /// null values.
        /// </summary>
        private readonly int minPercentComplete = 0;
        private System.Windows.Forms.NumericUpDown numRangeBottom;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.CheckBox chkFilterEnabled;


        public filterUIPercentComplete()
        {
            InitializeComponent();
            // Limits are applied after InitializeComponent so that both spin boxes use the same
            // bounds as the clamping and predicate code.
            this.numRangeTop.Maximum = this.maxPercentComplete;
            this.numRangeTop.Minimum = this.minPercentComplete;
            this.numRangeBottom.Maximum = this.maxPercentComplete;
            this.numRangeBottom.Minimum = this.minPercentComplete;
            loadResources();
        }

        private void loadResources()
        {
            chkFilterEnabled.Text = Res.Filter_PercentCompletePrefix;
            lblAnd.Text = Res.Filter_Complete_RangeBetweenAnd;
        }

        /// <summary>
        /// Only the checkbox decides whether the filter is active; the spin box values are not
        /// inspected.
        /// </summary>
        protected override bool hasFilter()
        {
            return chkFilterEnabled.Checked;

        }


        protected override void addPredicates(DraraVan.Connectors.Query spQuery)
        {
            // Bounds are normalised first so the checks below can assume bottom ≤ top. For
            // example, 70 and 30 are swapped to 30 and 70, and the swap is visible in the
            // controls.
            adjustPercentComplete();
            DraraVan.Columns.BaseColumn baseColumn;
            DraraVan.Connectors.Predicate pred;
            baseColumn = new DraraVan.Columns.BaseColumn(SPUtils.SPColumnName.PercentComplete.ToString(), "Number");

            if (this.valuesCoverFullRange() == true)
            {
                Logging.Log("No filter for percent complete.  Values cover entire range");
                return;
            }
            else if (numRangeBottom.Value == numRangeTop.Value)
            {
                // Decimal division keeps the fraction, so 40 becomes 0.4 before conversion to the
                // stored number format.
                double SPPercentComplete = Convert.ToDouble(numRangeBottom.Value / 100);
                string dblString = DraraVan.Columns.Number.PercentCompleteToSPNumber(SPPercentComplete);
                pred = new DraraVan.Connectors.Predicate(baseColumn, DraraVan.Connectors.Predicate.Comparisons.Equals, dblString);
                SPUtils.AddPredicate(spQuery, pred);

                //If the setting is to show nulls for zero, then we need to
                if (numRangeBottom.Value == minPercentComplete && Properties.Settings.Default.SPConversionNullPercentEqualsZero == true)
                {
                    spQuery.IncludeNullValue(SPUtils.SPColumnName.PercentComplete.ToString());

                }
            }
            else
            {
                // Example: 20 to 60 yields >= 0.2 and <= 0.6, 0 to 60 yields only <= 0.6, and 20
                // to 100 yields only >= 0.2.
                if (numRangeBottom.Value > minPercentComplete)
                {
                    double SPMinPercentComplete = Convert.ToDouble(numRangeBottom.Value / 100);
                    string minString = DraraVan.Columns.Number.PercentCompleteToSPNumber(SPMinPercentComplete);
                    pred = new DraraVan.Connectors.Predicate(baseColumn, DraraVan.Connectors.Predicate.Comparisons.GreaterThanOrEqual, minString);
                    SPUtils.AddPredicate(spQuery, pred);
                }

                //MaxValue of 100 is never included in the predicate because all tasks should be less than 100
                //Range create can be less than 100 due to multiple selections
                //However anything greater then 100 is never included in the predicate

                if (numRangeTop.Value < maxPercentComplete)
                {
                    double SPPercentComplete = Convert.ToDouble(numRangeTop.Value / 100);
                    string SPNumber = DraraVan.Columns.Number.PercentCompleteToSPNumber(SPPercentComplete);
                    pred = new DraraVan.Connectors.Predicate(baseColumn, DraraVan.Connectors.Predicate.Comparisons.LessThanOrEqual, SPNumber);
                    SPUtils.AddPredicate(spQuery, pred);

                    //If the setting is to show nulls for zero, then we need to
                    if (numRangeBottom.Value == minPercentComplete && Properties.Settings.Default.SPConversionNullPercentEqualsZero == true)
                    {
                        spQuery.IncludeNullValue(SPUtils.SPColumnName.PercentComplete.ToString());

                    }
                }
            }
        }



        /// <summary>
        /// Restores the range from saved predicates. With one predicate, its comparison decides
        /// which side is open: Equals sets both bounds, GreaterThanOrEqual fixes the top at 100 and
        /// LessThanOrEqual fixes the bottom at 0. With two or more, only the first two values are
        /// read, their comparisons are ignored, and the smaller becomes the bottom, so &lt;= 0.6
        /// then &gt;= 0.2 gives 20 to 60. Failures are caught, reported and return false; one
        /// example is a stored 1.5 that turns into 150 and exceeds the spin box maximum.
        /// </summary>
        protected override bool loadPredicates(System.Collections.Generic.List<DraraVan.Connectors.Predicate> predicates)
        {
            bool retValue = true;
            try
            {
                // An empty list leaves the box unticked and the range as it is.
                chkFilterEnabled.Checked = (predicates.Count > 0);
                int rangeBottomValue = 0;
                int rangeTopValue = 0;
                if (predicates.Count == 1)
                {
                    // Convert.ToInt16 rounds to the nearest whole number rather than truncating,
                    // so a product such as 28.9999 still gives 29.
                    rangeBottomValue = Convert.ToInt16(DraraVan.Columns.Number.SPNumberToPercentComplete(predicates[0].Value) * 100);
                    if (predicates[0].Comparison == DraraVan.Connectors.Predicate.Comparisons.Equals)
                    {
                        SetRangeBottom(rangeBottomValue);
                        SetRangeTop(rangeBottomValue);
                    }
                    else if (predicates[0].Comparison == DraraVan.Connectors.Predicate.Comparisons.GreaterThanOrEqual)
                    {
                        SetRangeBottom(rangeBottomValue);
                        SetRangeTop(maxPercentComplete);
                    }
                    else if (predicates[0].Comparison == DraraVan.Connectors.Predicate.Comparisons.LessThanOrEqual)
                    {
                        SetRangeBottom(minPercentComplete);
                        SetRangeTop(rangeBottomValue);
                    }
                }
                else if (predicates.Count > 1)
                {
                    rangeBottomValue = Convert.ToInt16(DraraVan.Columns.Number.SPNumberToPercentComplete(predicates[0].Value) * 100);
                    rangeTopValue = Convert.ToInt16(DraraVan.Columns.Number.SPNumberToPercentComplete(predicates[1].Value) * 100);
                    if (rangeBottomValue <= rangeTopValue)
                    {
                        SetRangeBottom(rangeBottomValue);
                        SetRangeTop(rangeTopValue);
                    }
                    else
                    {
                        SetRangeBottom(rangeTopValue);
                        SetRangeTop(rangeBottomValue);
                    }
                }
            }
            catch (System.Exception ex)
            {
                Logging.LogException(ex);
                UIMessaging.ShowErrorMsg("Unable to load the Percent Complete filter critera.");
                retValue = false;
            }
            return retValue;
        }


        /// <summary>
        /// Unticking alone is not enough, because no CheckedChanged event fires if the box was
        /// already clear, so the spin boxes are disabled directly. The range values themselves are
        /// kept.
        /// </summary>
        protected override void clearFilterUI()
        {
            this.chkFilterEnabled.Checked = false;
            this.setTextFieldStates(false);
        }

        /// <summary>
        /// True when the bounds are 0 and 100 in either order; addPredicates uses this to skip
        /// filtering entirely.
        /// </summary>
        private bool valuesCoverFullRange()
        {
            if ((numRangeBottom.Value == minPercentComplete) && (numRangeTop.Value == maxPercentComplete) ||
                (numRangeBottom.Value == maxPercentComplete) && (numRangeTop.Value == minPercentComplete))
            {
                return true;
            }

            return false;

        }

        /// <summary>
        /// Swaps the two spin box values when the top is below the bottom. Each Value write raises
        /// ValueChanged on that control, which only re-runs the clamp.
        /// </summary>
        private void adjustPercentComplete()
        {
            if (numRangeTop.Value < numRangeBottom.Value)
            {
                decimal tempValue = numRangeTop.Value;
                decimal bottomValue = numRangeBottom.Value;

                numRangeTop.Value = bottomValue;
                numRangeBottom.Value = tempValue;
            }
        }

        private void SetRangeBottom(int bottomValue)
        {
            numRangeBottom.Value = bottomValue;
        }

        private void SetRangeTop(int topValue)
        {
            numRangeTop.Value = topValue;
        }

        //---
        private void chkFilterEnabled_CheckedChanged(object sender, System.EventArgs e)
        {
            // Enables the spin boxes only while the filter is ticked. A failure is logged and not
            // rethrown.
            try
            {
                setTextFieldStates(chkFilterEnabled.Checked);
            }
            catch (System.Exception ex)
            {
                Logging.LogException(ex);
            }
        }

        private void setTextFieldStates(bool enabled)
        {
            numRangeBottom.Enabled = enabled;
            numRangeTop.Enabled = enabled;
        }

        //---

        private void numRangeBottom_ValueChanged(object sender, System.EventArgs e)
        {
            checkPercentCompleteValue(numRangeBottom);

        }
        private void numRangeTop_ValueChanged(object sender, System.EventArgs e)
        {
            checkPercentCompleteValue(numRangeTop);
        }

        /// <summary>
        /// Clamps a spin box to the 0 to 100 range. It is called from both the ValueChanged and
        /// KeyUp handlers of each spin box.
        /// </summary>
        private void checkPercentCompleteValue(System.Windows.Forms.NumericUpDown numberControl)
        {
            if (numberControl.Value > maxPercentComplete)
            {
                numberControl.Value = maxPercentComplete;
            }
            else if (numberControl.Value < minPercentComplete)
            {
                numberControl.Value = minPercentComplete;
            }
        }

        private void numRangeBottom_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            checkPercentCompleteValue(numRangeBottom);
        }

        private void numRangeTop_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            checkPercentCompleteValue(numRangeTop);
        }

        private void numRangeTop_Enter(object sender, System.EventArgs e)
        {
            selectNumText(numRangeTop);
        }

        private void numRangeBottom_Enter(object sender, System.EventArgs e)
        {
            selectNumText(numRangeBottom);
        }

        /// <summary>
        /// Selects the current value's characters so that typing replaces them; for a value of 45,
        /// the first two characters are selected.
        /// </summary>
        private void selectNumText(System.Windows.Forms.NumericUpDown numControl)
        {
            System.Int32 valueLength = numControl.Value.ToString().Length;
            numControl.Select(0, valueLength);
        }


        protected override void Dispose(bool disposing)
        {
            // Disposes the designer's component container, when one exists, before the base
            // control cleans up.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds one non-wrapping flow row in this order: checkbox, bottom spin box, the "and"
        /// label, top spin box, and wires the value, key and focus handlers. The top spin box
        /// starts at 100 while the bottom keeps the control's default of 0, so a fresh control
        /// shows the full range. Captions set here are placeholders that loadResources replaces.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(filterUIPercentComplete));
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.lblAnd = new System.Windows.Forms.Label();
            this.numRangeTop = new System.Windows.Forms.NumericUpDown();
            this.numRangeBottom = new System.Windows.Forms.NumericUpDown();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.chkFilterEnabled = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.numRangeTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRangeBottom)).BeginInit();
            this.flowLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "MMPriority1.bmp");
            this.imageList1.Images.SetKeyName(1, "MMPriority2.bmp");
            this.imageList1.Images.SetKeyName(2, "MMPriority3.bmp");
            this.imageList1.Images.SetKeyName(3, "");
            this.imageList1.Images.SetKeyName(4, "");
            // 
            // lblAnd
            // 
            this.lblAnd.AutoSize = true;
            this.lblAnd.Location = new System.Drawing.Point(196, 5);
            this.lblAnd.Margin = new System.Windows.Forms.Padding(3, 5, 3, 0);
            this.lblAnd.Name = "lblAnd";
            this.lblAnd.Size = new System.Drawing.Size(31, 13);
            this.lblAnd.TabIndex = 5;
            this.lblAnd.Text = "and[]";
            this.lblAnd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // numRangeTop
            // 
            this.numRangeTop.Location = new System.Drawing.Point(233, 3);
            this.numRangeTop.Name = "numRangeTop";
            this.numRangeTop.Size = new System.Drawing.Size(52, 20);
            this.numRangeTop.TabIndex = 3;
            this.numRangeTop.Value = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.numRangeTop.ValueChanged += new System.EventHandler(this.numRangeTop_ValueChanged);
            this.numRangeTop.KeyUp += new System.Windows.Forms.KeyEventHandler(this.numRangeTop_KeyUp);
            this.numRangeTop.Enter += new System.EventHandler(this.numRangeTop_Enter);
            // 
            // numRangeBottom
            // 
            this.flowLayoutPanel1.SetFlowBreak(this.numRangeBottom, true);
            this.numRangeBottom.Location = new System.Drawing.Point(138, 3);
            this.numRangeBottom.Margin = new System.Windows.Forms.Padding(2, 3, 3, 3);
            this.numRangeBottom.Name = "numRangeBottom";
            this.numRangeBottom.Size = new System.Drawing.Size(52, 20);
            this.numRangeBottom.TabIndex = 2;
            this.numRangeBottom.ValueChanged += new System.EventHandler(this.numRangeBottom_ValueChanged);
            this.numRangeBottom.KeyUp += new System.Windows.Forms.KeyEventHandler(this.numRangeBottom_KeyUp);
            this.numRangeBottom.Enter += new System.EventHandler(this.numRangeBottom_Enter);
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.Controls.Add(this.chkFilterEnabled);
            this.flowLayoutPanel1.Controls.Add(this.numRangeBottom);
            this.flowLayoutPanel1.Controls.Add(this.lblAnd);
            this.flowLayoutPanel1.Controls.Add(this.numRangeTop);
            this.flowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(369, 26);
            this.flowLayoutPanel1.TabIndex = 0;
            this.flowLayoutPanel1.WrapContents = false;
            // 
            // chkFilterEnabled
            // 
            this.chkFilterEnabled.AutoSize = true;
            this.chkFilterEnabled.Location = new System.Drawing.Point(3, 4);
            this.chkFilterEnabled.Margin = new System.Windows.Forms.Padding(3, 4, 3, 3);
            this.chkFilterEnabled.Name = "chkFilterEnabled";
            this.chkFilterEnabled.Size = new System.Drawing.Size(130, 17);
            this.chkFilterEnabled.TabIndex = 1;
            this.chkFilterEnabled.Text = "Pick a range between";
            this.chkFilterEnabled.UseVisualStyleBackColor = true;
            this.chkFilterEnabled.CheckedChanged += new System.EventHandler(this.chkFilterEnabled_CheckedChanged);
            // 
            // filterUIPercentComplete
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
            this.Controls.Add(this.flowLayoutPanel1);
            this.Name = "filterUIPercentComplete";
            this.Size = new System.Drawing.Size(369, 26);
            ((System.ComponentModel.ISupportInitialize)(this.numRangeTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRangeBottom)).EndInit();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
