/*
 * A wizard page that shows, for each site connection of the sync definition, that site's lists of
 * the model's list type as checkable rows, plus a view picker for the selected row. Lists load
 * asynchronously, with one retriever per site tracked in _listsRetrievers. Each retriever that
 * finishes adds its site's rows, and when the dictionary is empty listsLoaded reconciles the
 * model's chosen lists against what was read. Checking a row chooses a view for that list in the
 * model (the default view, or none until the views are read); unchecking removes the list.
 * _ignoreChecks keeps changes made by code from being written back to the model.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan.Connectors;
using TelmeTro.Commands;
using TelmeTro.ErrorsAndReporting;
using TelmeTro.SiteConnections;
using View = DraraVan.Connectors.View;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Lists stage: the lists of the definition's type on every chosen site, to check, and the
    /// view to read for the selected list. Lists come from SharePoint through SPListsRetriever,
    /// views through SPViewsRetriever.
    /// </summary>
    public partial class StageUISelectLists : BaseSyncDefStageUI
    {
        /// <summary>
        /// What a row of the list control stands for.
        /// </summary>
        private class ListEntry
        {
            public SPSiteConnection SiteConnection;
            public List SPList;
        }

        /// <summary>
        /// Same object as the stage model given to the base class, typed so its list-specific
        /// members can be called.
        /// </summary>
        private StageSelectLists _model;
        /// <summary>
        /// The running list retrievers, each with the connection and site it reads.
        /// </summary>
        private Dictionary<SPListsRetriever, KeyValuePair<SPSiteConnection, Site>> _listsRetrievers = new Dictionary<SPListsRetriever, KeyValuePair<SPSiteConnection, Site>>();
        /// <summary>
        /// View reads still running; the handler removes each one as it finishes, and dispose stops
        /// the rest.
        /// </summary>
        private List<SPViewsRetriever> _viewsRetrievers = new List<SPViewsRetriever>();
        /// <summary>
        /// The connections object the rows were loaded for. prepareStageUI compares it by
        /// reference, so a new SPSiteConnections instance causes a reload even when it holds the
        /// same URLs.
        /// </summary>
        private SPSiteConnections _loadedSiteConnections;
        /// <summary>
        /// URLs of sites whose lists were read successfully; listsLoaded uses them to tell a list
        /// that is gone from a site that simply could not be read.
        /// </summary>
        private HashSet<string> _loadedSiteUrls = new HashSet<string>();
        private List.ListTypes _loadedListType;
        /// <summary>
        /// While true, check and view-selection events are caused by code, and the handlers leave
        /// the model untouched.
        /// </summary>
        private bool _ignoreChecks = false;

        public StageUISelectLists(StageSelectLists stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            _model = stageModel;
            loadResources();
        }

        private void loadResources()
        {
            lblListPrompt.Text = Res.SPListViewBrowser_Prompt;
            lblViewPrompt.Text = Res.SPListViewBrowser_ChooseView;
            colList.Text = Res.Wiz_SelectLists_ShortTitle;
            colSite.Text = Res.SiteConnections_HeaderName;
        }

        /// <summary>
        /// The lists are read again when the sites or the list type changed since they were read.
        /// </summary>
        protected override bool prepareStageUI()
        {
            SPSiteConnections siteConnections = _model.SyncDefinition.SiteConnections;
            // Any one of the three conditions triggers a full reload: the model asks for one, the
            // connections object was replaced, or the list type differs from the one loaded.
            if (_model.ListsRefreshRequired || _loadedSiteConnections != siteConnections || _loadedListType != _model.ListType)
                loadLists(siteConnections);
            return base.prepareStageUI();
        }

        protected override void modelToUI()
        {
            // Setting Checked fires ItemChecked for each row; without the flag every row would be
            // written back to the model as though the user had changed it.
            _ignoreChecks = true;
            try
            {
                foreach (ListViewItem item in lstLists.Items)
                    item.Checked = isChosen((item.Tag as ListEntry).SPList.ID);
            }
            finally
            {
                _ignoreChecks = false;
            }
            showViews();
        }

        private void loadLists(SPSiteConnections siteConnections)
        {
            // Stops and forgets the retrievers of an earlier load, so their late results are
            // ignored by the handler's dictionary check.
            dispose();
            lstLists.Items.Clear();
            cboViews.Items.Clear();
            _loadedSiteConnections = siteConnections;
            _loadedListType = _model.ListType;
            _loadedSiteUrls.Clear();
            // The busy label shows only when at least one site has to be read; listsLoaded hides
            // it again.
            lblBusy.Visible = siteConnections.Items.Count > 0;
            foreach (SPSiteConnection siteConnection in siteConnections.Items)
            {
                Site site = SPUtils.GetGALVOMEXSite(GALVOMEXLogReporter.SubReporter, siteConnection);
                SPListsRetriever retriever = new SPListsRetriever(site);
                retriever.IsSilent = true;
                _listsRetrievers.Add(retriever, new KeyValuePair<SPSiteConnection, Site>(siteConnection, site));
                retriever.ExecutionFinished += new ExecutionFinishedEventHandler(listsRetriever_ExecutionFinished);
            }
            // All are registered before any runs, so a retriever that finishes at once does not
            // count as the last one.
            foreach (SPListsRetriever retriever in new List<SPListsRetriever>(_listsRetrievers.Keys))
                retriever.Execute(true);
            // With no sites, no retriever will ever finish, so listsLoaded is called here so that
            // choices are still reconciled and the stage can complete.
            if (siteConnections.Items.Count == 0)
                listsLoaded();
        }

        private void listsRetriever_ExecutionFinished(object Sender)
        {
            SPListsRetriever retriever = Sender as SPListsRetriever;
            KeyValuePair<SPSiteConnection, Site> siteEntry;
            // A retriever that is not in the dictionary belongs to a load that has since been
            // replaced, so its result is dropped.
            if (retriever == null || !_listsRetrievers.TryGetValue(retriever, out siteEntry))
                return;
            // Removed before its rows are added, so the count still reaches zero if adding them
            // throws.
            _listsRetrievers.Remove(retriever);
            try
            {
                // On failure the site's URL is not recorded, so listsLoaded keeps the lists
                // already chosen on that site.
                if (retriever.Success)
                {
                    addLists(siteEntry.Key, siteEntry.Value);
                    _loadedSiteUrls.Add(siteEntry.Key.SiteUrl);
                }
            }
            catch (Exception ex)
            {
                // The error is reported and the count check below still runs, so one bad site does
                // not stop the stage from finishing its load.
                ErrorHandling.HandleException(ex, "Error populating SharePoint lists.", true);
            }
            finally
            {
                retriever.Dispose();
            }
            if (_listsRetrievers.Count == 0)
                listsLoaded();
        }

        private void addLists(SPSiteConnection siteConnection, Site site)
        {
            List.ListTypes listType = _model.ListType;
            _ignoreChecks = true;
            try
            {
                foreach (List spList in site.Lists)
                {
                    // An Unknown list type admits every list; otherwise only lists whose type
                    // matches the model's are shown.
                    if (listType != List.ListTypes.Unknown && SPUtils.GetListType(spList) != listType)
                        continue;
                    // The list ID serves as the row key, and the site's name fills the second
                    // column.
                    ListViewItem item = lstLists.Items.Add(spList.ID, spList.DisplayName, 0);
                    item.SubItems.Add(siteConnection.DisplayName);
                    ListEntry entry = new ListEntry();
                    entry.SiteConnection = siteConnection;
                    entry.SPList = spList;
                    item.Tag = entry;
                    // The row's check comes from the model; _ignoreChecks keeps this from being
                    // treated as a user choice.
                    item.Checked = isChosen(spList.ID);
                }
            }
            finally
            {
                _ignoreChecks = false;
            }
        }

        /// <summary>
        /// Chosen list views whose list is no longer on its site (or whose site is no longer
        /// chosen) are dropped; those of a site that could not be read stay. The loaded lists are
        /// handed to the model, and a pending jump to another stage is made.
        /// </summary>
        private void listsLoaded()
        {
            lblBusy.Visible = false;
            SortedList<string, List> loadedLists = new SortedList<string, List>();
            foreach (ListViewItem item in lstLists.Items)
            {
                ListEntry entry = item.Tag as ListEntry;
                // Only chosen lists that were found on a site that was read go into loadedLists.
                // Because it is keyed by list ID, a repeated ID keeps one entry.
                if (isChosen(entry.SPList.ID))
                    loadedLists[entry.SPList.ID] = entry.SPList;
            }
            // Iterates over a copy, because RemoveList changes SiteListViews during the loop.
            foreach (Data.SPSiteListView siteListView in new List<Data.SPSiteListView>(_model.SiteListViews))
            {
                // Example: site A was read and list X is not on it, so X is removed. Site B failed
                // to read but is still among the connections, so its chosen lists stay. A site no
                // longer among the connections also counts as read, so its lists are dropped.
                bool siteRead = siteListView.SiteConnection == null || _loadedSiteUrls.Contains(siteListView.SiteConnection.SiteUrl) ||
                    !_loadedSiteConnections.ContainsSiteConnectionUrl(siteListView.SiteConnection.SiteUrl);
                if (siteRead && !loadedLists.ContainsKey(siteListView.ListID))
                    _model.RemoveList(siteListView.ListID);
            }
            // Stale lists are removed first, then the model gets the loaded lists and checks
            // completion, and only then can it move on by itself to another stage.
            _model.SetLoadedLists(loadedLists);
            _model.CheckCompleted();
            _model.ProcessAutoStage();
        }

        private bool isChosen(string listID)
        {
            // A list is chosen when the model's SiteListViews includes its ID, whether or not a
            // view is set for it yet.
            return Data.SPSiteListView.IncludesSPList(_model.SiteListViews, listID);
        }

        private ListEntry getSelectedEntry()
        {
            ListViewItem item = Utils.GetSelectedListViewItem(lstLists);
            return item == null ? null : item.Tag as ListEntry;
        }

        /// <summary>
        /// Fills the view choices of the selected list, reading its views first if need be.
        /// </summary>
        private void showViews()
        {
            cboViews.Items.Clear();
            ListEntry entry = getSelectedEntry();
            // The picker is filled for any selected row, but it can be changed only when that
            // row's list is chosen.
            cboViews.Enabled = entry != null && isChosen(entry.SPList.ID);
            if (entry == null)
                return;
            // With no views known yet, a read is started and the picker stays empty; the views
            // handler calls showViews again once the read succeeds.
            if (entry.SPList.Views == null || entry.SPList.Views.Count == 0)
            {
                readViews(entry);
                return;
            }
            // The model's entry for this list gives the view to preselect; if there is no entry,
            // no item is selected.
            string viewID = "";
            foreach (Data.SPSiteListView siteListView in _model.SiteListViews)
            {
                if (siteListView.ListID == entry.SPList.ID)
                    viewID = siteListView.ViewID;
            }
            // Setting SelectedIndex fires cboViews_SelectedIndexChanged; the flag stops it from
            // writing the same view back to the model.
            _ignoreChecks = true;
            try
            {
                foreach (View view in entry.SPList.Views)
                {
                    int index = cboViews.Items.Add(view);
                    if (view.ID == viewID)
                        cboViews.SelectedIndex = index;
                }
            }
            finally
            {
                _ignoreChecks = false;
            }
        }

        private void readViews(ListEntry entry)
        {
            SPViewsRetriever retriever = new SPViewsRetriever(entry.SPList);
            retriever.IsSilent = true;
            _viewsRetrievers.Add(retriever);
            retriever.ExecutionFinished += new ExecutionFinishedEventHandler(viewsRetriever_ExecutionFinished);
            retriever.Execute(true);
        }

        /// <summary>
        /// A checked list whose view is not chosen yet gets the list's default view.
        /// </summary>
        private void viewsRetriever_ExecutionFinished(object Sender)
        {
            SPViewsRetriever retriever = Sender as SPViewsRetriever;
            _viewsRetrievers.Remove(retriever);
            try
            {
                foreach (ListViewItem item in lstLists.Items)
                {
                    ListEntry entry = item.Tag as ListEntry;
                    // Only rows for this list that are still checked are updated, and only when
                    // the read succeeded. This completes lists that were chosen with no view in
                    // lstLists_ItemChecked.
                    if (entry.SPList == retriever.SPList && item.Checked && retriever.Success)
                    {
                        // A view that was chosen meanwhile is kept.
                        if (!hasView(entry.SPList.ID))
                            _model.SelectListView(entry.SiteConnection, entry.SPList, getDefaultView(entry.SPList));
                    }
                }
                ListEntry selected = getSelectedEntry();
                // The picker is refreshed only if the user still has this list selected.
                if (selected != null && selected.SPList == retriever.SPList && retriever.Success)
                    showViews();
            }
            finally
            {
                retriever.Dispose();
            }
        }

        private bool hasView(string listID)
        {
            foreach (Data.SPSiteListView siteListView in _model.SiteListViews)
            {
                // A blank ViewID counts as no view; this is how a list chosen before its views
                // were read is recorded.
                if (siteListView.ListID == listID && !Utils.IsBlank(siteListView.ViewID))
                    return true;
            }
            return false;
        }

        private static View getDefaultView(List spList)
        {
            foreach (View view in spList.Views)
            {
                if (view.IsDefault)
                    return view;
            }
            // Falls back to the first view when none is marked default, and gives null when the
            // list has no views.
            return spList.Views.Count > 0 ? spList.Views[0] : null;
        }

        private void lstLists_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            if (_ignoreChecks)
                return;
            ListEntry entry = e.Item.Tag as ListEntry;
            if (e.Item.Checked)
            {
                // With views already known, the default view is chosen at once.
                if (entry.SPList.Views != null && entry.SPList.Views.Count > 0)
                    _model.SelectListView(entry.SiteConnection, entry.SPList, getDefaultView(entry.SPList));
                else
                {
                    // Chosen at once without a view, so the stage stays incomplete until the
                    // views are read.
                    _model.SelectListView(entry.SiteConnection, entry.SPList, null);
                    readViews(entry);
                }
            }
            else
                _model.RemoveList(entry.SPList.ID);
            // Refreshed so that the picker's enabled state follows the new check.
            showViews();
        }

        private void lstLists_SelectedIndexChanged(object sender, EventArgs e)
        {
            showViews();
        }

        private void cboViews_SelectedIndexChanged(object sender, EventArgs e)
        {
            ListEntry entry = getSelectedEntry();
            View view = cboViews.SelectedItem as View;
            // Selections made by code, and those for rows whose list is not chosen, are ignored.
            if (_ignoreChecks || entry == null || view == null || !isChosen(entry.SPList.ID))
                return;
            _model.SelectListView(entry.SiteConnection, entry.SPList, view);
        }

        protected override void dispose()
        {
            // Clearing afterwards means a retriever that still finishes is no longer found, so its
            // result is ignored.
            foreach (SPListsRetriever retriever in _listsRetrievers.Keys)
                retriever.Dispose();
            _listsRetrievers.Clear();
            foreach (SPViewsRetriever retriever in _viewsRetrievers)
                retriever.Dispose();
            _viewsRetrievers.Clear();
        }
    }
}
