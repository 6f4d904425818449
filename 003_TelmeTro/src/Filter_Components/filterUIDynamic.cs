/*
 * Lets the user build one filter condition on a column picked from a schema that an
 * SPSchemaRetriever loads asynchronously. When retrieval finishes, the field combo is filled with
 * display names. Picking one sets the column and its general data type, which chooses the
 * comparison options and shows exactly one of several value editors stacked in the same slot.
 * hasFilter, addPredicates and loadPredicates all branch on that data type, and for text also on
 * the column's class, so each reads or writes the editor that updateValueControl made visible.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan.Connectors;
using DraraVan.Columns;
using System.Globalization;
using DraraVan;
using TelmeTro.Commands;

namespace TelmeTro.Filter_Components
{
	public partial class filterUIDynamic : filterUIBase, IDisposable
    {
        /// <summary>
        /// Last comparison taken from the selector. updateOperators sets it to the type's default,
        /// and comparisonSelector_SelectionChanged compares against it so the value editor is
        /// swapped only on a real change.
        /// </summary>
        private Predicate.Comparisons _comparison = Predicate.Comparisons.Equals;
        private BaseColumn _selectedColumn = null;
        /// <summary>
        /// General data type of _selectedColumn. Every read/write method switches on it, so it has
        /// to be updated together with _selectedColumn, as updateUIForProperty and loadPredicates
        /// do.
        /// </summary>
        private SPUtils.GeneralDataType _selectedPropertyDataType = SPUtils.GeneralDataType.Unknown;

        /// <summary>
        /// Supplies MergedSchema for the field list and for column lookup. It stays null until the
        /// SchemaRetriever property is assigned.
        /// </summary>
        private SPSchemaRetriever _schemaRetriever = null;

        private bool _hasMultipleValues = false;
        private string _multipleValDelimiter = ",";

        /// <summary>
        /// Upper limit on the decimal places numericInput shows: 0 for Integer columns and 99 for
        /// other numeric columns. 99 is the largest value NumericUpDown.DecimalPlaces accepts.
        /// </summary>
        private int _maxDecimalPlaces = 0;

        //--------------------------------------------------------------------------------
        public filterUIDynamic()
        {
            InitializeComponent();
            loadResources();
            // The designer places each value editor at a different spot. initValueFields then
            // moves them all onto txtFreeFormValue, so it must run after InitializeComponent.
            initValueFields();
        }

        //--------------------------------------------------------------------------------
        private void loadResources()
        {
            lblBoolOperator.Text = Res.ComparisonBooleanEquals;
        }

        //--------------------------------------------------------------------------------
        private void initValueFields()
        {
            // Every editor gets txtFreeFormValue's position and width, so they overlap in one slot
            // and updateValueControl can show the right one just by toggling Visible.
            cboValue.Top = txtFreeFormValue.Top;
            cboValue.Left = txtFreeFormValue.Left;
            cboValue.Width = txtFreeFormValue.Width;
            cboValue.MaxLength = Utils.MaxFilterTextFieldLength;
            cboValue.Visible = false;

            nullableDateControl1.Top = txtFreeFormValue.Top;
            nullableDateControl1.Left = txtFreeFormValue.Left;
            nullableDateControl1.Width = txtFreeFormValue.Width;
            nullableDateControl1.Visible = false;

            filterUIDateRange1.Top = txtFreeFormValue.Top;
            filterUIDateRange1.Left = txtFreeFormValue.Left;
            filterUIDateRange1.Width = txtFreeFormValue.Width;
            filterUIDateRange1.Visible = false;

            numericInput.Top = txtFreeFormValue.Top;
            numericInput.Left = txtFreeFormValue.Left;
            numericInput.Width = txtFreeFormValue.Width;
            numericInput.Visible = false;

            userInput.Top = txtFreeFormValue.Top;
            userInput.Left = txtFreeFormValue.Left;
            userInput.Width = txtFreeFormValue.Width;
            userInput.Visible = false;

            // Until a field is chosen, only the free-form box is shown and it is disabled;
            // clearFilterUI returns to this same state.
            txtFreeFormValue.Enabled = false;
            txtFreeFormValue.Visible = true;
            txtFreeFormValue.MaxLength = Utils.MaxFilterTextFieldLength;
            txtFreeFormValue.BringToFront();
        }

        //--------------------------------------------------------------------------------
        override public void InitializeUI()
        {
            base.InitializeUI();

            // The field and comparison pickers stay disabled until the schema arrives;
            // _schemaRetriever_ExecutionFinished re-enables cboField.
            cboField.Enabled = false;
            comparisonSelector.Enabled = false;

            numericInput.Maximum = Decimal.MaxValue;
            numericInput.Minimum = Decimal.MinValue;
            numericInput.Text = "";

            // The fixed equals label is shown only for Boolean fields, and updateOperators is what
            // shows it.
            lblBoolOperator.Visible = false;

            cboValue.DropDownStyle = ComboBoxStyle.DropDown;
        }

        #region Schema Retrieve

        //--------------------------------------------------------------------------------
        private void _schemaRetriever_ExecutionFinished(object Sender)
        {
            // The finally block hides the busy picture and, through setBusyState(false),
            // re-enables cboField whether retrieval succeeded, reported failure or threw.
            try
            {
                if (_schemaRetriever.Success)
                {
                    populateSchemaProperties();

                    cboField.Enabled = true;
                }
                else
                {
                    Logging.LogError("Schema retriever was not successful.");
                }
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error retrieving schema.");
            }
            finally
            {
                setBusyState(false);
            }
        }

        //--------------------------------------------------------------------------------
        public SPSchemaRetriever SchemaRetriever
        {
            get
            {
                return _schemaRetriever;
            }
            set
            {
                // A non-null retriever gets this control's start and finish handlers attached.
                // Assigning null only clears the field and detaches nothing.
                _schemaRetriever = value;

                if (value != null)
                {
                    initializeSchemaRetriever();
                }
            }
        }

        //--------------------------------------------------------------------------------
        private void initializeSchemaRetriever()
        {
            if (_schemaRetriever != null)
            {
                // ExecutionStarted shows the busy picture and disables cboField. ExecutionFinished
                // loads the field names and clears the busy state.
                _schemaRetriever.ExecutionStarted += new ExecutionStartedEventHandler(_schemaRetriever_ExecutionStarted);
                _schemaRetriever.ExecutionFinished += new ExecutionFinishedEventHandler(_schemaRetriever_ExecutionFinished);
            }
        }

        //--------------------------------------------------------------------------------
        private void _schemaRetriever_ExecutionStarted(object Sender)
        {
            setBusyState(true);
        }

        #endregion

        #region Public Properties

        //--------------------------------------------------------------------------------
        public Predicate.Comparisons Comparison
        {
            get
            {
                return _comparison;
            }
            set
            {
                _comparison = value;
            }
        }

        //--------------------------------------------------------------------------------
        public bool HasMultipleValues
        {
            get
            {
                return _hasMultipleValues;
            }
            set
            {
                _hasMultipleValues = value;
            }
        }

        //--------------------------------------------------------------------------------
        public string MultipleValueDelimiter
        {
            get
            {
                return _multipleValDelimiter;
            }
            set
            {
                _multipleValDelimiter = value;
            }
        }
        
        #endregion

        #region Read/Write

        //--------------------------------------------------------------------------------
        override protected bool hasFilter()
        {
            // Reports a filter only when a column is selected and the editor shown for its type
            // holds a value. An Unknown type matches no case and yields false.
            bool _hasFilter = false;

            if (_selectedColumn != null)
            {
                switch (_selectedPropertyDataType)
                {
                    case SPUtils.GeneralDataType.Boolean:
                        // Any non-blank text counts here, but addPredicates adds a predicate only
                        // for the localized Yes or No text.
                        _hasFilter = !Utils.IsBlank(cboValue.Text);
                        break;

                    case SPUtils.GeneralDataType.Date:
                        if (isDateRange())
                        {
                            _hasFilter = filterUIDateRange1.HasFilter;
                        }
                        else 
                        {
                            _hasFilter = !nullableDateControl1.IsNull;
                        }
                        break;

                    case SPUtils.GeneralDataType.Numeric:
                        _hasFilter = !Utils.IsBlank(numericInput.Text);
                        break;

                    case SPUtils.GeneralDataType.Text:
                        // Text columns use three editors: the person picker for PersonOrGroup, the
                        // choices combo for Choice, and the free-form box for everything else.
                        // addPredicates, loadPredicates and updateValueControl use the same order.
                        if (_selectedColumn is PersonOrGroup)
                        {
                            _hasFilter = userInput.HasFilter;
                        }
                        else if (_selectedColumn is Choice)
                        {
                            _hasFilter = !Utils.IsBlank(cboValue.Text.Trim());
                        }
                        else
                        {
                            _hasFilter = !Utils.IsBlank(txtFreeFormValue.Text.Trim());
                        }
                        break;
                }
            }

            return _hasFilter;
        }

        //--------------------------------------------------------------------------------
        override protected void addPredicates(Query spQuery)
        {
            // Stays null in two cases, so the final AddPredicate call is skipped for both: the
            // date-range branch, which writes its own predicates into spQuery, and Boolean text
            // that matches neither resource string.
            Predicate pred = null;

            if (_selectedColumn != null)
            {
                switch (_selectedPropertyDataType)
                {
                    case SPUtils.GeneralDataType.Text:
                        string val = "";

                        // Person or Group
                        if (_selectedColumn is PersonOrGroup)
                        {
                            val = userInput.Value;
                        }
                        else if (_selectedColumn is Choice)
                        {
                            val = cboValue.Text;
                        }
                        else
                        {
                            val = txtFreeFormValue.Text.Trim();
                        }

                        pred = new Predicate(_selectedColumn, comparisonSelector.SelectedComparison, val);
                        break;

                    case SPUtils.GeneralDataType.Numeric:
                        // The conversion depends on the column's kind. For Integer columns,
                        // updateValueControl limits the range to Int32 and the decimal places to
                        // 0, so Convert.ToInt32 receives a whole number within range.
                        string textVal = "";

                        // integer?
                        if (_selectedColumn is DraraVan.Columns.Integer)
                        {
                            textVal = MMSPTranslator.ConvertIntMMToSP(Convert.ToInt32(numericInput.Value));
                        }
                        else
                        {
                            textVal = MMSPTranslator.ConvertDblMMtoSP(Convert.ToDouble(numericInput.Value));
                        }

                        pred = new Predicate(_selectedColumn, comparisonSelector.SelectedComparison, textVal);
                        break;

                    case SPUtils.GeneralDataType.Date:

                        if (isDateRange())
                        {
                            // The range control adds its predicates straight into the query
                            // instead of going through SPUtils.AddPredicate below.
                            filterUIDateRange1.AddPredicates(spQuery);
                        }
                        else
                        {
                            DateTime dt = nullableDateControl1.SelectedValue;
                            // Taking .Date drops the time of day. For a selected value of 14:30 on
                            // some day, the predicate uses midnight of that day.
                            DateTime selectedDate = dt.Date.Date;

                            string sDate = MMSPTranslator.ConvertDateTimeMMtoSP(selectedDate);

                            pred = new Predicate(_selectedColumn, comparisonSelector.SelectedComparison, sDate);
                        }

                        break;

                    case SPUtils.GeneralDataType.Boolean:

                        string value = "";

                        // The display text is matched against the localized resource strings and
                        // mapped to fixed words. Any other text leaves value blank.
                        if (cboValue.Text == Res.Filter_YesNo_No)
                        {
                            value = "No";
                        }
                        else if (cboValue.Text == Res.Filter_YesNo_Yes)
                        {
                            value = "Yes";
                        }

                        if (!Utils.IsBlank(value))
                        {
                            // Boolean filters always use Equals, because the comparison selector
                            // is hidden for this type.
                            pred = new Predicate(_selectedColumn, Predicate.Comparisons.Equals, value);
                        }
                        break;
                }

                if (pred != null)
                {
                    SPUtils.AddPredicate(spQuery, pred);
                }
            }
        }

        //--------------------------------------------------------------------------------
        override protected bool loadPredicates(List<Predicate> predicates)
        {
            bool success = true;

            // Only the first predicate is read, so the list must hold at least one; an empty list
            // makes the indexer throw ArgumentOutOfRangeException.
            Predicate pred = predicates[0];

            // Field
            _selectedColumn = pred.BaseColumn;
            _selectedPropertyDataType = SPUtils.GetDataType(pred.BaseColumn);
		    cboField.Text = _selectedColumn.DisplayName;

		    // Update the ui
		    updateUIForProperty();

		    // Values are restored only after updateUIForProperty runs. It resets the comparison to
		    // the type default and clears the numeric text, the person value and the choice list,
		    // so anything restored before it would be overwritten.
		    switch (_selectedPropertyDataType)
		    {
			    case SPUtils.GeneralDataType.Text:
				    // The saved comparison replaces the default that updateOperators chose.
				    comparisonSelector.SelectedComparison = pred.Comparison;

				    // Person or Group
				    if (pred.BaseColumn is PersonOrGroup)
				    {
					    userInput.LoadPredicate(pred);
				    }
				    else if (pred.BaseColumn is Choice)
				    {
					    cboValue.Text = pred.Value;
				    }
				    else
				    {
					    txtFreeFormValue.Text = pred.Value;
				    }

                break;

            case SPUtils.GeneralDataType.Numeric:
				    comparisonSelector.SelectedComparison = pred.Comparison;

                    numericInput.Text = pred.Value;

                break;

            case SPUtils.GeneralDataType.Boolean:

                // The "Yes"/"No" words written by addPredicates are read directly; any other text
                // goes to Convert.ToBoolean, which accepts only "True" or "False", case-insensitive.
                if (pred.Value == "Yes" || (pred.Value != "No" && Convert.ToBoolean(pred.Value)))
                {
                    cboValue.Text = Res.Filter_YesNo_Yes;
                }
                else
                {
                    cboValue.Text = Res.Filter_YesNo_No;
                }

                break;

            case SPUtils.GeneralDataType.Date:

                if (isDateRange())
                {
                    // The whole predicate goes to the range control, which restores its own
                    // bounds.
                    filterUIDateRange1.LoadPredicate(predicates[0]);
                }
                else
                {
                    // Date-range keyword values are skipped, which leaves the single-date control
                    // as updateUIForProperty left it.
                    if (!SPUtils.IsDateRangeKeyWord(pred.Value))
                    {
                        comparisonSelector.SelectedComparison = pred.Comparison;

                        nullableDateControl1.SelectedValue = MMSPTranslator.ConvertDateTimeSPtoMM(pred.Value);
                    }
                }

                break;
            }

            // success is never set to false, so callers always get true.
            return success;
        }

        override protected void clearFilterUI()
        {
            // Clearing _selectedColumn is enough for hasFilter and addPredicates to produce
            // nothing; _selectedPropertyDataType keeps its old value.
            _selectedColumn = null;
            cboField.Text = "";

            // The selector is reset for the Unknown type. The editors go back to the state
            // initValueFields set up, with only the disabled free-form box shown.
            comparisonSelector.Initialize(SPUtils.GeneralDataType.Unknown);
            cboValue.Text = "";
            cboValue.Visible = false;

            nullableDateControl1.Visible = false;

            filterUIDateRange1.Visible = false;

            numericInput.Visible = false;
            numericInput.Text = "";

            userInput.Visible = false;

            txtFreeFormValue.Text = "";
            txtFreeFormValue.Visible = true;
            txtFreeFormValue.Enabled = false;
            txtFreeFormValue.BringToFront();
        }

        #endregion

        #region UI Handling

        //--------------------------------------------------------------------------------
        private void setBusyState(bool state)
        {
            // cboField is disabled while busy, so no field can be picked while retrieval is
            // running.
            pictBusy.Visible = state;
            cboField.Enabled = !state;
        }

        //--------------------------------------------------------------------------------
        private void populateSchemaProperties()
        {
            // The current text is saved before Items.Clear so the selection can be restored if the
            // new schema still has a column with that display name.
            string currentField = cboField.Text;

            cboField.Items.Clear();
            foreach (BaseColumn col in _schemaRetriever.MergedSchema.Values)
            {
                // Null display names are logged and skipped, and a display name shared by several
                // columns is listed only once: names A, B, A produce the two items A and B.
                if (col.DisplayName == null)
                {
                    Logging.LogError("The column DisplayName is Null.");
                }
                else if (!cboField.Items.Contains(col.DisplayName))
                {
				    cboField.Items.Add(col.DisplayName);
                }
            }
            // Sorted orders the items alphabetically. cboField_SelectedIndexChanged looks columns
            // up by text, so item order does not affect which column is found.
            cboField.Sorted = true;

            // If the same field exists in the new set,
            // select it.
            // Otherwise, clear out the filter fields and
            // select none.
            if (cboField.Items.Contains(currentField))
            {
                cboField.Text = currentField;
            }
            else
            {
                clearFilterUI();
            }
        }

        //--------------------------------------------------------------------------------
        private void updateOperators()
        {
            // Only Date fields get the extra "all" comparison in the selector.
            comparisonSelector.IncludeAllComparison = (_selectedPropertyDataType == SPUtils.GeneralDataType.Date);
            if (_selectedPropertyDataType == SPUtils.GeneralDataType.Boolean)
            {
                comparisonSelector.Visible = false;
                lblBoolOperator.Visible = true;
            }
            else
            {
                lblBoolOperator.Visible = false;

                comparisonSelector.Visible = true;
                // _comparison takes the type's default before Initialize rebuilds the selector, so
                // a SelectionChanged that reports the same default does not call
                // updateValueControl. The selector is kept disabled during the rebuild.
                comparisonSelector.Enabled = false;

                _comparison = SPUtils.GetDefaultComparison(_selectedPropertyDataType);
                comparisonSelector.Initialize(_selectedPropertyDataType, _comparison);
                comparisonSelector.Enabled = true;
            }
        }

        //--------------------------------------------------------------------------------
        private void cboField_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The column's Name and the trimmed box text are compared upper-cased, so "Status"
            // against " STATUS " counts as unchanged and nothing is rebuilt. Otherwise the column
            // is looked up in MergedSchema by the trimmed text, and a failed lookup clears the
            // filter.
            if (_selectedColumn == null || _selectedColumn.Name.ToUpper() != cboField.Text.Trim().ToUpper())
            {
                _selectedColumn = SPUtils.GetColumn(_schemaRetriever.MergedSchema, cboField.Text.Trim());

                if (_selectedColumn == null)
                {
                    clearFilterUI();
                }
                else
                {
                    updateUIForProperty();
                }
            }
        }

        //--------------------------------------------------------------------------------
        private void updateUIForProperty()
        {
            // updateOperators has to run before updateValueControl, because isDateRange reads the
            // selector state that updateOperators just set up.
            SPUtils.GeneralDataType dataType = SPUtils.GetDataType(_selectedColumn);

            _selectedPropertyDataType = dataType;

            updateOperators();
            updateValueControl();
        }

        //--------------------------------------------------------------------------------
        private bool isDateRange()
        {
            // Both conditions are required: a range comparison on a type other than Date still
            // uses that type's ordinary editor.
            return (
                        _selectedPropertyDataType == SPUtils.GeneralDataType.Date
                        && comparisonSelector.IsRangeComparisonSelected
                    );
        }

        //--------------------------------------------------------------------------------
        private void updateValueControl()
        {
            // All editors are hidden first so exactly one is visible after the switch.
            nullableDateControl1.Visible = false;
            filterUIDateRange1.Visible = false;
            txtFreeFormValue.Visible = false;
            cboValue.Visible = false;
            numericInput.Visible = false;
            userInput.Visible = false;
            
            switch (_selectedPropertyDataType)
            {
                case SPUtils.GeneralDataType.Date:
                    if (isDateRange())
                    {
                        filterUIDateRange1.Visible = true;
                        filterUIDateRange1.Enabled = true;
                        filterUIDateRange1.BringToFront();
                    }
                    else
                    {
                        nullableDateControl1.Visible = true;
                        nullableDateControl1.Enabled = true;
                        nullableDateControl1.BringToFront();
                    }
                    break;

                case SPUtils.GeneralDataType.Numeric:
                    numericInput.Visible = true;
                    numericInput.Enabled = true;
                    numericInput.BringToFront();
                    // DecimalPlaces starts again at 0. numericInput_ValueChanged raises it from
                    // the entered text, up to _maxDecimalPlaces.
                    numericInput.DecimalPlaces = 0;

                    // set min/max range based on column type
                    if (_selectedColumn is DraraVan.Columns.Integer)
                    {
                        // The Int32 limits keep Convert.ToInt32 in addPredicates within range for
                        // Integer columns.
                        numericInput.Minimum = Int32.MinValue;
                        numericInput.Maximum = Int32.MaxValue;
                        _maxDecimalPlaces = 0;
                    }
                    else
                    {
                        numericInput.Minimum = Decimal.MinValue;
                        numericInput.Maximum = Decimal.MaxValue;
                        _maxDecimalPlaces = 99;
                    }

                    // ResetText blanks the box, so hasFilter reports no numeric filter until a
                    // value is entered.
                    numericInput.ResetText();

                    break;

                case SPUtils.GeneralDataType.Boolean:
                    // No is added before Yes. addPredicates and loadPredicates match these same
                    // resource strings.
                    cboValue.Items.Clear();
                    cboValue.Items.Add(Res.Filter_YesNo_No);
                    cboValue.Items.Add(Res.Filter_YesNo_Yes);
                    cboValue.Visible = true;
                    cboValue.Enabled = true;
                    cboValue.BringToFront();
                    break;

                case SPUtils.GeneralDataType.Text:
                    if (_selectedColumn is PersonOrGroup)
                    {
                        // The person picker is blanked each time, so a value from an earlier field
                        // does not carry over.
                        userInput.Value = "";
                        userInput.Visible = true;
                        userInput.BringToFront();
                    }
                    else if (_selectedColumn is Choice)
                    {
                        cboValue.Items.Clear();
                        Choice choices = _selectedColumn as Choice;
                        // The combo is refilled from the column's own Choices list every time a
                        // Choice column is picked.
                        foreach (string choice in choices.Choices)
                        {
                            cboValue.Items.Add(choice);
                        }
                        cboValue.Visible = true;
                        cboValue.Enabled = true;
                        cboValue.BringToFront();
                    }
                    else
                    {
                        txtFreeFormValue.Visible = true;
                        txtFreeFormValue.Enabled = true;
                        txtFreeFormValue.BringToFront();
                    }
                    break;

                default:
                    // Types not handled above, such as Unknown, fall back to the enabled free-form
                    // box, yet hasFilter still reports false for them.
                    txtFreeFormValue.Visible = true;
                    txtFreeFormValue.Enabled = true;
                    txtFreeFormValue.BringToFront();
                    break;
            }
         }

        //------------------------------------------------------------------------------
        private	int getDecimalPlaces(string value, int maxDecimalPlaces)
        {
			int count = 0;
			// Counts the digits after the current culture's decimal separator, splitting on its
			// first character only. With "." as separator, "12.345" splits into "12" and "345",
			// giving 3; with maxDecimalPlaces 0 that is capped to 0. Text without a separator
			// gives 0.
			string separator = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;
			string[] words = value.Split(new char[] { separator.ToCharArray()[0] });

			if (words.Length >= 2)
				count = words[1].Length;

			if (count > maxDecimalPlaces)
				count = maxDecimalPlaces;

			return count;
		}

		#endregion

        //------------------------------------------------------------------------------
        private void filterUIDynamic_Load(object sender, EventArgs e)
        {
        }

        private void numericInput_ValueChanged(object sender, EventArgs e)
        {
            // Sets DecimalPlaces from the entered text on every value change. Entering 1.25 in a
            // non-integer field shows two decimals, while Integer fields stay at 0 because
            // _maxDecimalPlaces is 0.
            numericInput.DecimalPlaces = getDecimalPlaces(numericInput.Text, _maxDecimalPlaces);
        }

        private void comparisonSelector_SelectionChanged(object Sender, Predicate.Comparisons selectedComparison)
        {
            // Reads SelectedComparison from the selector rather than the event argument, and swaps
            // the value editor only when it differs from _comparison. Changing a date filter to a
            // range comparison, for example, replaces the single date control with
            // filterUIDateRange1.
            if (_comparison != comparisonSelector.SelectedComparison)
            {
                _comparison = comparisonSelector.SelectedComparison;
                updateValueControl();
            }
        }
	}
}
