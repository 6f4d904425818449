/*
 * Drives a wizard that picks sites, then lists, then a filter over those lists, then a review.
 * Leaving the list stage hands the selected lists to the filter stage. Entering the filter stage
 * without those lists sends the user back to list selection, with an automatic return to the
 * filter. The list stage remembers the site connections it was prepared with so that a later site
 * change can trigger revalidation, and finishing rebuilds site connections from the chosen list
 * views.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan.Connectors;
using TelmeTro.Data;
using TelmeTro.Wizards.Stages;
using DraraVan;

namespace TelmeTro.Wizards.StageManagers
{
    public class StageManagerCustomList : BaseSyncDefStageManager
    {
        StageSelectMultipleSites    _stageSelectMultipleSites = null;
        StageSelectObjectTypes      _stageSelectObjectType    = null;
        StageSelectLists              _stageSelectLists = null;
        StageDefineFilter           _stageDefineFilter = null;
        StageReviewAll              _stageReviewAll = null;

        StageUISelectOrCreateSites  _stageUISelectSites = null;
        StageUISelectObjectType     _stageUISelectObjectType = null;
        StageUISelectLists            _stageUISelectLists = null;
        StageUICustomListFilter     _stageUIDefineFilter = null;
        StageUIReviewAll            _stageUIReviewAll = null;

        public StageManagerCustomList()
        {
        }

        /// <summary>
        /// Only site connections are rebuilt on finish; IncludeSubSites keeps whatever value it
        /// had.
        /// </summary>
        protected override void finishStages()
        {   // We know our site connections are valid, rely on them to derive our list of site connections
            deriveSiteConnections(_syncDefinition);
        }

        protected override void initializeData()
        {
            _syncDefinition.PreDefinedGrouping = GroupingManager.PreDefinedGroupingSet.None;
        }

        /// <summary>
        /// Clears and refills SiteConnections with one connection per distinct key among the list
        /// views; several views over the same site add that site once.
        /// </summary>
        private void deriveSiteConnections(SyncDefinition syncDef)
        {
            syncDef.SiteConnections.Clear();
            foreach (SPSiteListView siteView in syncDef.SiteListViews)
            {
                if (!syncDef.SiteConnections.ContainsSiteConnectionKey(siteView.SiteConnection.Key))
                    syncDef.SiteConnections.AddSiteConnection(siteView.SiteConnection);
            }
        }

        protected override void initializeStages()
        {
            // createStages must run first, because addStage receives the fields it fills.
            createStages();
            this.addStage(_stageSelectMultipleSites,    _stageUISelectSites,    BaseWizardStage.StageFlags.None);
            this.addStage(_stageSelectLists,              _stageUISelectLists,      BaseWizardStage.StageFlags.Stage0);
            this.addStage(_stageDefineFilter,           _stageUIDefineFilter,   BaseWizardStage.StageFlags.Stage0 | BaseWizardStage.StageFlags.Stage1);
            this.addStage(_stageReviewAll,              _stageUIReviewAll,      BaseWizardStage.StageFlags.Stage0 | BaseWizardStage.StageFlags.Stage1);
        }

        /// <summary>
        /// When the base allows leaving the list selection stage, its selected lists become the
        /// filter stage's SPLists, the dictionary that haveListsBeenLoaded later checks.
        /// </summary>
        protected override bool leaveStage(int stageIndex)
        {
            bool ok = true;
            if (base.leaveStage(stageIndex))
            {   
                if (stageIndex == _stageSelectLists.StageIndex)
                {
                    _stageDefineFilter.SPLists = _stageSelectLists.SelectedLists;
                }
            }
            else
                ok = false;
            return ok;
        }

        /// <summary>
        /// Entering the list stage records the current site connections for later comparison. If
        /// the filter stage is entered before every list view's list is in SPLists, AutoNextStage
        /// is set to the filter stage, the wizard jumps to list selection and false is returned, so
        /// the filter page is not shown until the lists have been handed over.
        /// </summary>
        protected override bool prepareStage(int stageIndex)
        {
            bool ok = true;
            if (base.prepareStage(stageIndex))
            {   
                if (stageIndex == _stageSelectLists.StageIndex)
                {// Select Lists
                    _stageSelectLists.LastUsedSiteConnections = _syncDefinition.SiteConnections;
                }

                if ((stageIndex == _stageDefineFilter.StageIndex) && (!haveListsBeenLoaded()))
                {// After selecting lists,
                    //add lists
                    _stageSelectLists.AutoNextStage = _stageDefineFilter.StageIndex;
                    this.GotoStage(_stageSelectLists.StageIndex);
                    return false;
                }
            }
            else
                ok = false;
            return ok;
        }

        /// <summary>
        /// True only when SPLists exists and holds a key for every list view's ListID; for example
        /// views for lists A and B against SPLists holding only A give false. With SPLists set and
        /// no list views, the loop does not run and the result is true.
        /// </summary>
        private bool haveListsBeenLoaded()
        {
            bool ok = true;
            if (_stageDefineFilter.SPLists == null)
                ok = false;
            else
            {
                foreach (SPSiteListView siteListView in _syncDefinition.SiteListViews)
                {
                    if (!_stageDefineFilter.SPLists.ContainsKey(siteListView.ListID))
                    {
                        ok = false;
                        break;
                    }
                }
            }
            return ok;
        }

        private void createStages()
        {
            _stageSelectMultipleSites         = new StageSelectMultipleSites();
            // Site changes are watched so that list views can be revalidated, and the site stage
            // is kept out of the summary.
            _stageSelectMultipleSites.DataUpdated += new BaseWizardStage.DataUpdatedEventHandler(_stageSelectMultipleSites_DataUpdated);
            _stageSelectMultipleSites.IncludeInSummary = false;
            _stageUISelectSites             = new StageUISelectOrCreateSites(_stageSelectMultipleSites);

            _stageSelectObjectType = new StageSelectObjectTypes();
            _stageSelectObjectType.DataUpdated += new BaseWizardStage.DataUpdatedEventHandler(_stageSelectObjectType_DataUpdated);
            _stageSelectObjectType.AllowMultiSelect = false;
            _stageUISelectObjectType = new StageUISelectObjectType(_stageSelectObjectType);

            _stageSelectLists = new StageSelectLists();
            _stageUISelectLists = new StageUISelectLists(_stageSelectLists);

            _stageDefineFilter = new StageDefineFilter();
            _stageUIDefineFilter = new StageUICustomListFilter(_stageDefineFilter);

            _stageReviewAll = new StageReviewAll();
            _stageUIReviewAll = new StageUIReviewAll(_stageReviewAll);
        }

        /// <summary>
        /// Clean up Site Lists when changing the object type to Custom List
        /// </summary>
        /// <param name="Sender"></param>
        private void _stageSelectObjectType_DataUpdated(object Sender)
        {   // A Different object is selected, remove any site lists (we can no longer support them)
            _syncDefinition.SiteListViews.Clear();
            _stageSelectLists.CheckCompleted();
        }

        /// <summary>
        /// Update site lists when we change sites
        /// </summary>
        /// <param name="Sender"></param>
        private void _stageSelectMultipleSites_DataUpdated(object Sender)
        {
            if ((_stageSelectLists.LastUsedSiteConnections != null) &&
                (_syncDefinition.SiteConnections != null) &&
                (!_stageSelectLists.LastUsedSiteConnections.UrlsMatch(_syncDefinition.SiteConnections)))
            {
                _syncDefinition.ValidateSiteListViews();
                _stageSelectLists.ListsRefreshRequired = true;
                _stageSelectLists.CheckCompleted();
            }
        }
    }
}
