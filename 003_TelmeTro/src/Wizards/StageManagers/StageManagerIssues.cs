/*
 * Builds a three-stage wizard of site selection, a filter shown through an issues filter UI, and a
 * review, and fixes the sync definition to the Issues list type. createStages pairs each stage
 * with the UI built over it, initializeStages registers the pairs in order, and initializeData
 * sets grouping and object type.
 */
using TelmeTro.Data;
using TelmeTro.Wizards.Stages;
using DraraVan.Connectors;
using DraraVan;
using System.Windows.Forms;

namespace TelmeTro.Wizards.StageManagers
{
    public class StageManagerIssues : BaseSyncDefStageManager
    {
        StageSelectMultipleSites _stageSelectMultipleSites = null;
        StageDefineFilter _stageDefineFilter = null;
        StageReviewAll _stageReviewAll = null;

        StageUISelectOrCreateSites _stageUISelectSites = null;
        StageUIIssuesFilter _stageUIDefineFilter = null;
        StageUIReviewAll _stageUIReviewAll = null;

        private SimpleTextBuilder summaryBuilder = new SimpleTextBuilder();
        public StageManagerIssues()
        {
        }

        protected override void initializeStages()
        {
            // createStages must come first, because addStage receives the fields it fills.
            createStages();
            this.addStage(_stageSelectMultipleSites, _stageUISelectSites, BaseWizardStage.StageFlags.None);
            this.addStage(_stageDefineFilter, _stageUIDefineFilter, BaseWizardStage.StageFlags.Stage0);
            this.addStage(_stageReviewAll, _stageUIReviewAll, BaseWizardStage.StageFlags.Stage0);
        }

        private void createStages()
        {
            _stageSelectMultipleSites = new StageSelectMultipleSites();
            _stageUISelectSites = new StageUISelectOrCreateSites(_stageSelectMultipleSites);

            _stageDefineFilter = new StageDefineFilter();
            _stageUIDefineFilter = new StageUIIssuesFilter(_stageDefineFilter);
            // IncludeAssignedTo is set on the filter UI right after it is built, before the stage
            // is registered.
            _stageUIDefineFilter.IncludeAssignedTo = true;

            _stageReviewAll = new StageReviewAll();
            _stageUIReviewAll = new StageUIReviewAll(_stageReviewAll);
        }

        /// <summary>
        /// Replacing ObjectTypes with a one-entry list discards any earlier object types; grouping
        /// is set to None.
        /// </summary>
        protected override void initializeData()
        {
            _syncDefinition.PreDefinedGrouping = GroupingManager.PreDefinedGroupingSet.None;
            // The part reads the lists of its own type.
            _syncDefinition.ObjectTypes = new System.Collections.Generic.List<List.ListTypes> { List.ListTypes.Issues };
        }
    }
}
