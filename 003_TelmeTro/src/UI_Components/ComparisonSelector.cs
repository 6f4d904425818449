/*
 * Wraps a drop-down list of comparison operators for one data type, shown as display strings and
 * converted back to Predicate.Comparisons through SPUtils. Initialize must be called before use:
 * it stores the data type and comparison list, fills the combo and selects the default. The combo
 * holds an optional All entry first, then an optional Range entry, then each available comparison
 * in list order. The selection is kept only as the combo's selected text, so every read of
 * SelectedComparison derives the value again from that text. Each change of the combo's selected
 * index raises SelectionChanged with the converted comparison.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using DraraVan.Connectors;

namespace TelmeTro.UI_Components
{
    public partial class ComparisonSelector : UserControl
    {
        public delegate void SelectionChangedEventHandler(object Sender, Predicate.Comparisons selectedComparison);

        /// <summary>
        /// Raised from the combo's SelectedIndexChanged, so it also fires when code changes the
        /// selection, as Initialize and the SelectedComparison setter do.
        /// </summary>
        public event SelectionChangedEventHandler SelectionChanged;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Predicate.Comparisons SelectedComparison
        {
            // Reads the value back from the combo's text.
            get
            {
                // The cached field is refreshed on each read, because the user may have changed
                // the combo since it was last set.
                _selectedComparison = getSelectedComparison();
                return _selectedComparison;
            }

            set
            {
                _selectedComparison = value;
                // Selection is by display text, so a value takes effect only if its text is among
                // the items added by the last Initialize; Unknown picks the All entry when
                // IncludeAllComparison is on.
                selectComparison(_selectedComparison);
            }
        }

        public string SelectedText
        {
            get { return getSelectedText(); }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<Predicate.Comparisons> AvailableComparisons
        {
            get { return _availableComparisons; }
            // The combo is filled only inside Initialize, and Initialize first overwrites this
            // field with its own argument.
            set { _availableComparisons = value; }
        }

        public bool IncludeAllComparison
        {
            get { return _includeAllComparison; }
            // Read when the combo is filled, so it must be set before Initialize to add the entry;
            // selectComparison also reads it to map Unknown.
            set { _includeAllComparison = value; }
        }

        public bool IncludeRangeComparison
        {
            get { return _includeRangeComparison; }
            // Like IncludeAllComparison, this is read only when Initialize fills the combo.
            set { _includeRangeComparison = value; }
        }

        public bool IsAllSelected 
        {
            get {
                bool isSelected = false;
                string selText = getSelectedText();
                string allComparison = getAllComparison();
                // The All text is the date resource for Date and empty for every other type, so
                // for non-date types this is also true when nothing is selected, since
                // getSelectedText then returns an empty string.
                isSelected = (selText == allComparison);

                return isSelected;
            }
        }

        public bool IsRangeComparisonSelected {
            get
            {
                bool itIs = false;
                string selText = getSelectedText();
                itIs = (selText == RangeComparison);
                return itIs;
            }
        }
        public bool UseAlternateDateComparisonFormat
        {
            get { return _useAlternateDateComparisonFormat; }
            set { _useAlternateDateComparisonFormat = value; }
        }

        /// <summary>
        /// Both strings are added as combo items and compared with the selected text, so equality
        /// with these exact values is what identifies the All and Range entries.
        /// </summary>
        public readonly string AllDateValue = Res.FilterValue_AnyTime;
        public readonly string RangeComparison = Res.ComparisonChooseRange;

        private List<Predicate.Comparisons> _availableComparisons = new List<Predicate.Comparisons>();
        private Predicate.Comparisons _selectedComparison;
        private SPUtils.GeneralDataType _predicateDataType;
        private bool _includeRangeComparison;
        private bool _includeAllComparison;
        private bool _useAlternateDateComparisonFormat;

        public ComparisonSelector()
        {
            InitializeComponent();
        }

        public void Initialize(SPUtils.GeneralDataType dataType)
        {
            // Unknown as the default selects the All entry when IncludeAllComparison is set.
            Initialize(dataType, Predicate.Comparisons.Unknown);
        }

        public void Initialize(SPUtils.GeneralDataType dataType, Predicate.Comparisons defaultSelection)
        {
            List<Predicate.Comparisons> availabelComparisons = SPUtils.GetComparisons(dataType);

            Initialize(dataType, availabelComparisons, defaultSelection);
        }

        public void Initialize(SPUtils.GeneralDataType dataType, List<Predicate.Comparisons> availableComparisons, Predicate.Comparisons defaultSelection)
        {
            _availableComparisons = availableComparisons;
            _selectedComparison = defaultSelection;
            _predicateDataType = dataType;
            cboOperators.Text = "";

            // The items must exist before selectComparison runs, because it selects by matching an
            // item's text.
            populateOperators();
            selectComparison(_selectedComparison);
        }

        public void SelectRangeComparison()
        {
            selectRangeComparison();
        }

        private string getAllComparison()
        {
            string allComparison = "";

            switch (_predicateDataType)
            {
                case (SPUtils.GeneralDataType.Date):
                    allComparison = AllDateValue;
                    break;

                case (SPUtils.GeneralDataType.Unknown):
                    break;

                case (SPUtils.GeneralDataType.Text):
                    break;

                case (SPUtils.GeneralDataType.Numeric):
                    break;

                case (SPUtils.GeneralDataType.Calculated):
                    break;
            }

            return allComparison;
        }

        private void populateOperators() 
        {
            cboOperators.Items.Clear();
            string selText = "";

            if (_includeAllComparison) {
                addAllComparison();
            }

            if (_includeRangeComparison) {
                addRangeComparison();
            }

            // Item order is All, Range, then the comparisons in list order; with both flags set
            // and two comparisons, index 2 holds the first comparison's text.
            foreach (Predicate.Comparisons availableComparison in _availableComparisons) 
            {
                selText = SPUtils.ComparisonToText(this._predicateDataType, availableComparison);
                cboOperators.Items.Add(selText);
            }
        }

        private void addAllComparison() {
            string allText = getAllComparison();
            cboOperators.Items.Add(allText);
        }

        private void addRangeComparison() {
            string rangeText = RangeComparison;
            cboOperators.Items.Add(rangeText);
        }

        private void selectRangeComparison() {
            // The cached value becomes Unknown while the combo shows the Range text.
            _selectedComparison = Predicate.Comparisons.Unknown;
            selectComparison(RangeComparison);
        }

        private void selectComparison(Predicate.Comparisons aComparison)
        {
            string aText = "";
            // Unknown maps to the All entry only when that entry was included; otherwise Unknown
            // goes through ComparisonToText like any other value.
            if (aComparison == Predicate.Comparisons.Unknown && _includeAllComparison) {
                aText = getAllComparison();
            }
            else {
                aText = SPUtils.ComparisonToText(this._predicateDataType, aComparison);
            }
            selectComparison(aText);
        }

        private void selectComparison(string text)
        {
            cboOperators.SelectedItem = text;
        }

        private Predicate.Comparisons getSelectedComparison() {
            string selectedText = getSelectedText();
            // TextToComparison receives only the text; the data type used to produce it is not
            // passed.
            return SPUtils.TextToComparison(selectedText);
        }

        private string getSelectedText()
        {
            string selectedText = "";
            // With no selection an empty string is returned, which IsAllSelected compares against
            // the All text.
            if (cboOperators.SelectedItem != null)
            {
                selectedText = cboOperators.SelectedItem.ToString();
            }
            return selectedText;
        }

        private void fireSelectionChanged()
        {
            // Invoking an event with no subscribers would throw a NullReferenceException.
            if (SelectionChanged != null)
            {
                SelectionChanged(this, getSelectedComparison());
            }
        }

        private void cboOperators_SelectedIndexChanged(object sender, EventArgs e)
        {
            fireSelectionChanged();
        }

        private void ComparisonSelector_Enter(object sender, EventArgs e)
        {

        }
    }
}
