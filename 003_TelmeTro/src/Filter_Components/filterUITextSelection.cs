/*
 * Filters a text column with a combo box whose items come either from a list set by the caller or
 * from an SPChoicesRetriever. The retriever reports when it starts and finishes. While it runs, a
 * busy picture is shown and the combo is disabled. When it finishes, the items are rebuilt from
 * its result. An optional no-value entry heads the list and stands for no filter. The chosen or
 * typed text becomes one predicate using a configurable comparison. InitializeUI must run before
 * later changes to Choices or RestrictToList update the combo.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan.Connectors;
using DraraVan.Columns;

namespace TelmeTro.Filter_Components
{
    public partial class filterUITextSelection : filterUIBase
    {
        private List<string> _choices = new List<string>();
        private bool _restrictToList = false;
        private bool _getChoicesFromSharePoint = true;
        /// <summary>
        /// Set at the end of InitializeUI. Before that, setting Choices or RestrictToList only
        /// stores the value.
        /// </summary>
        private bool _initialized = false;
        private Commands.SPChoicesRetriever _choicesRetriever;
        private Predicate.Comparisons _comparison = Predicate.Comparisons.Equals;
        private bool _hasMultipleValues = false;
        private string _multipleValDelimiter = ",";
        /// <summary>
        /// Serves both as the first list entry, when not blank, and as the text that means no
        /// filter.
        /// </summary>
        private string _noValueSelection = "";

        public filterUITextSelection()
        {
            InitializeComponent();
            // Typed text is capped at the shared maximum length for filter text fields.
            cboSelection.MaxLength = Utils.MaxFilterTextFieldLength;
        }

        public override void InitializeUI()
        {
            base.InitializeUI();
            
            updateComboStyle();

            // With a caller-supplied list, the items are filled now. Otherwise they stay empty
            // until the retriever's finish handler fills them.
            if (!_getChoicesFromSharePoint)
            {
                setBusyState(false);
                populateChoices();
            }

            // Starting on the no-value text keeps hasFilter false until the user picks something.
            cboSelection.Text = _noValueSelection;
            _initialized = true;
        }

        private void _choicesRetriever_ExecutionFinished(object Sender)
        {
            try
            {
                // On failure the choices become null, so the rebuilt list holds at most the
                // no-value entry.
                if (_choicesRetriever.Success)
                {
                    _choices = _choicesRetriever.GetChoices(_sharePointField.ToString());
                }
                else
                {
                    _choices = null;
                    Logging.LogError("Choices retriever was not successful.");
                }
                
                populateChoices();
            }
            catch (Exception exc)
            {
                Logging.LogException(exc, "Error retrieving choices.");
            }
            finally
            {
                // This runs even when retrieval or population throws, so an exception does not
                // leave the combo disabled with the busy picture showing.
                setBusyState(false);
            }
        }
        #region Public members
        #region Properties
        public Commands.SPChoicesRetriever ChoicesRetriever
        {
            get { return _choicesRetriever; }
            set 
            {
                // The value is stored and then subscribed to, so the retriever's start and finish
                // events drive the busy state and the item list.
                _choicesRetriever = value;
                initializeChoicesRetriever(value);
            }
        }
        private void initializeChoicesRetriever(Commands.SPChoicesRetriever retriever)
        {
            if (_choicesRetriever != null)
            {
                _choicesRetriever.ExecutionStarted +=
                    new TelmeTro.Commands.ExecutionStartedEventHandler(
                        _choicesRetriever_ExecutionStarted);
                _choicesRetriever.ExecutionFinished +=
                    new TelmeTro.Commands.ExecutionFinishedEventHandler(
                        _choicesRetriever_ExecutionFinished);
            }
        }

        private void _choicesRetriever_ExecutionStarted(object Sender)
        {
            setBusyState(true);
        }
        public Predicate.Comparisons Comparison
        {
            get { return _comparison; }
            set { _comparison = value; }
        }

        public List<string> Choices
        {
            get { return _choices; }
            set
            {
                _choices = value;
                // Before initialization the list is only stored. InitializeUI fills the combo from
                // it later when choices do not come from SharePoint.
                if (_initialized)
                {
                    populateChoices();
                }
            }
        }

        public bool RestrictToList
        {
            get { return _restrictToList; }
            set 
            { 
                _restrictToList = value; 
                if(_initialized)
                {
                    updateComboStyle();
                }
            }
        }

        public bool GetChoicesFromSharePoint
        {
            get { return _getChoicesFromSharePoint; }
            set { _getChoicesFromSharePoint = value; }
        }

        public bool HasMultipleValues
        {
            get { return _hasMultipleValues; }
            set { _hasMultipleValues = value; }
        }

        public string MultipleValueDelimiter
        {
            get { return _multipleValDelimiter; }
            set { _multipleValDelimiter = value; }
        }

        public string NoValueSelection
        {
            get { return _noValueSelection; }
            set { _noValueSelection = value; }
        }
        #endregion

        #region Events
        public event TextChangedHandler TextValChanged;
        #endregion
        #endregion

        #region Protected members
        protected override void dispose()
        {
        }
        #endregion

        #region Private Members
        private void populateChoices()
        {
            // The combo is rebuilt from scratch: the no-value entry first if it is not blank, then
            // each choice in order. With (All) as the no-value entry and choices A and B, the
            // items are (All), A, B.
            cboSelection.Items.Clear();
            if (!Utils.IsBlank(_noValueSelection))
            {
                cboSelection.Items.Add(_noValueSelection);
            }
            if (_choices != null && _choices.Count > 0)
            {
                foreach (string choice in _choices)
                {
                    cboSelection.Items.Add(choice);
                }
            }
        }

        private void updateComboStyle()
        {
            // DropDownList allows only listed items, while DropDown also accepts typed text.
            if (_restrictToList)
            {
                cboSelection.DropDownStyle = ComboBoxStyle.DropDownList;
            }
            else
            {
                cboSelection.DropDownStyle = ComboBoxStyle.DropDown;
            }
        }
        #endregion
        #region Conditions Methods
        // --------------------
        // -----Conditions-----
        // --------------------
        #region hasFilter
        protected override bool hasFilter()
        {
            // Blank text and the no-value entry both mean no filter.
            return !Utils.IsBlank(cboSelection.Text) && !(cboSelection.Text.Equals(_noValueSelection));
        }
        #endregion
        #endregion
        #region Action Methods
        // ------------------
        // -----Actions------
        // ------------------
        #region addPredicates
        protected override void addPredicates(DraraVan.Connectors.Query spQuery)
        {
            string selectionText = cboSelection.Text;
            // Text equal to the no-value entry is logged and skipped. Any other text, typed or
            // picked, becomes one predicate using the configured comparison on the field's base
            // column.
            if (selectionText != _noValueSelection)
            {
                BaseColumn col = SPUtils.GetBaseColumn(_sharePointField);
                if (col != null)
                {
                    Predicate pred = new Predicate(col, _comparison, selectionText);
                    if (pred != null)
                    {
                        SPUtils.AddPredicate(spQuery, pred);
                    }
                }
                else
                {
                    Logging.LogError("Unable to add predicate for field " + _sharePointField.ToString()
                        + ".  The base column could not be created.");
                }
            }
            else
            {
                Logging.Log("The 'no filter' value of " + _noValueSelection 
                    + " has been selected.  No filter added for " + _sharePointField.ToString());
            }
        }
        #endregion
        #region loadPredicates
        protected override bool loadPredicates(List<DraraVan.Connectors.Predicate> predicates)
        {
            //Note:  presently assuming only one value sent into call.

            bool loaded = true;
            string sValue = "";

            // Only the first predicate is used, so the list must hold at least one. Wrapping
            // quotes are removed from its value before it becomes the combo text.
            DraraVan.Connectors.Predicate pred = predicates[0];
            sValue = Utils.StripWrappingQuotes(pred.Value);
            
            // When the value differs from the current text, setting Text raises TextChanged, so
            // listeners hear of the loaded value.
            cboSelection.Text = sValue;
            
            return loaded;
        }
        #endregion
        #endregion
        #region Event Handlers
        // ---------------------
        // -----Event Handlers--
        // ---------------------
        private void cboSelection_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Picking an item can also change the text, so listeners may be told of one selection
            // twice.
            fireTextChanged(sender, e);
        }

        private void cboSelection_TextChanged(object sender, EventArgs e)
        {
            fireTextChanged(sender, e);
        }

        private void fireTextChanged(object sender, EventArgs e)
        {
            // Listeners get the current combo text. Any exception they throw is shown to the user
            // instead of escaping the event.
            try
            {
                if (TextValChanged != null)
                {
                    TextValChanged(sender, e, cboSelection.Text);
                }
            }
            catch (Exception exc)
            {
                UIMessaging.ShowEx(exc, "Error handling text changed.");
            }
        }

        private void setBusyState(bool state)
        {
            // The busy picture and the combo's enabled state are kept opposite, so nothing can be
            // chosen while choices load.
            pictBusy.Visible = state;
            cboSelection.Enabled = !state;
        }
        #endregion
    }
}
