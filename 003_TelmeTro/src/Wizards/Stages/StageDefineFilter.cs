/*
 * A wizard stage that holds the filter choices for a sync definition and works out whether the
 * stage is complete. Property setters push changes back through handleModelUpdate or
 * CheckCompleted. Changing the object type also clears the definition's query. When the definition
 * changes, syncDefinitionUpdated pulls its first object type and its query back into the stage.
 * When FilterRequired is false the stage counts as complete; otherwise it waits for FilterDefined.
 */
namespace TelmeTro.Wizards.Stages
{
	using System.Collections;
	using System.Collections.Generic;
	using DraraVan;
	using DraraVan.Connectors;
	using TelmeTro.Data;
	using TelmeTro.Properties;
	using TelmeTro.Wizards.StageManagers;

	public class StageDefineFilter : BaseSyncDefStage
	{
		#region Fields (7) 

		private const string StageKey = "DefineFilter";
		private bool _isAFilterRequired;
		private Query _spQuery;

		private List.ListTypes _filterType;
		/// <summary>
		/// Starts as an empty list, and the setter below can replace it with any list, including
		/// null.
		/// </summary>
		private List<string> _userSiteURls = new List<string>();
		private bool _filterDefined;
		/// <summary>
		/// The setter compares references, so assigning the same list instance again raises no
		/// model update.
		/// </summary>
		private SortedList<string, List> _spLists;
		#endregion Fields 

		#region Constructors (1) 

		public StageDefineFilter()
		{ }

		#endregion Constructors 

		#region Properties (6) 

		public bool FilterRequired
		{
			get { return _isAFilterRequired; }
			set { _isAFilterRequired = value; }
		}
		public bool FilterDefined
		{
			get { return _filterDefined; }
			set 
			{
				// Completion is only rechecked on a real change; setting true twice runs
				// CheckCompleted once.
				bool needUpdate = _filterDefined != value;
				_filterDefined = value;
				if (needUpdate)
				{
					CheckCompleted();
				}
			}
		}
		public List.ListTypes FilterObjectType
		{
			get { return _filterType; }
			set
			{
				if (_filterType != value)
				{
					_filterType = value;
					// A new object type drops the stored query, since a query built for the old
					// type is cleared before listeners hear of the change.
					_syncDef.SetQuery(null);
					handleModelUpdate();
				}
			}
		}
		public SortedList<string, List> SPLists
		{
			get { return _spLists; }
			set 
			{
				if (_spLists != value)
				{
					_spLists = value;
					handleModelUpdate();
				}
			}
		}
		public Query SPQuery
		{
		    // Reads come from the sync definition, while writes are kept in _spQuery and raise a
		    // model update.
		    get { return _syncDef.GetQuery(); }
		    set
			{
				_spQuery = value;
				handleModelUpdate();
			}
		}
		public List<string> UserSiteUrls
		{
			get { return _userSiteURls; }
			set { _userSiteURls = value; }
		}
		#endregion Properties 

		#region Methods (4) 

		// Public Methods (1) 

        public override string SummaryText
        {
            get
            {
                // Rebuilt from the definition's query on every read; the search flag is true only
                // for SharePointSearch definitions.
                _summaryText = SPUtils.GetFilterSummary(_syncDef.GetQuery(), _syncDef.SyncDefType == SyncDefinitionType.SharePointSearch);
                return _summaryText;
            }
        }

		// Protected Methods (3) 

		protected override void syncDefinitionUpdated()
		{
			// Copies the definition's query and type into this stage, which also triggers a model update.
			if (_syncDef.ObjectTypes.Count > 0) _filterType = _syncDef.ObjectTypes[0];
			// If ObjectTypes was empty, _filterType keeps its previous value; with several types
			// only the first is used.
			SPQuery = _syncDef.GetQuery();
		}
		protected override bool calculateCompleted()
		{
			bool completed = false;
			// Required filter: complete only once FilterDefined is true. No filter required:
			// always complete.
			if (_isAFilterRequired)
			{
				return _filterDefined; 
			}
			else
			{
				completed = true;
			}
			return completed;
		}
		protected override void initializeStageInfo()
		{
			_stageInfo = new StageInfo(
				Res.Wiz_DefineFilter_ShortTitle, 
				Res.Wiz_DefineFilter_ShortTitle, 
				"", StageKey);
		}
		#endregion Methods 
	}
}
