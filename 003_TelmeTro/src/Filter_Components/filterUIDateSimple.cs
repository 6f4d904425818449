/*
 * Filters a date column on one exact day using a nullable date picker, where null means no filter.
 * When a date is set, its time of day is dropped and the date is converted to the query's string
 * form. It is then added as an Equals predicate. Loading reverses the conversion, reading the
 * first saved predicate.
 */
using System;
using System.Collections.Generic;

using DraraVan.Connectors;
using DraraVan.Columns;

using TelmeTro.Commands;

namespace TelmeTro.Filter_Components
{
    public partial class filterUIDateSimple : filterUIBase
    {
        
        public filterUIDateSimple()
        {
            InitializeComponent();
        }

        public bool IsNull
        {
            get { return nullableDate.IsNull; }
            set { nullableDate.IsNull = value; }
        }

        protected override bool hasFilter()
        {
            return !nullableDate.IsNull;
        }

        protected override void addPredicates(DraraVan.Connectors.Query spQuery)
        {
            Predicate pred = null;
            if (!nullableDate.IsNull)
            {
                // Only the calendar day takes part in the comparison; the time of day is removed
                // before conversion.
                DateTime selectDate = nullableDate.SelectedValue.Date.Date;
            string spString = MMSPTranslator.ConvertDateTimeMMtoSP(selectDate);
                BaseColumn col = SPUtils.GetBaseColumn(_sharePointField);
                // If the field has no base column, the error is logged and no predicate is added.
                if (col != null)
                {
                    pred = new Predicate(col, Predicate.Comparisons.Equals, spString);
                }
                else
                {
                    Logging.LogError("Unable to add predicate for field " + _sharePointField.ToString()
                        + ".  The base column could not be created.");
                }
            }

            if (pred != null)
            {
                SPUtils.AddPredicate(spQuery, pred);
            }
        }

        protected override bool loadPredicates(List<DraraVan.Connectors.Predicate> predicates)
        {
            bool loaded = true;
            try
            {
                // Only the first predicate is read. An empty list, or a value that fails
                // conversion, lands in the catch: the error is logged, the user is told, and false
                // is returned.
                DraraVan.Connectors.Predicate pred = predicates[0];
                DateTime date = MMSPTranslator.ConvertDateTimeSPtoMM(pred.Value);
                nullableDate.SelectedValue = date;
            }
            catch (Exception exc)
            {
                Logging.LogException(exc);
                UIMessaging.ShowErrorMsg("Unable to load date filter for field '"
                    + _sharePointField.ToString() + "'.");
                loaded = false;
            }
            return loaded;
        }

        protected override void clearFilterUI()
        {
            // Clearing sets the picker to null, which also makes hasFilter false.
            IsNull = true;
        }
    }
}
