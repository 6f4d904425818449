using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan;
using TelmeTro;
using DraraVan.Connectors;
using TelmeTro.SiteConnections;
using System.ComponentModel;
using TelmeTro.Commands;
using TelmeTro.ErrorsAndReporting;

namespace TelmeTro.UI_Components
{
    public partial class SPListViewBrowser : System.Windows.Forms.UserControl
    {
        public delegate void SelectionChangedEventHandler(object Sender);
        public event SelectionChangedEventHandler SelectionChanged;

        SPSiteConnections _siteConnections;
        Data.SPSiteListView _siteListView = new Data.SPSiteListView();
        DraraVan.Connectors.List _selectedList = null;
        DraraVan.Connectors.List.ListTypes _listType = DraraVan.Connectors.List.ListTypes.Unknown;
        DraraVan.Connectors.Site _site = null;
        ISPCommand _listsRetriever = null;
        ISPCommand _viewRetriever = null;

        public SPListViewBrowser()
        {
            InitializeComponent();
            // This must run after InitializeComponent, which sets the designer placeholder texts
            // being replaced here.
            loadResources();
        }

        private void loadResources()
        {
            lblListPrompt.Text = Res.SPListViewBrowser_Prompt;
            lblSPViewPrompt.Text = Res.SPListViewBrowser_ChooseView;
            lblPrompt.Text = Res.SPListViewBrowser_ChooseSite;
        }

        /// <summary>
        /// Hidden keeps the designer from writing these runtime-only values into
        /// InitializeComponent.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public SPSiteConnections SiteConnections
        {
            get { return _siteConnections; }
            set { _siteConnections = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Data.SPSiteListView SelectedSiteListView
        {
            get { return _siteListView; }
            set { _siteListView = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List.ListTypes ListType
        {
            get { return _listType; }
            set {
                // A changed value reloads from the site control down only once connections are
                // set. Before that the value is only stored.
                if (_listType != value && _siteConnections != null)
                {
                    populateSites();
                }
                _listType = value;
            }
        }

        public bool Initialize(SPSiteConnections siteConnections)
        {
            // The one-argument overload always starts from an empty selection.
            _siteListView = new Data.SPSiteListView();
            return Initialize(siteConnections, _siteListView);
        }

        public bool Initialize(SPSiteConnections siteConnections, Data.SPSiteListView siteListView)
        {
            bool success = true;

            try
            {
                _siteConnections = siteConnections;
                _siteListView = siteListView;
                success = populateControls();
            }
            catch (Exception ex)
            {
                ErrorHandling.HandleException(ex, "Unable to initialize the List View browser.", false);
                success = false;
            }

            return success;
        }

        /// <summary>
        /// Both retrievers are always disposed. The result is false if either one threw while
        /// disposing.
        /// </summary>
        public bool Dispose()
        {
            base.Dispose();

            bool success = true;
            _site = null;
            _selectedList = null;

            if (!disposeListsRetriever())
            {
                success = false;
            }

            if (!disposeViewRetriever())
            {
                success = false;
            }

            return success;
        }

        private bool disposeListsRetriever()
        {
            bool success = true;

            try
            {
                if (_listsRetriever != null)
                {
                    _listsRetriever.Dispose();
                    // Clearing the field makes later disposal a no-op.
                    _listsRetriever = null;
                }
            }
            catch (Exception e)
            {
                success = false;
                Logging.LogException(e, "Error disposing of the List retriever in the SPListViewBrowser.");
            }

            return success;
        }

        private bool disposeViewRetriever()
        {
            bool success = true;

            try
            {
                if (_viewRetriever != null)
                {
                    _viewRetriever.Dispose();
                    _viewRetriever = null;
                }
            }
            catch (Exception e)
            {
                success = false;
                Logging.LogException(e, "Error disposing of the View retriever in the SPListViewBrowser.");
            }

            return success;
        }

        // Handlers ===================================================================

        private void cboSiteConnections_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                string selectedSiteConnectionName = getSelectedSiteConnectionName();
                // Listeners are told after selectSite runs, so they see the new site connection
                // in SelectedSiteListView.
                selectSite(selectedSiteConnectionName, false, false);
                fireSelectionChanged();
            }
            catch (Exception ex)
            {
                ErrorHandling.HandleException(ex);
            }
        }

        private void lstListItems_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            try
            {
                // ItemSelectionChanged also fires for the item being deselected. Only the newly
                // selected item is acted on.
                if (e.IsSelected)
                {
                    Utils.DebugWriteLine(e.Item.Text);
                    // Tag holds the list ID set in addSPListToListControl. SelectionChanged fires
                    // afterwards, so listeners see the new ListID.
                    selectList(e.Item.Tag.ToString(), e.Item.Text, false, false);
                    fireSelectionChanged();
                }
            }
            catch (Exception ex)
            {
                ErrorHandling.HandleException(ex);
            }
        }

        private void lstViewItems_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            try
            {
                if (e.IsSelected)
                {
                    selectView(e.Item.Tag.ToString(), e.Item.Text, false, false);
                    fireSelectionChanged();
                }
            }
            catch (Exception ex)
            {
                ErrorHandling.HandleException(ex);
            }
        }

        /// <summary>
        /// Initiates the process of populating the controls on the browser: sites,
        /// lists and views.
        /// </summary>
        private bool populateControls()
        {
            return populateSites();
        }

        /// <summary>
        /// The label is enabled or disabled together with its list so the prompt matches whether a
        /// choice is possible.
        /// </summary>
        private void setSPListControlsState(bool state)
        {
            lstListItems.Enabled = state;
            lblListPrompt.Enabled = state;
        }

        private void setSPViewControlsState(bool state)
        {
            lstViewItems.Enabled = state;
            lblSPViewPrompt.Enabled = state;
        }

        /// <summary>
        /// Gets the name of the currently selected site.
        /// </summary>
        private string getSelectedSiteConnectionName()
        {
            string name = "";

            // The selected item is the display name added by addSiteConnectionToList.
            name = cboSiteConnections.SelectedItem.ToString();

            return name;
        }

        /// <summary>
        /// Populates the site connections control with name of each site connection
        /// in the SPSiteConnections collection.
        /// </summary>
        private bool populateSites()
        {
            bool success = true;

            try
            {
                cboSiteConnections.Items.Clear();
                lstListItems.Items.Clear();
                setSPListControlsState(false);
                lstViewItems.Items.Clear();
                setSPViewControlsState(false);

                // With no connections, every control stays cleared and disabled and the result is
                // true.
                if (_siteConnections.Items.Count > 0)
                {
                    foreach (SiteConnections.SPSiteConnection sitec in _siteConnections.Items)
                    {
                        addSiteConnectionToList(sitec.DisplayName);
                    }

                    if (_siteListView != null)
                    {
                        // reselect is true so the saved site's lists load even though the name
                        // matches the stored connection.
                        success = selectSite(_siteListView.SiteConnection.DisplayName, true, true);
                    }
                }
            }
            catch (Exception ex)
            {
                success = false;
                ErrorHandling.HandleException(ex, "Unable to populate Site Connection list", true);
            }

            return success;
        }

        /// <summary>
        /// Adds the supplied name to the site connections control.
        /// </summary>
        private void addSiteConnectionToList(string siteConnectionName)
        {
            cboSiteConnections.Items.Add(siteConnectionName);
        }

        /// <summary>
        /// Given a site name, retrieves the URL for that site in the 
        /// site connections collection.
        /// </summary>
        private string getSiteURL(string siteName)
        {
            string url = "";

            // An unknown name yields an empty URL.
            SPSiteConnection sitec = _siteConnections.GetSiteConnectionByName(siteName);
            if (sitec != null)
            {
                url = sitec.SiteUrl;
            }

            return url;
        }

        /// <summary>
        /// When a user selects a site, this method handles it.
        /// </summary>
        /// <param name="selectInUI">Whether or not to select the item in the UI</param>
        /// <param name="reselect">Whether or not to reselect even if the new selection
        /// is the same as the old selection.</param>
        /// <returns>TRUE if the selection was accepted and the lists property updated,
        /// otherwise FALSE if the site selection was ignored and never processed.</returns>
        private bool selectSite(string siteConnectionName, bool selectInUI, bool reselect)
        {
            bool success = true;

            if (Utils.IsBlank(siteConnectionName) == false)
            {
                // An unchanged name is only reloaded when reselect is true.
                if (siteConnectionName != _siteListView.SiteConnection.DisplayName || reselect == true)
                {
                    // The stored list and view choice is dropped only when the site changes.
                    if (siteConnectionName != _siteListView.SiteConnection.DisplayName)
                    {
                        _siteListView.ClearView();
                        _siteListView.ClearList();
                    }

                    _siteListView.SiteConnection = _siteConnections.GetSiteConnectionByName(siteConnectionName);

                    if (selectInUI)
                    {
                        cboSiteConnections.SelectedItem = siteConnectionName;
                    }

                    string siteURL = getSiteURL(siteConnectionName);
                    success = getSiteLists(siteURL);
                }
            }

            return success;
        }

        /// <summary>
        /// When a user selects a list this method handles it.
        /// </summary>
        /// <param name="selectInUI">Whether or not to select the item in the UI.</param>
        /// <param name="reselect">Whether or not to reselect the item even if the 
        /// list identifier is the same.</param>
        /// <returns>TRUE if the selection was accepted and the lists property updated,
        /// otherwise FALSE if the list selection was ignored and never processed.</returns>
        private bool selectList(string listID, string listDisplayName, bool selectInUI, bool reselect)
        {
            bool success = true;

            Utils.IsBlank(listID);

            // be sure the list ID is different than the last one, or that we need
            // to reselect it anyway.
            if (_selectedList == null || listID != _selectedList.ID || reselect == true)
            {
                // Views of the previous list no longer apply once the list changes.
                _siteListView.ClearView();

                _siteListView.ListID = listID;
                _siteListView.ListDisplayName = listDisplayName;

                // get the actual list object
                _selectedList = SPUtils.GetListByID(_site, listID);

                if (_selectedList != null)
                {
                    success = getListViews(_selectedList);
                }
            }
            else
            {
                // Picking the same list again returns false and loads nothing.
                success = false;
            }

            return success;
        }

        private void selectListViewItem(ListView aListView, string listID)
        {
            if (aListView.Items.Count > 0)
            {
                // The indexer looks items up by Name, which addSPListToListControl and
                // addSPViewToList set to the ID. It returns null when no item has that key.
                ListViewItem item = aListView.Items[listID];

                if (item != null)
                {
                    // Setting Selected raises ItemSelectionChanged. That sends the choice back
                    // through selectList or selectView and fires SelectionChanged, the same as a
                    // click would.
                    item.Selected = true;
                }
            }
        }

        /// <summary>
        /// Retrieve the collection of lists available for the site
        /// at the specified URL. This runs passively in a separate thread 
        /// and utilizes a callback function to complete the task. Accessig
        /// the lists property before the thread completes the work may result
        /// in stale data or no data.
        /// </summary>
        /// <param name="siteURL">URL of the site to retrieve lists from.</param>
        private bool getSiteLists(string siteURL)
        {
            bool success = true;
            CommandErrors errors = new CommandErrors();

            try
            {
                // The old site's lists and views are cleared and disabled before loading, so
                // nothing from the previous site can be picked while the new lists arrive.
                lstListItems.Items.Clear();
                setSPListControlsState(false);
                lstViewItems.Items.Clear();
                setSPViewControlsState(false);
                if (_listsRetriever != null)
                {
                    _listsRetriever.ExecutionFinished -= new ExecutionFinishedEventHandler(_listRetriever_ExecutionFinished);
                }
                disposeListsRetriever();
                // The site is kept in _site because the lists callback fills the control from it,
                // and selectList resolves list IDs against it.
                _site = SPUtils.GetGALVOMEXSite(GALVOMEXLogReporter.SubReporter, siteURL);
                _listsRetriever = new SPListsRetriever(_site);
                _listsRetriever.IsSilent = true;
                _listsRetriever.ExecutionFinished += new ExecutionFinishedEventHandler(_listRetriever_ExecutionFinished);
                // The lists arrive later through _listRetriever_ExecutionFinished, which fills
                // lstListItems and then disposes this retriever. Until then the list and view
                // controls stay cleared and disabled.
                _listsRetriever.Execute(true);
            }
            catch (Exception ex)
            {
                success = false;
                ErrorHandling.HandleException(ex, "Unabled to retrieve SharePoint Site lists.", true);
            }

            return success;
        }

        private void _listRetriever_ExecutionFinished(object Sender)
        {

            try
            {
                try
                {
                    // A cancelled retrieval leaves lstListItems cleared and disabled.
                    if (_listsRetriever.Cancelled == false)
                    {
                        populateLists(_site);
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandling.HandleException(ex, "Error populating SharePoint lists.", true);
                }
            }
            finally
            {
                // Disposing in finally releases the retriever even when populating throws. Each
                // new site selection creates a fresh one.
                disposeListsRetriever();
            }
        }

        private void _viewRetriever_ExecutionFinished(object Sender)
        {

            try
            {
                try
                {
                    if (_viewRetriever.Cancelled == false)
                    {
                        // The cast holds because getListViews only ever assigns an
                        // SPViewsRetriever here.
                        populateViewList(((SPViewsRetriever)_viewRetriever).SPList);
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandling.HandleException(ex, "Error populating view list.", true);
                }
            }
            finally
            {
                disposeViewRetriever();
            }
        }

        /// <summary>
        /// Adds specific lists related to the site object passed in. The method
        /// filters out any incorrect types that may be set in the ListType property.
        /// </summary>
        private void populateLists(DraraVan.Connectors.Site aSite)
        {
            lstViewItems.Items.Clear();
            setSPViewControlsState(false);
            prepareListList();

            // prepareListList has already run, so on failure the list control is empty but
            // enabled.
            if (aSite.Success == false)
            {
                MessageBox.Show(aSite.Message);
                return;
            }

            foreach (List list in aSite.Lists)
            {
                if (isCorrectListType(list))
                {
                    addSPListToListControl(list);
                }
            }

            // After a reload, a list ID still held in SelectedSiteListView is selected again and
            // its views are fetched.
            if (!Utils.IsBlank(_siteListView.ListID))
            {
                selectList(_siteListView.ListID, _siteListView.ListDisplayName, true, true);
            }
        }

        /// <summary>
        /// When a user selects a view this method handles it.
        /// </summary>
        /// <param name="selectInUI">Whether or not to select the item in the UI.</param>
        /// <param name="reselect">Whether or not to reselect the item even if the 
        /// view identifier is the same.</param>
        /// <returns>TRUE if the selection was accepted and the lists property updated,
        /// otherwise FALSE if the selection was ignored and never processed.</returns>
        private bool selectView(string viewID, string viewDisplayName, bool selectInUI, bool reselect)
        {
            bool success = true;

            Utils.IsBlank(viewID);

            // The same view ID without reselect is rejected and returns false.
            if (viewID != _siteListView.ViewID || reselect == true)
            {
                _siteListView.ViewID = viewID;
                _siteListView.ViewDisplayName = viewDisplayName;

                if (selectInUI)
                {
                    selectListViewItem(lstViewItems, viewID);
                }
            }
            else
            {
                success = false;
            }

            return success;
        }

        /// <summary>
        /// Retrieve the collection of views for the specified list.
        /// </summary>
        /// <param name="spList">List to retrieve the views collection for.</param>
        private bool getListViews(DraraVan.Connectors.List spList)
        {
            bool success = true;
            CommandErrors errors = new CommandErrors();

            try
            {
                if (_viewRetriever != null)
                {
                    _viewRetriever.ExecutionFinished -= new ExecutionFinishedEventHandler(_viewRetriever_ExecutionFinished);
                }
                disposeViewRetriever();
                lstViewItems.Items.Clear();
                setSPViewControlsState(false);
                _viewRetriever = new SPViewsRetriever(spList);
                _viewRetriever.ExecutionFinished += new ExecutionFinishedEventHandler(_viewRetriever_ExecutionFinished);
                _viewRetriever.Execute(true);
            }
            catch (Exception ex)
            {
                success = false;
                ErrorHandling.HandleException(ex, "Unable to populate SharePoint List Views.", true);
            }

            return success;
        }

        /// <summary>
        /// Populates the rest of the controls with the list of views.
        /// </summary>
        private void populateViewList(DraraVan.Connectors.List spList)
        {
            // This returns before prepareViewList, so on failure the view control stays
            // cleared and disabled as getListViews left it.
            if (!spList.Success)
            {
                MessageBox.Show(SPUtils.GetGALVOMEXErrorMessage(spList));
                return;
            }

            prepareViewList();

            foreach (DraraVan.Connectors.View view in spList.Views)
            {
                addSPViewToList(view);
            }

            // A stored view is selected again once the views are listed.
            if (_siteListView.ViewID != null)
            {
                selectListViewItem(lstViewItems, _siteListView.ViewID);
            }
        }

        /// <summary>
        /// Checks to see if the supplied list object is of the proper type
        /// for this instance of the control. The method always returns
        /// true if the list type is unknown.
        /// </summary>
        private bool isCorrectListType(DraraVan.Connectors.List lst)
        {
            // UnknownList means no filtering, so every list on the site is shown.
            if (_listType == List.ListTypes.Unknown)
            {
                return true;
            }

            return SPUtils.GetListType(lst) == _listType;
        }

        /// <summary>
        /// Clear out the item list before adding more items.
        /// </summary>
        private void prepareListList()
        {
            lstListItems.Items.Clear();
            setSPListControlsState(true);
        }

        /// <summary>
        /// Clear out the view itemes list before adding more items.
        /// </summary>
        private void prepareViewList()
        {
            lstViewItems.Items.Clear();
            setSPViewControlsState(true);
        }

        /// <summary>
        /// Adds the supplied list to the list control.
        /// </summary>
        private void addSPListToListControl(DraraVan.Connectors.List aList)
        {
            ListViewItem item = lstListItems.Items.Add(aList.ID, aList.DisplayName, 0);
            // Name and Tag both hold the ID. The handlers read Tag, and selectListViewItem finds
            // items by Name.
            item.Tag = aList.ID;
        }

        /// <summary>
        /// Adds the supplied view to the views control.
        /// </summary>
        private void addSPViewToList(DraraVan.Connectors.View aView)
        {
            ListViewItem item = lstViewItems.Items.Add(aView.ID, aView.DisplayName, 0);
            item.Tag = aView.ID;
            // Marking the default view raises ItemSelectionChanged as it is added, so the default
            // view is recorded in SelectedSiteListView and SelectionChanged fires without any user
            // action.
            item.Selected = aView.IsDefault;
        }

        /// <summary>
        /// Private helper function accesses the currently selected ListView item
        /// and returns the data it contains.
        /// </summary>
        private string getSelectedListID()
        {
            string id = "";

            ListViewItem item = Utils.GetSelectedListViewItem(lstListItems);
            if (item != null)
            {
                id = item.Tag.ToString();
            }

            return id;
        }

        /// <summary>
        /// This function fires the selection changed event.
        /// </summary>
        private void fireSelectionChanged()
        {
            // With no subscribers the event is null, and nothing fires.
            if (SelectionChanged != null)
                SelectionChanged(this);
        }

        private void label1_Click(object sender, EventArgs e)
        {

        }

        private void lstListItems_Resize(object sender, EventArgs e)
        {
            // The single column follows the control's width less 25 pixels, so a control 295 wide
            // gets a column 270 wide.
            lstListItems.Columns[0].Width = lstListItems.Width - 25;
        }

        private void lstViewItems_Resize(object sender, EventArgs e)
        {
            lstViewItems.Columns[0].Width = lstViewItems.Width - 25;
        }


    }
}
