/*
 * A two-stage resources wizard: site selection, then a review of everything. initializeStages
 * creates both stages and registers them, and review is enabled only once site selection is
 * completed. initializeData resets the definition's predefined grouping, so SyncDef must be
 * assigned before Initialize. leaveStage and prepareStage defer entirely to the base checks.
 */
using System.Windows.Forms;
using TelmeTro.Data;
using TelmeTro.Wizards.Stages;
namespace TelmeTro.Wizards.StageManagers
{
	public class StageManagerResources : BaseSyncDefStageManager
	{
		private StageSelectMultipleSites _stageSelectMultipleSites;
		private StageReviewAll _stageReviewAll;
		private StageUISelectOrCreateSites _stageUISelectSites;
		private StageUIReviewAll _stageUIReviewAll;
        public StageManagerResources()
            : base()
		{ }
        protected override void finishStages()
        {
        }
		protected override void initializeData()
		{
			_syncDefinition.PreDefinedGrouping = GroupingManager.PreDefinedGroupingSet.None;
		}

        /// <summary>
        /// Rebuilds SiteConnections from the list views, keeping the first connection for each key.
        /// Three list views sharing two keys leave two connections.
        /// </summary>
        private void deriveSiteConnections(SyncDefinition syncDef)
        {
            // just clear them
            syncDef.SiteConnections.Clear();
            // now loop through our list views, and find all of the distinct site connections
            foreach (SPSiteListView spSLV in syncDef.SiteListViews)
                if (!syncDef.SiteConnections.ContainsSiteConnectionKey(spSLV.SiteConnection.Key))
                    syncDef.SiteConnections.AddSiteConnection(spSLV.SiteConnection);
            syncDef.IncludeSubSites = false;
        }
		protected override void initializeStages()
		{
			// The stage fields stay null until created here, so this must come before addStage.
			createStages();
            // Site selection has no prerequisite. The review stage is enabled once site selection
            // (Stage0) is completed.
            addStage(_stageSelectMultipleSites, _stageUISelectSites, BaseWizardStage.StageFlags.None);
            addStage(_stageReviewAll, _stageUIReviewAll, BaseWizardStage.StageFlags.Stage0);
		}
		protected override bool leaveStage(int stageIndex)
		{
			bool proceed = true;
			if (!base.leaveStage(stageIndex))
				proceed = false;
			return proceed;
		}
		protected override bool prepareStage(int stageIndex)
		{
			bool proceed = true;
			if (!base.prepareStage(stageIndex))
				proceed = false;
			return proceed;
		}
		private void createStages()
		{
            _stageSelectMultipleSites = new StageSelectMultipleSites();
            _stageSelectMultipleSites.DataUpdated += new BaseWizardStage.DataUpdatedEventHandler(_stageSelectMultipleSites_DataUpdated);
            // Only site selection is marked for the summary; the review stage is not marked here.
            _stageSelectMultipleSites.IncludeInSummary = true;
            _stageUISelectSites = new StageUISelectOrCreateSites(_stageSelectMultipleSites);
            _stageReviewAll = new StageReviewAll();
            _stageUIReviewAll = new StageUIReviewAll(_stageReviewAll);
		}
        void _stageSelectObjectType_DataUpdated(object Sender)
        {
            _syncDefinition.SiteListViews.Clear();
        }
        void _stageSelectMultipleSites_DataUpdated(object Sender)
        {
        }
	}
}
