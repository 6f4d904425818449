/*
 * Filter page for issue lists with assigned-to, due date, priority, keyword, status and category
 * filters. The constructor builds the designer controls, loads label texts and sets the flag for
 * retrieving choices from SharePoint. initializeUI then shows or hides the assigned-to filter
 * according to IncludeAssignedTo. It also points the three choice filters at the shared
 * _choicesRetriever with their "any" texts and registers all six filters.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan;
using TelmeTro.Filter_Components;
using static TelmeTro.SPUtils;
using static DraraVan.Connectors.List;

namespace TelmeTro.Wizards.Stages
{
    public partial class StageUIIssuesFilter : BaseFilterStageUI
    {
        /// <summary>
        /// Off by default, so the assigned-to filter is hidden unless a caller sets
        /// IncludeAssignedTo before initializeUI runs.
        /// </summary>
        bool _includeAssignedTo = false;

        //
        // ctor()
        //
        public StageUIIssuesFilter(BaseSyncDefStage stageModel) : base(stageModel)
        {
            InitializeComponent();
            loadResources();

            _listType = ListTypes.Issues;
            _retrieveChoicesFromSP = true; // multiple choice filters will show parameters
        }

        void loadResources()
        {
            lblAssignedTo.Text = Res.Filter_AssignedTo;
            lblDuePrompt.Text = Res.Filter_Due;
            lblStatus.Text = Res.Filter_Status;
            lblPriority.Text = Res.FilterPriority_Title;
            lblCategory.Text = Res.Filter_Category;
        }

        //
        // modelToUI()
        //
        protected override void modelToUI()
        {
            base.modelToUI();
        }

        //
        // IncludeAssignedTo
        //
        public bool IncludeAssignedTo
        {
            get { return _includeAssignedTo; }
            set 
            {
                _includeAssignedTo = value;
                // The setter updates the flag, the filter control and its label together;
                // initializeUI later re-applies the flag to the control but not to the label.
                filterAssignedTo.Enabled = _includeAssignedTo;
                filterAssignedTo.Visible = _includeAssignedTo;
                lblAssignedTo.Visible = _includeAssignedTo;
            }
        }

        //
        // initializeUI()
        //
        protected override void initializeUI()
        {
            base.initializeUI();
            // hide assigned to filter
            if (!_includeAssignedTo)
            {
                filterAssignedTo.Enabled = false;
                filterAssignedTo.Visible = false;
                // With the assigned-to row hidden, the panel is moved up 20 pixels; the other
                // branch puts it back at 0.
                mainPanel.Top = -20;
            }
            else
            {
                filterAssignedTo.Enabled = true;
                filterAssignedTo.Visible = true;
                mainPanel.Top = 0;
            }

            _filterControls = new List<IUIFilter>();

            // These resource texts replace the NoValueSelection values set in the designer;
            // priority uses its own "any" text.
            filterUITextStatus.NoValueSelection = Res.FilterValue_GeneralAny;
            filterUITextStatus.ChoicesRetriever = _choicesRetriever;
            filterUICategory.NoValueSelection = Res.FilterValue_GeneralAny;
            filterUICategory.ChoicesRetriever = _choicesRetriever;
            filterUITextPriority.NoValueSelection = Res.Filter_Priority_Any;
            filterUITextPriority.ChoicesRetriever = _choicesRetriever;

            // filterAssignedTo is registered in this order even when it is hidden and disabled.
            addFilterControl(filterUITextStatus);
            addFilterControl(filterAssignedTo);
            addFilterControl(filterDueDate);
            addFilterControl(filterUITextPriority);
            addFilterControl(filterUICategory);
            addFilterControl(filterUIKeywordsSimple);
        }

        private void mainPanel_Paint(object sender, PaintEventArgs e)
        {

        }

        private void filterUIKeywordsSimple_Load(object sender, EventArgs e)
        {

        }
    }
}
