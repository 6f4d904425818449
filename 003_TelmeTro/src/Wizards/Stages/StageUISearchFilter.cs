/*
 * A wizard page for search criteria, made of a keyword filter control and a created-by filter
 * control. Any keyword added or removed goes through the base class's data-entry handling.
 * Whenever the model is shown, or the entered values are accepted, the stage model's FilterDefined
 * flag is set from the definition's query.
 */
using System.Collections.Generic;
using DraraVan.Connectors;
using TelmeTro.Filter_Components;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Filter stage for Search: the keywords to search for and created by.
    /// </summary>
    public partial class StageUISearchFilter : BaseFilterStageUI
    {
        public StageUISearchFilter(BaseSyncDefStage stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            loadResources();
            // Adding and removing a keyword both go to the same handler, so every change to the
            // keyword set counts as data entry.
            filterUIKeywords.KeywordAdded += new filterUIKeywords.KeywordAddedHandler(filterUIKeywords_KeywordsChanged);
            filterUIKeywords.KeywordRemoved += new filterUIKeywords.KeywordRemovedHandler(filterUIKeywords_KeywordsChanged);

            _listType = List.ListTypes.Unknown;
            _retrieveChoicesFromSP = false;
        }

        void loadResources()
        {
            lblCreatedBy.Text = Res.Filter_CreatedBy;
            filterUIKeywords.Prompt = Res.Filter_Keyword_SearchText;
        }

        /// <summary>
        /// A search needs criteria: the stage is complete once the filter holds any, as read from
        /// the definition or entered.
        /// </summary>
        protected override void modelToUI()
        {
            base.modelToUI();
            updateFilterDefined();
        }

        protected override bool uiToModel()
        {
            bool isOkay = base.uiToModel();
            // The flag is recomputed only when the base class accepted the entered values, so a
            // rejected entry leaves FilterDefined unchanged.
            if (isOkay)
                updateFilterDefined();
            return isOkay;
        }

        private void filterUIKeywords_KeywordsChanged(object sender, string keyword)
        {
            handleDataEntry();
        }

        private void updateFilterDefined()
        {
            // The flag is set when the query has at least one predicate or non-blank keywords; a
            // query with no predicates and blank keywords gives false.
            Query query = _stageModel.SyncDefinition.GetQuery();
            (_stageModel as StageDefineFilter).FilterDefined = query.Predicates.Count > 0 || !Utils.IsBlank(query.Keywords);
        }

        protected override void initializeUI()
        {
            base.initializeUI();

            // The list is rebuilt on each call, so the stage always holds exactly these two filter
            // controls, keywords first.
            _filterControls = new List<IUIFilter>();

            addFilterControl(filterUIKeywords);
            addFilterControl(filterUICreatedBy);
        }
    }
}
