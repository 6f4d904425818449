using TelmeTro.Data;
using TelmeTro.Wizards.StageManagers;

namespace TelmeTro.Wizards
{
	/// <summary>
	/// The wizard over a sync definition: the stage manager is chosen by the definition's type, and
	/// the stages edit the definition in place.
	/// </summary>
	public class WizardSyncDef : BaseWizard
	{
		private SyncDefinition _mapPartDefinition;
		private SyncDefinitionType _syncDefType = SyncDefinitionType.None;

		public WizardSyncDef()
			: base()
		{ }

		public SyncDefinition MapPartDefinition
		{
			get { return _mapPartDefinition; }
			set { _mapPartDefinition = value; }
		}

		public SyncDefinitionType SyncDefType
		{
			get { return _syncDefType; }
			set { _syncDefType = value; }
		}

		/// <summary>
		/// With no definition a new one of the given type is edited. A starting stage of -1 opens
		/// the last stage.
		/// </summary>
		public void Initialize(SyncDefinitionType syncDefType, SyncDefinition syncDef, int startingStage)
		{
			_syncDefType = syncDefType;
			if (syncDef == null)
				syncDef = new SyncDefinition(syncDefType);
			else if (syncDef.SyncDefType == SyncDefinitionType.None)
				syncDef.SyncDefType = syncDefType;
			_mapPartDefinition = syncDef;

			BaseSyncDefStageManager stageManager = createStageManager(syncDefType);
			stageManager.SyncDef = syncDef;
			initialize(stageManager, startingStage);
		}

		private static BaseSyncDefStageManager createStageManager(SyncDefinitionType syncDefType)
		{
			switch (syncDefType)
			{
				case SyncDefinitionType.SharePointCustomList: return new StageManagerCustomList();
				case SyncDefinitionType.SharePointDocuments: return new StageManagerDocuments();
				case SyncDefinitionType.Issues: return new StageManagerIssues();
				case SyncDefinitionType.MyCalendar: return new StageManagerMyCalendar();
				case SyncDefinitionType.SharePointSearch: return new StageManagerSearch();
				case SyncDefinitionType.SiteExplorer: return new StageManagerSiteExplorer();
				case SyncDefinitionType.Images: return new StageManagerImages();
				case SyncDefinitionType.Dashboard: return new StageManagerDashboard();
				case SyncDefinitionType.ImportResources: return new StageManagerResources();
				case SyncDefinitionType.ImportCategories: return new StageManagerCategoryList();
				default: return new StageManagerGeneralList();
			}
		}
	}
}
