/*
 * Runs a five-stage wizard for general lists: sites, a single object type, lists, a multi-type
 * filter and a review. Choices flow forward as the user leaves stages, with the chosen object type
 * and the selected lists copied into the filter stage. Handlers on the site and object-type stages
 * discard or revalidate list selections when an earlier choice changes. The list stage remembers
 * which site connections it was prepared with, so a later site change can be detected. On finish,
 * the site connections are rebuilt from the chosen list views.
 */
using DraraVan.Connectors;
using TelmeTro.Wizards.Stages;
using TelmeTro.Data;

namespace TelmeTro.Wizards.StageManagers
{
    public class StageManagerGeneralList : BaseSyncDefStageManager
    {
        private StageSelectMultipleSites _stageSelectMultipleSites;
        private StageSelectObjectTypes _stageSelectObjectType;
        private StageSelectLists _stageSelectLists;
        private StageDefineFilter _stageDefineFilter;        
        private StageReviewAll _stageReviewAll;

        private StageUISelectOrCreateSites _stageUISelectSites;
        private StageUISelectObjectType _stageUISelectObjectType;
        private StageUISelectLists _stageUISelectLists;
        private StageUIMultiTypeFilter _stageUIDefineFilter;        
        private StageUIReviewAll _stageUIReviewAll;

        public StageManagerGeneralList() { }

        protected override void finishStages()
        {
            deriveSiteConnections(_syncDefinition);
        }

        protected override void initializeData()
        {            
            _syncDefinition.PreDefinedGrouping = GroupingManager.PreDefinedGroupingSet.None;            
        }       

        /// <summary>
        /// Rebuilds the connection set from scratch so it holds one entry per distinct connection
        /// key among the list views; for example, three list views spread over two sites give two
        /// connections.
        /// </summary>
        private void deriveSiteConnections(SyncDefinition syncDef)
        {            
            syncDef.SiteConnections.Clear();
            foreach (SPSiteListView siteListView in syncDef.SiteListViews)
            {
                if (!syncDef.SiteConnections.ContainsSiteConnectionKey(siteListView.SiteConnection.Key))
                    syncDef.SiteConnections.AddSiteConnection(siteListView.SiteConnection);
            }

            syncDef.IncludeSubSites = false;
        }

        protected override void initializeStages()
        {
            createStages();

            addStage(_stageSelectMultipleSites, _stageUISelectSites, BaseWizardStage.StageFlags.None);
            addStage(_stageSelectObjectType, _stageUISelectObjectType, BaseWizardStage.StageFlags.Stage0);
            addStage(_stageSelectLists, _stageUISelectLists, BaseWizardStage.StageFlags.Stage0 | BaseWizardStage.StageFlags.Stage1);
            addStage(_stageDefineFilter, _stageUIDefineFilter, BaseWizardStage.StageFlags.Stage0 | BaseWizardStage.StageFlags.Stage1 | BaseWizardStage.StageFlags.Stage2);
            addStage(_stageReviewAll, _stageUIReviewAll, BaseWizardStage.StageFlags.Stage0 | BaseWizardStage.StageFlags.Stage1 | BaseWizardStage.StageFlags.Stage2);

            // Initializes the filter UI eagerly, before it is ever shown.
            _stageUIDefineFilter.InitializeUI();
        }

        protected override bool leaveStage(int stageIndex)
        {
            bool leaveStageOkay = true;
            // Extra copying happens only when the base accepts leaving the stage; otherwise the
            // method returns false and nothing is copied.
            if (base.leaveStage(stageIndex))
            {
                if (stageIndex == _stageSelectObjectType.StageIndex)
                {
                    // Object types are single-select here, so the first entry is the chosen type;
                    // it is cast to the connector list type the filter stage expects.
                    _stageDefineFilter.FilterObjectType = (DraraVan.Connectors.List.ListTypes)_syncDefinition.ObjectTypes[0];
                }


                if (stageIndex == _stageSelectLists.StageIndex)
                {
                    _stageDefineFilter.SPLists = _stageSelectLists.SelectedLists;
                }
            }
            else
            {
                leaveStageOkay = false;
            }

            return leaveStageOkay;
        }


        protected override bool prepareStage(int stageIndex)
        {
            bool prepareStageOkay = true;
            if (base.prepareStage(stageIndex))
            {
                if (stageIndex == _stageSelectLists.StageIndex)
                {
                    // Records the connections the lists are about to be loaded for; the site-stage
                    // handler compares against this to spot a later site change.
                    _stageSelectLists.LastUsedSiteConnections = _syncDefinition.SiteConnections;
                }
            }
            else
            {
                prepareStageOkay = false;
            }

            return prepareStageOkay;
        }

        private void createStages()
        {
            _stageSelectMultipleSites = new StageSelectMultipleSites();
            _stageSelectMultipleSites.DataUpdated += new BaseWizardStage.DataUpdatedEventHandler(_stageSelectMultipleSites_DataUpdated);
            _stageSelectMultipleSites.IncludeInSummary = false;
            _stageUISelectSites = new StageUISelectOrCreateSites(_stageSelectMultipleSites);

            _stageSelectObjectType = new StageSelectObjectTypes();
            _stageSelectObjectType.DataUpdated += new BaseWizardStage.DataUpdatedEventHandler(_stageSelectObjectType_DataUpdated);
            _stageSelectObjectType.AllowMultiSelect = false;
            _stageUISelectObjectType = new StageUISelectObjectType(_stageSelectObjectType);

            _stageSelectLists = new StageSelectLists();
            _stageUISelectLists = new StageUISelectLists(_stageSelectLists);
            
            _stageDefineFilter = new StageDefineFilter();            
            _stageUIDefineFilter = new StageUIMultiTypeFilter(_stageDefineFilter);

            _stageReviewAll = new StageReviewAll();
            _stageUIReviewAll = new StageUIReviewAll(_stageReviewAll);
        }

        /// <summary>
        /// A new object type invalidates every chosen list view, so they are all cleared and the
        /// list stage recomputes whether it is complete, which raises StatusChanged if that flips.
        /// </summary>
        void _stageSelectObjectType_DataUpdated(object Sender)
        {
            _syncDefinition.SiteListViews.Clear();

            _stageSelectLists.CheckCompleted();            
        }

        void _stageSelectMultipleSites_DataUpdated(object Sender)
        {
            // if the selected site has been changed, remove the relevant SPListViews      
            if ((_stageSelectLists.LastUsedSiteConnections != null) &&
                (_syncDefinition.SiteConnections != null) &&
                (!_stageSelectLists.LastUsedSiteConnections.UrlsMatch(_syncDefinition.SiteConnections)))
            {
                // Reached only when both connection sets exist and their URLs differ; list views
                // that no longer fit the new sites are dropped, the list stage is told to reload
                // its lists, and its completion is rechecked.
                _syncDefinition.ValidateSiteListViews();
                _stageSelectLists.ListsRefreshRequired = true;
                _stageSelectLists.CheckCompleted();
            }
        }
    }
}
