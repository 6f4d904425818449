/*
 * Builds a keyword filter panel. The user types keywords into a KeywordText control and uses a
 * combo box to choose whether they are searched in the title column, the description column or
 * across all content. addPredicates turns each keyword into either a keyword term on the query or
 * a text predicate on the chosen column. loadPredicates (for column predicates) and loadKeywords
 * (for the query's keyword set) refill the control and set the combo box. Every mode check
 * compares the combo box text with the resource labels that loadResources adds, so those labels
 * are state that all the methods depend on.
 */
using SPUtils = TelmeTro.SPUtils;
using Utils = TelmeTro.Utils;
using Logging = TelmeTro.Logging;
using UIMessaging = TelmeTro.UIMessaging;
using TelmeTro.UI_Components;

namespace TelmeTro.Filter_Components
{
    public class filterUIKeywordsSimple : filterUIBase
    {
        //---
        private bool _hideTitle; //show or hide the title column as an option
        private bool _hideDescription; //show or hide the Description column as an option


        //---
        private Utils.KeyWordDelimiter _keywordDelim = Utils.KeyWordDelimiter.KeywordsInQuotes;
        /// <summary>
        /// Column searched in description mode. getApplicablePredicates and loadPredicates also use
        /// it to recognise description predicates when a query is read back, so changing it affects
        /// both directions.
        /// </summary>
        private SPUtils.SPColumnName _descriptionColumnName = SPUtils.SPColumnName.Description;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox grpKeywords;
        private System.Windows.Forms.Label lblIn;
        private System.Windows.Forms.Label lblSearchFor;
        private System.Windows.Forms.ComboBox cboSearchIn;
        private TelmeTro.UI_Components.KeywordText keywordText;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel1;
       
        //---
        public filterUIKeywordsSimple()
        {
            // InitializeComponent must run first because loadResources writes into the controls it
            // creates.
            InitializeComponent();
            loadResources();
        }

        public SPUtils.SPColumnName DescriptionColumn
        {
            get
            {
                return _descriptionColumnName;
            }
            set
            {
                _descriptionColumnName = value;
            }
        }

        //---
        public Utils.KeyWordDelimiter Delimiter
        {
            get
            {
                return _keywordDelim;
            }
            set
            {
                _keywordDelim = value;
            }
        }

        /// <summary>
        /// Replaces the designer's placeholder captions with resource strings and fills the combo
        /// box in a fixed order: description, title, all. Mode checks elsewhere compare
        /// cboSearchIn.Text against these same strings, so they must stay identical.
        /// </summary>
        private void loadResources()
        {
            grpKeywords.Text = Res.Filter_Keyword_SectionTitle;
            lblIn.Text = Res.Filter_Keyword_SearchIn;
            lblSearchFor.Text = Res.Filter_Keyword_SearchText;

            cboSearchIn.Items.Clear();
            cboSearchIn.Items.Add(Res.Filter_Keyword_ByDescription);
            cboSearchIn.Items.Add(Res.Filter_Keyword_ByTitle);
            cboSearchIn.Items.Add(Res.Filter_Keyword_ByAll);
        }

        /// <summary>
        /// The filter counts as active only when the control holds at least one keyword; the combo
        /// box choice alone does not make it active.
        /// </summary>
        protected override bool hasFilter()
        {
            return (this.keywordText.KeywordValues.Count > 0);

        }

        /// <summary>
        /// Each keyword becomes a separate term or predicate, and none are passed as exclusions
        /// here.
        /// </summary>
        protected override void addPredicates(DraraVan.Connectors.Query spQuery)
        {
            foreach (string valueItem in this.keywordText.KeywordValues)
            {
                this.addKeyWordToQuery(valueItem, spQuery, false);
            }


        }

        /// <summary>
        /// Blank keywords are ignored. In "all" mode the keyword becomes a query keyword with a
        /// leading space, or with a leading " -" when excludeKeywords is true, so budget gives "
        /// budget" or " -budget". Otherwise a text predicate is added on the Title column or on
        /// DescriptionColumn, chosen by the combo box text.
        /// </summary>
        protected void addKeyWordToQuery(string keyWord, DraraVan.Connectors.Query spQuery, bool excludeKeywords)
        {
            if (Utils.IsBlank(keyWord))
            {
                return;
            }


            if (this.cboSearchIn.Text == Res.Filter_Keyword_ByAll)
            {
                string prefix = " ";
                if (excludeKeywords)
                {
                    prefix = " -";
                }
                else
                {
                    prefix = " ";
                }

                spQuery.AddKeywords(prefix + keyWord);
                return;
            }

            //----------
            DraraVan.Columns.BaseColumn baseColumn = null;

            if (this.cboSearchIn.Text == Res.Filter_Keyword_ByTitle)
            {
                baseColumn = SPUtils.GetBaseColumn(SPUtils.SPColumnName.Title);
            }
            else if (this.cboSearchIn.Text == Res.Filter_Keyword_ByDescription)
            {
                baseColumn = SPUtils.GetBaseColumn(_descriptionColumnName);
            }

            SPUtils.AddTextPredicate(spQuery, baseColumn, keyWord);
        }

        /// <summary>
        /// Rebuilds the keyword list from saved column predicates. Duplicate values are kept once,
        /// in first-seen order. If any predicate is on DescriptionColumn the whole set loads as a
        /// description search, otherwise as a title search.
        /// </summary>
        protected override bool loadPredicates(System.Collections.Generic.List<DraraVan.Connectors.Predicate> predicates)
        {
            System.Collections.Generic.List<string> uniqueList = new System.Collections.Generic.List<string>();

            bool isDescription = false;
            foreach (DraraVan.Connectors.Predicate predicate in predicates)
            {
                if (predicate.BaseColumn.Name == _descriptionColumnName.ToString())
                {
                    isDescription = true;
                }

                if (!uniqueList.Contains(predicate.Value))
                {
                    uniqueList.Add(predicate.Value);
                }

            }

            keywordText.KeywordValues = uniqueList;

            if (isDescription)
            {
                cboSearchIn.Text = Res.Filter_Keyword_ByDescription;
            }
            else
            {
                cboSearchIn.Text = Res.Filter_Keyword_ByTitle;
            }

            return true;

        }


        /// <summary>
        /// Reads the query's keyword set and splits it on double quotes, so "a b" "c" splits into
        /// an empty string, a b, a single space, c and an empty string, all of which go to the
        /// control. Returns true for a blank set, otherwise whatever SetKeywordValues reports.
        /// </summary>
        protected bool loadKeywordToControl(DraraVan.Connectors.Query spQuery)
        {
            bool retValue = true;
            string keyWordSet = SPUtils.GetKeywordSet(spQuery.Keywords, false);

            if (keyWordSet.Trim().Length > 0)
            {
                string[] keywordList = keyWordSet.Split("\"".ToCharArray());

                retValue = this.keywordText.SetKeywordValues(keywordList);
            }

            return retValue;
        }



        /// <summary>
        /// Used for a query that holds keywords rather than column predicates, so the combo box is
        /// switched to "all" mode. The result of loadKeywordToControl is not checked, and this
        /// method returns true in every case.
        /// </summary>
        protected override bool loadKeywords(DraraVan.Connectors.Query spQuery)
        {
            loadKeywordToControl(spQuery);
            cboSearchIn.Text = Res.Filter_Keyword_ByAll;
            return true;
        }

        /// <summary>
        /// Collects the query's predicates whose column name matches Title or DescriptionColumn.
        /// Predicates with no column are skipped, as are those whose column kind is hidden by
        /// _hideTitle or _hideDescription.
        /// </summary>
        protected override System.Collections.Generic.List<DraraVan.Connectors.Predicate> getApplicablePredicates(DraraVan.Connectors.Query spQuery)
        {
            System.Collections.Generic.List<DraraVan.Connectors.Predicate> applicablePredicates = new System.Collections.Generic.List<DraraVan.Connectors.Predicate>();
            DraraVan.Columns.BaseColumn titleColumn = SPUtils.GetBaseColumn(SPUtils.SPColumnName.Title);
            DraraVan.Columns.BaseColumn descriptionColumn = SPUtils.GetBaseColumn(_descriptionColumnName);

            foreach (DraraVan.Connectors.Predicate predicateItem in spQuery.Predicates)
            {
                if (predicateItem.BaseColumn != null)
                {
                    if (predicateItem.BaseColumn.Name == titleColumn.Name)
                    {
                        if (_hideTitle == false)
                        {
                            applicablePredicates.Add(predicateItem);
                        }
                    }

                    if (predicateItem.BaseColumn.Name == descriptionColumn.Name)
                    {
                        if (_hideDescription == false)
                        {
                            applicablePredicates.Add(predicateItem);
                        }
                    }

                }
            }

            return applicablePredicates;
        }

        /// <summary>
        /// Empties the keywords and returns the combo box to title mode, the same mode
        /// loadPredicates chooses when no description predicate is found.
        /// </summary>
        protected override void clearFilterUI()
        {
            keywordText.ClearValues();
            cboSearchIn.Text = Res.Filter_Keyword_ByTitle;
        }


        private void flowLayoutPanel2_Resize(object sender, System.EventArgs e)
        {
            TelmeTro.Utils.ResizeFlowChildren(sender as System.Windows.Forms.FlowLayoutPanel);
        }

        private void flowLayoutPanel1_Resize(object sender, System.EventArgs e)
        {
            TelmeTro.Utils.ResizeFlowChildren(sender as System.Windows.Forms.FlowLayoutPanel);
        }

        /// <summary>
        /// Disposes the designer's component container, when one exists, before the base control
        /// cleans up.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out a group box holding two auto-sized rows: the keyword row (label plus
        /// KeywordText) above the search-in row (label plus combo box). Captions set here are
        /// placeholders that loadResources replaces, and the keyword list starts from a value
        /// stored in the form's resources.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(filterUIKeywordsSimple));
            this.grpKeywords = new System.Windows.Forms.GroupBox();
            this.panel2 = new System.Windows.Forms.Panel();
            this.cboSearchIn = new System.Windows.Forms.ComboBox();
            this.lblIn = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.keywordText = new TelmeTro.UI_Components.KeywordText();
            this.lblSearchFor = new System.Windows.Forms.Label();
            this.grpKeywords.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpKeywords
            // 
            this.grpKeywords.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grpKeywords.Controls.Add(this.panel2);
            this.grpKeywords.Controls.Add(this.panel1);
            this.grpKeywords.Location = new System.Drawing.Point(1, 1);
            this.grpKeywords.Name = "grpKeywords";
            this.grpKeywords.Size = new System.Drawing.Size(267, 86);
            this.grpKeywords.TabIndex = 0;
            this.grpKeywords.TabStop = false;
            this.grpKeywords.Text = "Search for[]";
            // 
            // panel2
            // 
            this.panel2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel2.AutoSize = true;
            this.panel2.Controls.Add(this.cboSearchIn);
            this.panel2.Controls.Add(this.lblIn);
            this.panel2.Location = new System.Drawing.Point(4, 42);
            this.panel2.Name = "panel2";
            this.panel2.Padding = new System.Windows.Forms.Padding(0, 1, 3, 0);
            this.panel2.Size = new System.Drawing.Size(257, 24);
            this.panel2.TabIndex = 5;
            // 
            // cboSearchIn
            // 
            this.cboSearchIn.Dock = System.Windows.Forms.DockStyle.Fill;
            this.cboSearchIn.FormattingEnabled = true;
            this.cboSearchIn.Location = new System.Drawing.Point(56, 1);
            this.cboSearchIn.Margin = new System.Windows.Forms.Padding(1);
            this.cboSearchIn.MaximumSize = new System.Drawing.Size(195, 0);
            this.cboSearchIn.Name = "cboSearchIn";
            this.cboSearchIn.Size = new System.Drawing.Size(195, 21);
            this.cboSearchIn.TabIndex = 4;
            // 
            // lblIn
            // 
            this.lblIn.AutoSize = true;
            this.lblIn.Dock = System.Windows.Forms.DockStyle.Left;
            this.lblIn.Location = new System.Drawing.Point(0, 1);
            this.lblIn.Margin = new System.Windows.Forms.Padding(2, 3, 1, 0);
            this.lblIn.Name = "lblIn";
            this.lblIn.Padding = new System.Windows.Forms.Padding(0, 3, 0, 0);
            this.lblIn.Size = new System.Drawing.Size(56, 16);
            this.lblIn.TabIndex = 2;
            this.lblIn.Text = "Search In:";
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.AutoSize = true;
            this.panel1.Controls.Add(this.keywordText);
            this.panel1.Controls.Add(this.lblSearchFor);
            this.panel1.Location = new System.Drawing.Point(4, 16);
            this.panel1.Name = "panel1";
            this.panel1.Padding = new System.Windows.Forms.Padding(0, 1, 3, 0);
            this.panel1.Size = new System.Drawing.Size(256, 24);
            this.panel1.TabIndex = 4;
            // 
            // keywordText
            // 
            this.keywordText.Delimiter = TelmeTro.Utils.KeyWordDelimiter.KeywordsInQuotes;
            this.keywordText.Dock = System.Windows.Forms.DockStyle.Fill;
            this.keywordText.KeywordValues = ((System.Collections.Generic.List<string>)(resources.GetObject("keywordText.KeywordValues")));
            this.keywordText.Location = new System.Drawing.Point(51, 1);
            this.keywordText.Name = "keywordText";
            this.keywordText.Size = new System.Drawing.Size(202, 23);
            this.keywordText.TabIndex = 3;
            // 
            // lblSearchFor
            // 
            this.lblSearchFor.AutoSize = true;
            this.lblSearchFor.Dock = System.Windows.Forms.DockStyle.Left;
            this.lblSearchFor.Location = new System.Drawing.Point(0, 1);
            this.lblSearchFor.Margin = new System.Windows.Forms.Padding(1, 4, 1, 0);
            this.lblSearchFor.Name = "lblSearchFor";
            this.lblSearchFor.Padding = new System.Windows.Forms.Padding(0, 1, 0, 0);
            this.lblSearchFor.Size = new System.Drawing.Size(61, 14);
            this.lblSearchFor.TabIndex = 0;
            this.lblSearchFor.Text = "Keyword:";
            this.lblSearchFor.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // filterUIKeywordsSimple
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.grpKeywords);
            this.Name = "filterUIKeywordsSimple";
            this.Size = new System.Drawing.Size(272, 80);
            this.grpKeywords.ResumeLayout(false);
            this.grpKeywords.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);

        }
    }
}
