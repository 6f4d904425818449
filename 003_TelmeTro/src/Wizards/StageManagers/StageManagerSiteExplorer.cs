/*
 * Runs a three-stage wizard for exploring sites: pick sites, pick one or more object types, then
 * review. Each stage model is created with the UI that wraps it, and they are registered in that
 * order. initializeData sets the sync definition to include sub-sites and to use the
 * ServerSiteTypeList predefined grouping.
 */
using DraraVan.Connectors;
using TelmeTro.Wizards.Stages;

namespace TelmeTro.Wizards.StageManagers
{
    public class StageManagerSiteExplorer : BaseSyncDefStageManager
    {
        private StageSelectObjectTypes _stageSelectObjectTypes;
        private StageSelectMultipleSites _stageSelectMultipleSites;
        private StageReviewAll _stageReviewAll;

        private StageUISelectOrCreateSites _stageUISelectSites;
        private StageUISelectObjectTypes _stageUISelectObjectTypes;
        private StageUIReviewAll _stageUIReviewAll;

        private SimpleTextBuilder summaryBuilder = new SimpleTextBuilder();
        public StageManagerSiteExplorer() { }

        private void createStages()
        {
            _stageSelectMultipleSites = new StageSelectMultipleSites();
            _stageUISelectSites = new StageUISelectOrCreateSites(_stageSelectMultipleSites);

            _stageSelectObjectTypes = new StageSelectObjectTypes();
            _stageUISelectObjectTypes = new StageUISelectObjectTypes(_stageSelectObjectTypes);

            _stageReviewAll = new StageReviewAll();
            _stageUIReviewAll = new StageUIReviewAll(_stageReviewAll);
        }

        protected override void initializeStages()
        {
            createStages();

            addStage(_stageSelectMultipleSites, _stageUISelectSites, BaseWizardStage.StageFlags.None);
            // The object-type stage carries Stage0 (value 1) and the review stage carries Stage0 |
            // Stage1 (value 3).
            addStage(_stageSelectObjectTypes, _stageUISelectObjectTypes, BaseWizardStage.StageFlags.Stage0);
            addStage(_stageReviewAll, _stageUIReviewAll, BaseWizardStage.StageFlags.Stage0 | BaseWizardStage.StageFlags.Stage1);
        }

        protected override void initializeData()
        {
            // Unlike the general-list wizard, sub-sites are included.
            _syncDefinition.IncludeSubSites = true;
            _syncDefinition.PreDefinedGrouping = GroupingManager.PreDefinedGroupingSet.ServerSiteTypeList;

        }
        
    }
}
