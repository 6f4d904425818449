/*
 * Turns the keywords typed into a keyword text box into query conditions. When no column is set,
 * each keyword goes into the query's free-text keywords as a quoted phrase, optionally marked for
 * exclusion. When a column is set, each keyword becomes a Like predicate on that column. Loading
 * goes the other way: saved predicate values, or the query's keyword set, are turned back into
 * keywords for the text box. Every text edit is passed on to listeners through TextValChanged,
 * along with the current text.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using DraraVan.Connectors;
using DraraVan.Columns;

using TelmeTro.Commands;

namespace TelmeTro.Filter_Components
{
    public partial class filterUIKeywordFreeForm : filterUIBase
    {
        /// <summary>
        /// Only the free-text keyword path and loadKeywords use this flag; the column predicate
        /// path does not read it.
        /// </summary>
        private bool _excludeKeywords = false;

        public event TextChangedHandler TextValChanged;

        #region Construction
        public filterUIKeywordFreeForm()
        {
            InitializeComponent();
            // Every edit in the text box is relayed through TextValChanged.
            keywordText1.TextChanged += new EventHandler(keywordText1_TextChanged);
        }

        #endregion

        #region Public Properties
        public bool ExcludeKeywords
        {
            get { return _excludeKeywords; }
            set { _excludeKeywords = value; }
        }

        public Utils.KeyWordDelimiter Delimiter
        {
            get { return keywordText1.Delimiter; }
            set { keywordText1.Delimiter = value; }
        }

        public string TextValue
        {
            get { return keywordText1.Text; }
            set { keywordText1.Text = value; }
        }
        #endregion

        #region Protected Methods
        
        protected override bool hasFilter()
        {
            // The result depends on the keyword list the text box holds, not on its raw text.
            return (keywordText1.KeywordValues.Count) > 0;
        }

        protected override void addPredicates(DraraVan.Connectors.Query spQuery)
        {
            foreach (string keyWord in keywordText1.KeywordValues)
            {
                addKeyWordToQuery(keyWord, spQuery, _excludeKeywords);
            }
        }

        protected override bool loadPredicates(List<DraraVan.Connectors.Predicate> predicates)
        {
            bool loaded = true;
            // Predicate values are loaded only when a column is set. For the unknown-field case
            // the method returns true and leaves the box unchanged.
            if (_sharePointField != SPUtils.SPColumnName.Unknown)
            {
                // Each predicate's value is copied in order, giving one keyword per predicate.
                string[] values = new string[predicates.Count];
                int iPos = 0;
                foreach (DraraVan.Connectors.Predicate pred in predicates)
                {
                    values[iPos] = pred.Value;
                    iPos++;
                }
                keywordText1.SetKeywordValues(values);
            }
            return loaded;
        }

        protected override bool loadKeywords(DraraVan.Connectors.Query spQuery)
        {
            bool loaded = true;
            string sKeyWordSet = SPUtils.GetKeywordSet(spQuery.Keywords, _excludeKeywords);
            // A blank set loads nothing. Otherwise the set is split on double quotes: a set such
            // as "a" "b" yields five pieces (empty, a, a space, b, empty), and all of them go to
            // the text box.
            if (sKeyWordSet.Trim().Length > 0)
            {
                string[] values = sKeyWordSet.Split("\"".ToCharArray());
                keywordText1.SetKeywordValues(values);
            }
            return loaded;
        }

        protected override void clearFilterUI()
        {
            keywordText1.ClearValues();
        }

        #endregion

        #region Private methods
        private void addKeyWordToQuery(string keyWord, DraraVan.Connectors.Query spQuery, bool excludeKeywords)
        {
            string exclude;

            if (_sharePointField == SPUtils.SPColumnName.Unknown)
            {
                // The keyword is quoted and preceded by a space, or by a space and a minus sign to
                // exclude it. For example, foo becomes -"foo" with a leading space when excluded.
                exclude = " ";

                if (excludeKeywords)
                    exclude = " -";
                else
                    exclude = " ";

                spQuery.AddKeywords(exclude + "\"" + keyWord + "\"");
            }
            else
            {
                // Each keyword becomes a Like predicate on the field's base column. If the column
                // is missing, the error is logged and the keyword is skipped.
                Predicate.Comparisons comparison = Predicate.Comparisons.Like;
                //Note:  currently assuming that we are dealing with text columns.
                BaseColumn col = SPUtils.GetBaseColumn(_sharePointField);
                if (col != null)
                {
                    Predicate pred = new Predicate(col, comparison, keyWord);
                    if(pred != null)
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
        }
        #endregion

        private void keywordText1_TextChanged(object sender, EventArgs e)
        {
            try
            {
                // Listeners receive the current text. Any exception a listener throws is shown to
                // the user rather than thrown back into the text box.
                if (TextValChanged != null)
                {
                    TextValChanged(sender, e, keywordText1.Text);
                }
            }
            catch (Exception exc)
            {
                UIMessaging.ShowEx(exc, "Error handling text changed.");
            }
        }
    }
}
