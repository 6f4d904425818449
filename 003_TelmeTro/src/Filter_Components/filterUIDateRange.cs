/*
 * Lets the user pick one dynamic date range from a drop-down list, turns that choice into a single
 * Equals predicate on the field, and loads a saved predicate back into the list. The list holds
 * the display text for each value of the range enum. The selected text is mapped back to an enum
 * value with SPUtils.GetRangeValue, so display text and enum values must convert cleanly both
 * ways. The None value stands for no filter in both hasFilter and clearFilterUI.
 */
using System;
using System.Collections.Generic;
using DraraVan.Connectors;

namespace TelmeTro.Filter_Components
{
    public partial class filterUIDateRange : filterUIBase
    {
        /// <summary>
        /// The base initialisation runs first and then the list is rebuilt; populateRanges clears
        /// the items first, so repeated calls do not double the entries.
        /// </summary>
        public override void InitializeUI()
        {
            base.InitializeUI();
            populateRanges();
        }
        
        public filterUIDateRange()
        {
            InitializeComponent();
        }

        protected override bool hasFilter()
        {
            // The combo works on display text rather than indices, so the shown text is converted
            // back into an enum value here.
            SPUtils.DynamicDateRange dynDateRange = SPUtils.GetRangeValue(cboDynamicRange.Text);
            return dynDateRange != SPUtils.DynamicDateRange.None;
        }

        private void populateRanges()
        {
            cboDynamicRange.Items.Clear();
            foreach (SPUtils.DynamicDateRange range in Enum.GetValues(typeof(SPUtils.DynamicDateRange)))
            {
                cboDynamicRange.Items.Add(SPUtils.GetRangeDisplay(range));
            }
        }

        /// <summary>
        /// The stored value is the enum member's name from ToString, not its display text, and
        /// loadPredicates turns it back with SPValueToDateRange. If no base column is found, only
        /// an error is logged and the query is left unchanged.
        /// </summary>
        protected override void addPredicates(Query spQuery)
        {
            Predicate p = null;

            DraraVan.Columns.BaseColumn baseCol = SPUtils.GetBaseColumn(_sharePointField);
            SPUtils.DynamicDateRange dynRange = SPUtils.GetRangeValue(cboDynamicRange.Text);

            if (baseCol != null)
            {
                p = new DraraVan.Connectors.Predicate(baseCol, DraraVan.Connectors.Predicate.Comparisons.Equals, dynRange.ToString());
            }
            else
            {
                Logging.LogError("Unable to add predicate for field " + _sharePointField.ToString() + " from the DynamicDateFilter control.  Could not get base column for SP field '" + _sharePointField.ToString());
            }

            if (p != null)
            {
                SPUtils.AddPredicate(spQuery, p);
            }
        }

        protected override bool loadPredicates(List<Predicate> predicates)
        {
            bool success = true;
            try
            {
                // Only the first predicate is read. An empty list throws here and lands in the
                // catch, which reports the failure and returns false.
                Predicate thePredicate = predicates[0];
                SPUtils.DynamicDateRange dynRange = SPUtils.SPValueToDateRange(thePredicate.Value);
                cboDynamicRange.Text = SPUtils.GetRangeDisplay(dynRange);            
            }
            catch (Exception ex)
            {
                Logging.LogException(ex);
                UIMessaging.ShowErrorMsg("Unable to load date filter for field '" + _sharePointField.ToString() + "'.");
                success = false;
            }

            return success;
        }

        protected override void clearFilterUI()
        {
            cboDynamicRange.Text = SPUtils.GetRangeDisplay(SPUtils.DynamicDateRange.None);
        }
    }
}
