/*
 * Collects keywords in a list view and writes them into a query's keyword string, either as plain
 * keywords or as exclusions. Keywords enter through the text box and Add button, or are parsed out
 * of a saved query by loadKeywords. Each one passes through addKeywordToListView, which validates
 * it and skips duplicates, and the KeywordAdded and KeywordRemoved events tell listeners about
 * changes. ExcludeKeywords decides both how keywords are written to the query and which keyword
 * set is read back.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan.Connectors;

namespace TelmeTro.Filter_Components
{
    public partial class filterUIKeywords : filterUIBase
    {
        public delegate void KeywordAddedHandler(object Sender, string newKeyword);
        public event KeywordAddedHandler KeywordAdded;

        public delegate void KeywordRemovedHandler(object Sender, string removedKeyword);
        public event KeywordRemovedHandler KeywordRemoved;

        #region  Public Properties
        /// <summary>
        /// Read by both addPredicates and loadKeywords, so it must hold the same value when a query
        /// is saved and when it is loaded.
        /// </summary>
        private bool _excludeKeywords = false;
        public bool ExcludeKeywords
        {
            get
            {
                return _excludeKeywords;
            }
            set
            {
                _excludeKeywords = value;
            }
        }

        /// <summary>
        /// Setting the prompt also re-lays out the text box, because the box is placed right after
        /// the label's width.
        /// </summary>
        public string Prompt
        {
            get
            {
                return lblPrompt.Text;
            }
            set
            {
                lblPrompt.Text = value;
                resizeKeywordTextField();
            }
        }

        #endregion

        public filterUIKeywords()
        {
            InitializeComponent();
            loadResources();
        }

        /// <summary>
        /// Text still waiting in the entry box counts as a filter even before Add is pressed,
        /// because addPredicates picks it up.
        /// </summary>
        protected override bool hasFilter()
        {
            if (!Utils.IsBlank(txtNewKeyword.Text.Trim()))
            {
                return true;
            }

            return lstViewKeywords.Items.Count > 0;
        }

        protected override void addPredicates(Query spQuery)
        {
            // add text in keyword entry field if there is any
            if (!Utils.IsBlank(txtNewKeyword.Text))
            {
                // Pending text is added silently so that building the query is not interrupted. An
                // invalid or duplicate entry is simply dropped, and the box is cleared afterwards
                // either way.
                addKeywordToListView(txtNewKeyword.Text, true);
            }

            foreach (ListViewItem lvi in lstViewKeywords.Items)
            {
                // Each keyword is appended with a leading separator. For example, keywords "a" and
                // "b" with ExcludeKeywords set produce " -a -b".
                addKeyWordToQuery(lvi.Text, spQuery, _excludeKeywords);
            }

            txtNewKeyword.Text = "";
        }

        protected override bool loadKeywords(Query spQuery)
        {
            // The keyword set is split on double-quote characters, and blank pieces are skipped.
            // For example, "a" "b" splits into "", "a", " ", "b", "", and only a and b are added,
            // silently, with duplicates ignored.
            string keywordSet = SPUtils.GetKeywordSet(spQuery.Keywords, _excludeKeywords);

            // First check for any keywords set
            if (spQuery.Keywords.Trim().Length > 0)
            {                
                // split keywords up
                string[] keywordArr = keywordSet.Split("\"".ToCharArray());

                foreach (string keyword in keywordArr)
                {
                    // ignore blank keywords
                    if (!Utils.IsBlank(keyword.Trim()))
                    {
                        addKeywordToListView(keyword, true);
                    }
                }
            }

            return true;
        }

        protected override void clearFilterUI()
        {
            lstViewKeywords.Items.Clear();
        }

        private void resizeKeywordTextField()
        {
            // Worked example: with a width of 346 and a label 130 wide, the box starts at x=134
            // and is 346-65-133 = 148 wide.
            int boxWidth = this.Width - 65;

            txtNewKeyword.Left = lblPrompt.Width + 4;
            txtNewKeyword.Width = boxWidth - (lblPrompt.Width + 3);
        }

        private void loadResources()
        {
            btnAddKeyword.Text = Res.Filter_Keyword_Add;
        }

        private void removeSelectedKeywords()
        {
            foreach (ListViewItem lvi in lstViewKeywords.Items)
            {
                if (lvi.Selected)
                {
                    lvi.Remove();

                    fireKeywordRemoved(lvi.Text);
                }
            }
        }

        /// <summary>
        /// Only the Delete key removes the selected keywords; other keys are ignored.
        /// </summary>
        private void lstViewKeywords_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                removeSelectedKeywords();
            }
        }

        private void btnAddKeyword_Click(object sender, EventArgs e)
        {
            // Unlike the path in addPredicates, this passes silent as false. The box is cleared
            // only when the keyword was accepted, so rejected text stays in place for editing.
            if (addKeywordToListView(txtNewKeyword.Text.Trim(), false))
            {
                txtNewKeyword.Text = "";
            }
        }
        
        private bool hasKeywordBeenAdded (string value)
        {
            // Items are added with the keyword as both key and text, so a key lookup finds
            // duplicates. ListView key lookups ignore case, so "Apple" and "apple" count as the
            // same keyword.
            return lstViewKeywords.Items.ContainsKey(value);
        }

        private bool addKeywordToListView(string keywordValue, bool silent)
        {
            bool success = true;

            try
            {
                // Returns false for an invalid keyword, a duplicate, or an exception; an exception
                // is logged, not rethrown.
                if (SPUtils.IsValidKeyword(keywordValue, silent) && !hasKeywordBeenAdded(keywordValue))
                {
                    lstViewKeywords.Items.Add(keywordValue, keywordValue, 0);

                    fireKeywordAdded(keywordValue);
                }  
                else
                {
                    success = false;
                }
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Unable to add keyword - " + keywordValue);
                success = false;
            }

            return success;
        }

        // adds a keyword to the query
        private void addKeyWordToQuery(string keyWord, Query spQuery, bool excludeKeywords)
        {
            // put a space between each keyword.
            string keywordSeparator = " ";

            // SP Filters can exclude keywords by placing a hyphen before each keyword.            
            if(excludeKeywords)
            {
                keywordSeparator = " -";
            }
            else
            {
                keywordSeparator = " ";
            }

            spQuery.AddKeywords(keywordSeparator + keyWord);
        }

        private void filterUIKeywords_Resize(object sender, EventArgs e)
        {
            resizeKeywordTextField();
        }

        /// <summary>
        /// Raised only when a handler is attached, with this control as the sender.
        /// </summary>
        private void fireKeywordAdded(string newKeyword)
        {
            if (KeywordAdded != null)
            {
                KeywordAdded(this, newKeyword);
            }
        }

        private void fireKeywordRemoved(string removedKeyword)
        {
            if (KeywordRemoved != null)
            {
                KeywordRemoved(this, removedKeyword);
            }
        }



    }
}
