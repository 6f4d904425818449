/*
 * Filters a field by free text: the user picks a comparison in a selector and types a value, which
 * becomes one predicate on the query. InitializeUI must run before use, because it fills the
 * comparison list and hands the default comparison to the selector. The list is either the default
 * of Equals, Like, DoesNotContain and NotEquals, or a list supplied by the caller. Saved
 * predicates are loaded back with their wrapping quotes stripped, and each edit of the text raises
 * TextValChanged.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan.Connectors;

namespace TelmeTro.Filter_Components
{
    public partial class filterUIText : filterUIBase
    {
        public event TextChangedHandler TextValChanged;
        
        private List<Predicate.Comparisons> _availableComparisons;

        private Predicate.Comparisons _defaultComparison = Predicate.Comparisons.Equals;
        
        public filterUIText()
        {
            InitializeComponent();

            // Caps typed input at the shared maximum length for filter text fields.
            txtBoxFilterVal.MaxLength = Utils.MaxFilterTextFieldLength;
        }

        public override void InitializeUI()
        {
            // The parameterless override uses the default set of comparisons.
            InitializeUI(null);
        }

        public void InitializeUI(List<Predicate.Comparisons> availableComparisonsOverride)
        {
            base.InitializeUI();
            
            if (availableComparisonsOverride == null)
            {
                _availableComparisons = new List<Predicate.Comparisons>();
                _availableComparisons.Add(Predicate.Comparisons.Equals);
                _availableComparisons.Add(Predicate.Comparisons.Like);
                _availableComparisons.Add(Predicate.Comparisons.DoesNotContain);
                _availableComparisons.Add(Predicate.Comparisons.NotEquals);
            }
            else
            {
                // The caller's list is stored by reference, so later changes the caller makes to
                // it are seen here.
                _availableComparisons = availableComparisonsOverride;
            }

            comparisonText.IncludeAllComparison = false;
            comparisonText.Initialize(SPUtils.GeneralDataType.Text, _availableComparisons, _defaultComparison);
        }

        /// <summary>
        /// Must be set before InitializeUI to take effect, because the value is passed to the
        /// selector only there.
        /// </summary>
        public Predicate.Comparisons DefaultComparison
        {
            set
            {
                _defaultComparison = value;
            }
            get
            {
                return _defaultComparison;
            }
        }

        protected override bool hasFilter()
        {
            // Only the text decides whether there is a filter; a chosen comparison with an empty
            // value adds nothing.
            return !Utils.IsBlank(txtBoxFilterVal.Text);
        }
        
        protected override void addPredicates(Query spQuery)
        {
            string filteringValue = txtBoxFilterVal.Text;

            DraraVan.Columns.BaseColumn baseCol = SPUtils.GetBaseColumn(_sharePointField);
            if (baseCol != null)
            {
                // The typed text is passed unchanged; quotes are stripped only on the loading
                // side.
                Predicate p = new Predicate(baseCol, comparisonText.SelectedComparison, filteringValue);
                if (p != null)
                {
                    SPUtils.AddPredicate(spQuery, p);
                }
            }
            else
            {
                Logging.LogError("Unable to add predicate for field " + _sharePointField.ToString() + ".  The base column could not be created.");
            }


        }

        protected override bool loadPredicates(List<Predicate> predicates)
        {
            bool success = true;
            string filterText = "";

            // Only the first predicate is used. There is no catch here, so an empty list throws
            // out of this method to the caller.
            Predicate thePredicate = predicates[0];
            filterText = Utils.StripWrappingQuotes(thePredicate.Value);            

            // load value
            txtBoxFilterVal.Text = filterText;
            // load comparison
            comparisonText.SelectedComparison = thePredicate.Comparison;

            return success;
        }

        private void txtBoxFilterVal_TextChanged(object sender, EventArgs e)
        {
            try
            {
                // Handler errors are caught and shown to the user, so a failing listener does not
                // interrupt typing. The text box, not this control, is passed as the sender.
                if (TextValChanged != null)
                {
                    TextValChanged(sender, e, txtBoxFilterVal.Text);
                }
            }
            catch (Exception ex)
            {
                UIMessaging.ShowEx(ex, "Error handling text changed.");
            }
        }

    }
}
