/*
 * Stage manager for wizards whose stages all edit one shared SyncDefinition. During Initialize
 * each stage is given SyncDef and rechecks its completion, so SyncDef must be set first. On finish
 * the wizard summary is stored on the definition before Finished is raised.
 */
using TelmeTro.Data;
using TelmeTro.Wizards.Stages;
namespace TelmeTro.Wizards.StageManagers
{
	public class BaseSyncDefStageManager : BaseStageManager
	{
		protected SyncDefinition _syncDefinition;
		public BaseSyncDefStageManager()
			: base()
		{ }
		public SyncDefinition SyncDef
		{
			get
			{
				return _syncDefinition;
			}
			set
			{
				_syncDefinition = value;
			}
		}
		protected override void loadStageData()
		{
			// Every registered stage must be a BaseSyncDefStage; any other type gives null from
			// the cast and the call throws.
			foreach (BaseWizardStage stage in _wizardStageModels)
			{
				(stage as BaseSyncDefStage).SyncDefinition = _syncDefinition;
				(stage as BaseSyncDefStage).CheckCompleted();
			}
			base.loadStageData();
		}
		protected override bool finishWizard()
		{
			if (leaveStage(_currentStageIndex))
			{
				finishStages();
                // now save our summary of the Sync Definition configuration
                _syncDefinition.Summary = getWizardSummary();
				fireFinished();
			}
			return true;
		}
        private void addStage(BaseSyncDefStage stage, BaseSyncDefStageUI stageUI, BaseWizardStage.StageFlags stageEnabledMask)
		{
            base.addStage(stage, stageUI, stageEnabledMask);
		}
	}
	
}
