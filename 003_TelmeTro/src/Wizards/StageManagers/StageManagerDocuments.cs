/*
 * Sets up a three-stage wizard for document lists: pick sites, define a document filter, then
 * review everything. initializeStages builds each stage model and the UI that wraps it, then
 * registers them in that order. initializeData sets the sync definition to the Documents list type
 * with no predefined grouping, so there is no object-type stage to choose from.
 */
using DraraVan.Connectors;
using TelmeTro.Wizards.Stages;

namespace TelmeTro.Wizards.StageManagers
{
    public class StageManagerDocuments : BaseSyncDefStageManager
    {
        private StageSelectMultipleSites _stageSelectMultipleSites;
        private StageDefineFilter _stageDefineFilter;
        private StageReviewAll _stageReviewAll;

        private StageUISelectOrCreateSites _stageUISelectSites;
        private StageUIDocFilter _stageUIDefineDocFilter;
        private StageUIReviewAll _stageUIReviewAll;

        private SimpleTextBuilder summaryBuilder = new SimpleTextBuilder();

        public StageManagerDocuments() { }    

        /// <summary>
        /// Each UI is constructed around its own model instance, so createStages must run before
        /// any addStage call reads these fields.
        /// </summary>
        private void createStages()
        {
            _stageSelectMultipleSites = new StageSelectMultipleSites();
            _stageUISelectSites = new StageUISelectOrCreateSites(_stageSelectMultipleSites);

            _stageDefineFilter = new StageDefineFilter();
            _stageUIDefineDocFilter = new StageUIDocFilter(_stageDefineFilter);

            _stageReviewAll = new StageReviewAll();
            _stageUIReviewAll = new StageUIReviewAll(_stageReviewAll);
        }

        protected override void initializeStages()
        {
            createStages();
 
            addStage(_stageSelectMultipleSites, _stageUISelectSites, BaseWizardStage.StageFlags.None);
            // Flag values combine bits: Stage0 | Stage1 is 1 + 2 = 3.
            addStage(_stageDefineFilter, _stageUIDefineDocFilter, BaseWizardStage.StageFlags.Stage0 | BaseWizardStage.StageFlags.Stage1);
            addStage(_stageReviewAll, _stageUIReviewAll, BaseWizardStage.StageFlags.Stage0 | BaseWizardStage.StageFlags.Stage1);
        }

        protected override void initializeData()
        {                        
            _syncDefinition.PreDefinedGrouping = GroupingManager.PreDefinedGroupingSet.None;
            // The part reads the lists of its own type.
            _syncDefinition.ObjectTypes = new System.Collections.Generic.List<List.ListTypes> { List.ListTypes.Documents };
        }       

    }
}
