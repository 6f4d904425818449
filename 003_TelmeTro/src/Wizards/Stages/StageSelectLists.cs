using System.Collections.Generic;
using DraraVan.Connectors;
using TelmeTro.Data;
using TelmeTro.SiteConnections;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// The wizard stage for choosing lists, and a view of each, on the definition's sites. It is
    /// complete once every chosen list has a view.
    /// </summary>
    public class StageSelectLists : BaseSyncDefStage
    {
        private const string StageKey = "SelectLists";
        private SPSiteConnections _lastUsedSiteConnections;
        private bool _listsRefreshRequired = true;
        /// <summary>
        /// The loaded lists of the chosen list views, keyed by list ID.
        /// </summary>
        private SortedList<string, List> _selectedLists = new SortedList<string, List>();

        /// <summary>
        /// The site connections the lists were last loaded for.
        /// </summary>
        public SPSiteConnections LastUsedSiteConnections
        {
            get { return _lastUsedSiteConnections; }
            set { _lastUsedSiteConnections = value; }
        }

        public bool ListsRefreshRequired
        {
            get { return _listsRefreshRequired; }
            set { _listsRefreshRequired = value; }
        }

        public SortedList<string, List> SelectedLists
        {
            get { return _selectedLists; }
        }

        public List<SPSiteListView> SiteListViews
        {
            get { return _syncDef.SiteListViews; }
        }

        /// <summary>
        /// Only lists of the definition's first list type are offered; with no type, any list.
        /// </summary>
        public List.ListTypes ListType
        {
            get { return _syncDef.ObjectTypes.Count > 0 ? _syncDef.ObjectTypes[0] : List.ListTypes.Unknown; }
        }

        /// <summary>
        /// Chooses the list with the given view, replacing the view chosen before for that list.
        /// </summary>
        public void SelectListView(SPSiteConnection siteConnection, List spList, View view)
        {
            _syncDef.SiteListViews.RemoveAll(delegate(SPSiteListView slv) { return slv.ListID == spList.ID; });
            SPSiteListView siteListView = new SPSiteListView(siteConnection, spList.ID, view == null ? "" : view.ID);
            siteListView.ListDisplayName = spList.DisplayName;
            siteListView.ViewDisplayName = view == null ? "" : view.DisplayName;
            _syncDef.SiteListViews.Add(siteListView);
            // A new collection, so the filter stage sees that the chosen lists changed.
            _selectedLists = new SortedList<string, List>(_selectedLists);
            _selectedLists[spList.ID] = spList;
            handleModelUpdate();
        }

        public void RemoveList(string listID)
        {
            _syncDef.SiteListViews.RemoveAll(delegate(SPSiteListView slv) { return slv.ListID == listID; });
            _selectedLists = new SortedList<string, List>(_selectedLists);
            _selectedLists.Remove(listID);
            handleModelUpdate();
        }

        /// <summary>
        /// Called once the lists are loaded, with the loaded list of each chosen list view.
        /// </summary>
        public void SetLoadedLists(SortedList<string, List> loadedLists)
        {
            _selectedLists = loadedLists;
            _listsRefreshRequired = false;
        }

        public override string SummaryText
        {
            get
            {
                SummaryTextBuilder builder = new SummaryTextBuilder();
                builder.addTextLine(Res.Summary_Lists_Header, 1);
                foreach (SPSiteListView siteListView in _syncDef.SiteListViews)
                {
                    string text = siteListView.ListDisplayName;
                    if (!Utils.IsBlank(siteListView.ViewDisplayName))
                        text += " (" + siteListView.ViewDisplayName + ")";
                    if (siteListView.SiteConnection != null)
                        text += " - " + siteListView.SiteConnection.DisplayName;
                    builder.addTextLine(text, 1, Utils.DefaultSummaryIndent);
                }
                return builder.ToString();
            }
        }

        public override bool IsValid(bool silent, bool fix)
        {
            return calculateCompleted();
        }

        protected override bool calculateCompleted()
        {
            if (_syncDef == null || _syncDef.SiteListViews.Count == 0)
                return false;
            foreach (SPSiteListView siteListView in _syncDef.SiteListViews)
            {
                if (!siteListView.IsComplete())
                    return false;
            }
            return true;
        }

        protected override void initializeStageInfo()
        {
            _stageInfo = new StageInfo(Res.Wiz_SelectLists_ShortTitle,
                                        Res.Wiz_SelectLists_LongTitle,
                                        "", StageKey);
        }
    }
}
