/*
 * Builds a three-stage wizard of site selection, a filter shown through an images filter UI, and a
 * review, and fixes the sync definition to the Images list type. createStages pairs each stage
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
    public class StageManagerImages : BaseSyncDefStageManager
    {
        StageSelectMultipleSites _stageSelectMultipleSites = null;
        StageDefineFilter _stageDefineFilter = null;
        StageReviewAll _stageReviewAll = null;

        StageUISelectOrCreateSites _stageUISelectSites = null;
        StageUIImagesFilter _stageUIDefineFilter = null;
        StageUIReviewAll _stageUIReviewAll = null;

        private SimpleTextBuilder summaryBuilder = new SimpleTextBuilder();
        public StageManagerImages()
        {
        }

        private void createStages()
        {
            _stageSelectMultipleSites = new StageSelectMultipleSites();
            _stageUISelectSites = new StageUISelectOrCreateSites(_stageSelectMultipleSites);

            _stageDefineFilter = new StageDefineFilter();
            _stageUIDefineFilter = new StageUIImagesFilter(_stageDefineFilter);

            _stageReviewAll = new StageReviewAll();
            _stageUIReviewAll = new StageUIReviewAll(_stageReviewAll);
        }

        protected override void initializeStages()
        {
            // createStages must come first, because addStage receives the fields it fills.
            createStages();
            this.addStage(_stageSelectMultipleSites, _stageUISelectSites, BaseWizardStage.StageFlags.None);
            this.addStage(_stageDefineFilter, _stageUIDefineFilter, BaseWizardStage.StageFlags.Stage0);
            this.addStage(_stageReviewAll, _stageUIReviewAll, BaseWizardStage.StageFlags.Stage0);
        }

        /// <summary>
        /// ObjectTypes is replaced with a new one-entry list, so any object types held before are
        /// discarded, and predefined grouping is set to None.
        /// </summary>
        protected override void initializeData()
        {
            _syncDefinition.PreDefinedGrouping = GroupingManager.PreDefinedGroupingSet.None;
            // The part reads the lists of its own type.
            _syncDefinition.ObjectTypes = new System.Collections.Generic.List<List.ListTypes> { List.ListTypes.Images };
        }
    }
}
