/*
 * Drives a wizard that picks sites, then lists, then a review, and on finish passes the category
 * values found in each chosen list to MMUtils.BuildSPGeneralCategories. finishStages first
 * rebuilds the sync definition's site connections from its list views, then starts a schema read
 * on each selected list. The schema handler either takes a Choice column's declared options or
 * starts an item read whose handler collects the values from every item. The list stage keeps the
 * site connections it was prepared with, and the site stage's update handler compares against them
 * to decide when list views must be revalidated.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan.Connectors;
using TelmeTro.Data;
using TelmeTro.Wizards.Stages;
using DraraVan;
using Columns = DraraVan.Columns;
using Elnerex.MindManager.Interop;

namespace TelmeTro.Wizards.StageManagers
{
    public class StageManagerCategoryList : BaseSyncDefStageManager
    {
        StageSelectMultipleSites    _stageSelectMultipleSites = null;
        StageSelectObjectTypes      _stageSelectObjectType    = null;
        StageSelectLists            _stageSelectLists = null;
        StageReviewAll              _stageReviewAll = null;

        StageUISelectOrCreateSites  _stageUISelectSites = null;
        StageUISelectObjectType     _stageUISelectObjectType = null;
        StageUISelectLists          _stageUISelectLists = null;
        StageUIReviewAll            _stageUIReviewAll = null;

        /// <summary>
        /// These delegates are created once in the constructor, so the same instances are attached
        /// before a read and detached in the completion handler.
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _spList_ReadCompletedCallback = null;
        private BaseConnector.DraraVanSharePointCallback _spList_ReadSchemaCompletedCallback = null;

        public StageManagerCategoryList()
        {
            _spList_ReadCompletedCallback = new BaseConnector.DraraVanSharePointCallback(spList_ReadCompleted);
            _spList_ReadSchemaCompletedCallback = new BaseConnector.DraraVanSharePointCallback(spList_ReadSchemaCompleted);
        }

        protected override void finishStages()
        {   // We know our site connections are valid, rely on them to derive our list of site connections
            deriveSiteConnections(_syncDefinition);

            List l = null;
            // Each list subscribes before ReadSchema is called, so the completion event is handled
            // even if it fires during the call.
            foreach (Object o in _stageSelectLists.SelectedLists.Values)
            {   // Cycle through all the selected lists choosing a category field
                l = (List)o;
                l.ReadSchemaCompleted += _spList_ReadSchemaCompletedCallback;

                l.ReadSchema();
            }
        }

        /// <summary>
        /// Runs once per schema read. A list whose schema has no Categories column produces
        /// nothing. A Choice column yields its declared options, and any other column type defers
        /// to an item read handled by spList_ReadCompleted.
        /// </summary>
        private void spList_ReadSchemaCompleted(Object sender)
        {    // We have our schema, load the items
            List l = sender as List;
            // Detaching here keeps a later schema read of the same list from running this handler
            // again.
            l.ReadSchemaCompleted -= _spList_ReadSchemaCompletedCallback;

            if (l.Schema.ContainsKey("Categories"))
            {
                Columns.BaseColumn bc = l.Schema["Categories"];
                if (bc is DraraVan.Columns.Choice)
                {// Choice defines choices
                    Columns.Choice choice = bc as Columns.Choice;
                    // Options are trimmed, blank ones dropped, and duplicates collapse in the set;
                    // for example " High ", "High" and " " give the single entry High.
                    HashSet<string> choices = new HashSet<string>();
                    foreach (String s in choice.Choices)
                    {
                        String trimmed = s.Trim();
                        if (!String.IsNullOrEmpty(trimmed))
                            choices.Add(trimmed);
                    }
                    IMapMarkerGroup globalMarkerGroup = MMUtils.BuildSPGeneralCategories(choices);
                    ComUtilities.Release(globalMarkerGroup);
                }
                else // Go ahead and read items to get "Category" values.
                {
                    l.ReadCompleted += _spList_ReadCompletedCallback;
                    l.Read(false);
                }
            }
        }

        /// <summary>
        /// Each item's Categories value is split on semicolons, then on commas, and every token is
        /// trimmed with empty ones dropped; for example "Red; Blue, Green ;;" gives Red, Blue and
        /// Green. Items with no Categories value are skipped, and the set keeps each distinct
        /// string once, comparing case-sensitively.
        /// </summary>
        private void spList_ReadCompleted(Object sender)
        {    // We have our list items, add icons
            List l = sender as List;
            l.ReadCompleted -= _spList_ReadCompletedCallback;

            HashSet<String> categories = new HashSet<string>();
            foreach (Item item in l.Items)
            {
                String sCategories = item.GetAttributeValue("Categories");
                if (sCategories != null)
                {
                    string[] commaMutltiTokens = sCategories.Split(';');
                    foreach (string cMuliti in commaMutltiTokens)
                    {
                        string[] commaTokens = cMuliti.Trim().Split(',');
                        foreach (string cComma in commaTokens)
                        {
                            string trimmed = cComma.Trim();
                            if (!String.IsNullOrEmpty(trimmed))
                                categories.Add(trimmed);
                        }
                    }
                }
            }

            // The call is made even for an empty set, and once per list, so a run over several
            // lists calls it several times.
            IMapMarkerGroup globalMarkerGroup = MMUtils.BuildSPGeneralCategories(categories);
            ComUtilities.Release(globalMarkerGroup);
        }

        protected override void initializeData()
        {
            _syncDefinition.PreDefinedGrouping = GroupingManager.PreDefinedGroupingSet.None;
        }

        /// <summary>
        /// Clears and refills SiteConnections with one connection per distinct key among the list
        /// views; three views over two sites give two connections, and no views give none. Subsite
        /// inclusion is turned off afterwards.
        /// </summary>
        private void deriveSiteConnections(SyncDefinition syncDef)
        {
            syncDef.SiteConnections.Clear();
            foreach (SPSiteListView siteView in syncDef.SiteListViews)
            {
                if (!syncDef.SiteConnections.ContainsSiteConnectionKey(siteView.SiteConnection.Key))
                    syncDef.SiteConnections.AddSiteConnection(siteView.SiteConnection);
            }
            syncDef.IncludeSubSites = false;
        }

        protected override void initializeStages()
        {
            // createStages must come first, because addStage receives the fields it fills.
            createStages();
            this.addStage(_stageSelectMultipleSites, _stageUISelectSites, BaseWizardStage.StageFlags.None);
            this.addStage(_stageSelectLists, _stageUISelectLists, BaseWizardStage.StageFlags.Stage0);
            this.addStage(_stageReviewAll, _stageUIReviewAll, BaseWizardStage.StageFlags.Stage0 | BaseWizardStage.StageFlags.Stage1);
        }

        /// <summary>
        /// Adds no checks of its own: it returns false exactly when the base refuses to leave the
        /// stage.
        /// </summary>
        protected override bool leaveStage(int stageIndex)
        {
            bool ok = true;
            if (!base.leaveStage(stageIndex))
                ok = false;
            return ok;
        }

        /// <summary>
        /// Only when the base accepts entry into the list selection stage are the current site
        /// connections recorded as LastUsedSiteConnections, which
        /// _stageSelectMultipleSites_DataUpdated later compares against. If the base refuses,
        /// nothing is recorded and false is returned.
        /// </summary>
        protected override bool prepareStage(int stageIndex)
        {
            bool ok = true;
            if (base.prepareStage(stageIndex))
            {
                if (stageIndex == _stageSelectLists.StageIndex)
                {   // Select Lists
                    _stageSelectLists.LastUsedSiteConnections = _syncDefinition.SiteConnections;
                }
            }
            else
                ok = false;
            return ok;
        }

        private void createStages()
        {
            _stageSelectMultipleSites = new StageSelectMultipleSites();
            _stageSelectMultipleSites.DataUpdated += new TelmeTro.Wizards.Stages.BaseWizardStage.DataUpdatedEventHandler(_stageSelectMultipleSites_DataUpdated);
            _stageSelectMultipleSites.IncludeInSummary = false;
            _stageUISelectSites = new StageUISelectOrCreateSites(_stageSelectMultipleSites);

            _stageSelectObjectType = new StageSelectObjectTypes();
            _stageSelectObjectType.DataUpdated += new BaseWizardStage.DataUpdatedEventHandler(_stageSelectObjectType_DataUpdated);
            _stageSelectObjectType.AllowMultiSelect = false;
            _stageUISelectObjectType = new StageUISelectObjectType(_stageSelectObjectType);

            _stageSelectLists = new StageSelectLists();
            _stageUISelectLists = new StageUISelectLists(_stageSelectLists);

            _stageReviewAll = new StageReviewAll();
            _stageUIReviewAll = new StageUIReviewAll(_stageReviewAll);
        }

        /// <summary>
        /// Clean up Site Lists when changing the object type to Category List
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
