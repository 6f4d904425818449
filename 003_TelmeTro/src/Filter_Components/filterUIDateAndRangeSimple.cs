/*
 * Offers a single-date filter and a date-range filter for the same column, with two radio buttons
 * choosing between them. The checked button decides which child is enabled, which child reports
 * whether a filter exists, and which child adds its predicates to the query. The other child is
 * disabled and ignored. When saved predicates are loaded, the button is chosen first from whether
 * they contain a dynamic range, and then that child parses them. Field setup and UI initialization
 * go to both children, and both must accept the field.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using DraraVan.Connectors;
using DraraVan.Columns;

using TelmeTro;

namespace TelmeTro.Filter_Components
{
    public partial class filterUIDateAndRangeSimple : filterUIBase
    {
        #region Construction
        public filterUIDateAndRangeSimple()
        {
            InitializeComponent();
            loadResources();
        }
        #endregion
        #region Private Members
        private void loadResources()
        {
            rbtnSpecificDate.Text = Res.FilterPrompt_PickDate;
            // The radio buttons auto-size, so each new text is set before Width is read. Each
            // child then starts 2 pixels right of its button: a button at left 1 and width 82 puts
            // the date control at left 85.
            filterUIDateSimple1.Left = rbtnSpecificDate.Left + rbtnSpecificDate.Width + 2;
            
            rbtnRange.Text = Res.FilterPrompt_PickDateRange;
            filterUIDynamicDate1.Left = rbtnRange.Left + rbtnRange.Width +2;
            
        }
        #endregion
        public override void InitializeUI()
        {
            // Each child needs the field before its own InitializeUI runs, so the field is copied
            // in just ahead of each call.
            filterUIDynamicDate1.SharePointField = _sharePointField;
            filterUIDynamicDate1.InitializeUI();
            filterUIDateSimple1.SharePointField = _sharePointField;
            filterUIDateSimple1.InitializeUI();
        }
        #region Protected members
        protected override bool hasFilter()
        {
            // Any state other than the range button being checked, including neither button
            // checked, falls to the single-date child.
            if (rbtnRange.Checked)
            {
                return filterUIDynamicDate1.HasFilter;
            }
            else
            {
                return filterUIDateSimple1.HasFilter;
            }
        }

        protected override void addPredicates(DraraVan.Connectors.Query spQuery)
        {
            if (rbtnRange.Checked)
            {
                filterUIDynamicDate1.AddPredicates(spQuery);
            }
            else
            {
                filterUIDateSimple1.AddPredicates(spQuery);
            }
        }

        protected override void clearFilterUI()
        {
            // Checking the range button last raises CheckedChanged. That disables the single date
            // and sets it back to null, so the control ends in range mode with nothing entered.
            filterUIDynamicDate1.ClearFilterUI();
            filterUIDateSimple1.ClearFilterUI();
            rbtnRange.Checked = true;
        }
        #region loadPredicates
        protected override bool loadPredicates(List<DraraVan.Connectors.Predicate> predicates)
        {
            bool loaded = false;
            // The button is checked before the child loads, so updateStartDateControls has already
            // enabled the matching child, and cleared the single date's null state, when the value
            // arrives.
            if (SPUtils.ContainsDynamicRange(predicates))
            {
                rbtnRange.Checked = true;
                loaded = filterUIDynamicDate1.LoadPredicates(predicates);
            }
            else
            {
                rbtnSpecificDate.Checked = true;
                loaded = filterUIDateSimple1.LoadPredicates(predicates);
            }
            return loaded;
        } 
        #endregion
        #region initializeField
        protected override bool initializeField(SPUtils.SPColumnName sharePointField)
        {
            bool initialized = false;
            // Both children must accept the field. If the single-date child refuses, the range
            // child is never asked and false is returned.
            if (filterUIDateSimple1.InitializeField(sharePointField))
            {
                if (filterUIDynamicDate1.InitializeField(sharePointField))
                {
                    initialized = true;
                }
            }
            return initialized;
        } 
        #endregion
        #endregion
        #region Event Handlers
        // ---------------------
        // -----Event Handlers--
        // ---------------------
        private void rbtnSpecificDate_CheckedChanged(object sender, EventArgs e)
        {
            // Switching options raises CheckedChanged on both buttons. The update depends only on
            // the current state, so the second run gives the same result.
            updateStartDateControls();
        }

        private void rbtnRange_CheckedChanged(object sender, EventArgs e)
        {
            updateStartDateControls();
        }

        private void updateStartDateControls()
        {
            if (rbtnSpecificDate.Checked)
            {
                filterUIDateSimple1.Enabled = true;
                // A disabled single date is kept null, which makes its hasFilter false, so it adds
                // nothing to the query.
                filterUIDateSimple1.IsNull = false;
                filterUIDynamicDate1.Enabled = false;
            }
            else
            {
                filterUIDateSimple1.Enabled = false;
                filterUIDateSimple1.IsNull = true;
                filterUIDynamicDate1.Enabled = true;
            }
        }

        private void filterUIDateAndRange_Enter(object sender, EventArgs e)
        {
            // Entering the control moves focus to whichever option is checked, rather than to the
            // first tab stop.
            if (rbtnSpecificDate.Checked)
                rbtnSpecificDate.Focus();
            else
                rbtnRange.Focus();
        }
        #endregion
        #region key down events
        private void rbtnSpecificDate_KeyUp(object sender, KeyEventArgs e)
        {
        }

        private void rbtnRange_KeyUp(object sender, KeyEventArgs e)
        {
        }

        private void rbtnSpecificDate_KeyDown(object sender, KeyEventArgs e)
        {
        }

        private void rbtnRange_KeyDown(object sender, KeyEventArgs e)
        {
        }

        private void filterUIDateAndRange_KeyDown(object sender, KeyEventArgs e)
        {
        }

        private void rbtnSpecificDate_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            // Pressing Down on the checked single-date option switches to the range option.
            if(e.KeyCode == Keys.Down && rbtnSpecificDate.Checked)
            {
                rbtnRange.Checked = true;
            }
        }

        private void rbtnRange_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Up && rbtnRange.Checked)
            {
                    rbtnRange.Checked = true;
                    rbtnRange.Focus();
            }
        }

        private void filterUIDateAndRange_Resize(object sender, EventArgs e)
        {
        }

        private void resizeDateControls()
        {
            int margin = 5;
            // Each child is stretched to end 5 pixels short of the right edge. With a width of 265
            // and a left of 85, the single date becomes 175 wide.
            filterUIDateSimple1.Width = this.Width - margin - filterUIDateSimple1.Left;
            filterUIDynamicDate1.Width = this.Width - margin - filterUIDynamicDate1.Left;
        }

        #endregion

    }
}
