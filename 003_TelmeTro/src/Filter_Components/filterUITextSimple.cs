/*
 * Filters one fixed field, the base class's _sharePointField, by the text in a single box.
 * addPredicates turns the untrimmed text into one predicate with the current comparison, which is
 * Like unless set otherwise. loadPredicates reads the first saved predicate back, removing
 * wrapping quotes and restoring its comparison. Every text change is passed on through
 * TextValChanged.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan;
using DraraVan.Connectors;

namespace TelmeTro.Filter_Components
{
	public partial class filterUITextSimple : filterUIBase
    {
        #region Event Handler Declaration
        public event TextChangedHandler TextValChanged;
        #endregion Event Handler Declaration

        #region Field Members
        private Predicate.Comparisons _comparison = Predicate.Comparisons.Like;
        #endregion Field Members

        public filterUITextSimple()
            : base()
        {
            InitializeComponent();

            txtBoxFilterVal.MaxLength = Utils.MaxFilterTextFieldLength;
        }

        override public void InitializeUI()
        {
            base.InitializeUI();
        }

        public bool MultiLine
        {
            get { return txtBoxFilterVal.Multiline; }
            set { txtBoxFilterVal.Multiline = value; }
        }

        public Predicate.Comparisons Comparison
        {
			get { return _comparison; }
			set { _comparison = value; }
        }

        override protected bool hasFilter()
        {
            return !Utils.IsBlank(txtBoxFilterVal.Text);
        }

        //--------------------------------------------------------------------------------
        override protected void addPredicates(Query spQuery)
        {
            string filterValue = txtBoxFilterVal.Text;

			// If no base column can be built for the field, nothing is added to the query and an
			// error is logged.
			DraraVan.Columns.BaseColumn bc = TelmeTro.SPUtils.GetBaseColumn(_sharePointField);

			if (bc != null)
			{
				Predicate pred = new Predicate(bc, _comparison, filterValue);

				if (pred != null)
				{
					TelmeTro.SPUtils.AddPredicate(spQuery, pred);
				}
			}
			else
			{
				Logging.LogError("Unable to add predicate for field " + _sharePointField.ToString() + ".  The base column could not be created.");
			}
        }

        //--------------------------------------------------------------------------------
        override protected bool loadPredicates(List<Predicate> predicates)
        {
            bool success = true;

            string txtFilterTextToDisplay = "";

            // Only the first predicate is used, so the list must not be empty.
            Predicate currentPred = predicates[0];

            //strip out quotes
            txtFilterTextToDisplay = Utils.StripWrappingQuotes(currentPred.Value);

            // fill in control(s)
            txtBoxFilterVal.Text = txtFilterTextToDisplay;
            // The loaded comparison replaces the current one, so a later addPredicates writes the
            // same comparison back.
            _comparison = currentPred.Comparison;

            return success;
        }

        private void txtBoxFilterVal_TextChanged(object sender, EventArgs e)
        {
            try
            {
                // Nothing is raised when there are no subscribers. Exceptions thrown by
                // subscribers are caught here and shown to the user instead of leaving the text
                // box event.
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
