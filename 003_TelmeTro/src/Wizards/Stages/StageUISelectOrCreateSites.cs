/*
 * A wizard page where the user checks sites in a tree of site connections and their sub-sites,
 * chooses whether to include sub-sites, and can add a new connection. modelToUI applies the
 * include and edit settings on each showing but fills the tree only once. uiToModel turns the
 * checked sites into connections, reusing existing connection objects, and replaces the model's
 * set only when the URLs differ. The checkbox and the browser's own include-sub-sites setting
 * follow each other in both directions, and ForceIncludeSubsites holds the option on.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan.Connectors;
using TelmeTro.SiteConnections;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Sites stage: the user's site connections and their sub-sites as a tree to check, an
    /// include-sub-sites option and a button that adds a new site connection.
    /// </summary>
    public partial class StageUISelectOrCreateSites : BaseSyncDefStageUI
    {
        private StageSelectMultipleSites _model;
        private bool _showContentSearchOptions = false;
        /// <summary>
        /// While set, the checkbox stays checked and disabled, and browser changes are not copied
        /// to it.
        /// </summary>
        private bool _forceIncludeSubsites = false;
        /// <summary>
        /// The tree is loaded once, on the stage's first showing, with the definition's sites
        /// checked.
        /// </summary>
        private bool _sitesLoaded = false;

        public StageUISelectOrCreateSites(StageSelectMultipleSites stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            _model = stageModel;
            loadResources();
        }

        private void loadResources()
        {
            lblPrompt.Text = Res.Wiz_SelectMultipleSites_LongTitle;
            chkIncludeSubSites.Text = Res.Wiz_SelectMultipleSites_IncludeSubSites;
            btnAddSite.Text = Res.SiteConnections_Add;
        }

        /// <summary>
        /// Set for a search, which looks through the content of the chosen sites.
        /// </summary>
        public bool ShowContentSearchOptions
        {
            get { return _showContentSearchOptions; }
            set { _showContentSearchOptions = value; }
        }

        /// <summary>
        /// Sub-sites are always included, and the option can't be cleared.
        /// </summary>
        public bool ForceIncludeSubsites
        {
            get { return _forceIncludeSubsites; }
            set
            {
                _forceIncludeSubsites = value;
                // Changes the control directly, so the setting takes effect even before modelToUI
                // runs.
                chkIncludeSubSites.Enabled = !value;
                if (value)
                    chkIncludeSubSites.Checked = true;
            }
        }

        protected override void modelToUI()
        {
            // A forced setting overrides the model's value.
            bool includeSubSites = _forceIncludeSubsites || _model.IncludeSubSites;
            chkIncludeSubSites.Checked = includeSubSites;
            siteBrowser.IncludeSubsites = includeSubSites;

            bool allowEdit = _model.AllowEditSiteConnections;
            siteBrowser.Enabled = allowEdit;
            btnAddSite.Enabled = allowEdit;
            // The checkbox is editable only when editing is allowed and sub-sites are not forced.
            chkIncludeSubSites.Enabled = allowEdit && !_forceIncludeSubsites;

            if (!_sitesLoaded)
            {
                _sitesLoaded = true;
                // The browser matches its default selections in upper case.
                List<string> urls = new List<string>();
                foreach (SPSiteConnection siteConnection in _model.SiteConnections.Items)
                    urls.Add(siteConnection.SiteUrl.ToUpper());
                siteBrowser.DefaultURLSelections = urls;

                siteBrowser.LoadSiteConnections(AppSiteConnections.Connections);
                // Sites of the definition that the user has no connection for (sub-sites chosen
                // before) are shown at the root, so they stay chosen.
                foreach (SPSiteConnection siteConnection in _model.SiteConnections.Items)
                {
                    // Compared by URL, so sites the user already has a connection for are not
                    // added twice.
                    if (!AppSiteConnections.Connections.ContainsSiteConnectionUrl(siteConnection.SiteUrl))
                        siteBrowser.AddSiteConnection(siteConnection);
                }
            }
        }

        protected override bool uiToModel()
        {
            // When editing is not allowed the model is left as it is, and the stage still reports
            // success.
            if (_model.AllowEditSiteConnections)
            {
                SPSiteConnections siteConnections = new SPSiteConnections();
                foreach (Site site in siteBrowser.SelectedSites)
                {
                    if (site == null)
                        continue;
                    // The user's own connection is tried first, then the definition's, and only
                    // then is a new one built from the site.
                    SPSiteConnection siteConnection = AppSiteConnections.Connections.GetSiteConnection(site);
                    if (siteConnection == null)
                        siteConnection = _model.SiteConnections.GetSiteConnection(site);
                    if (siteConnection == null)
                        siteConnection = new SPSiteConnection(site);
                    // Duplicate URLs keep their first connection; for example, a site reached
                    // twice in the tree yields one connection.
                    if (!siteConnections.ContainsSiteConnectionUrl(siteConnection.SiteUrl))
                        siteConnections.AddSiteConnection(siteConnection);
                }
                // Left unchanged when the URLs match, so the lists stage, which compares the
                // connections object by reference, does not reload its lists.
                if (!siteConnections.UrlsMatch(_model.SiteConnections))
                    _model.SetSiteConnections(siteConnections);
                _model.IncludeSubSites = chkIncludeSubSites.Checked;
            }
            // No validation is done here; the result is always true.
            return true;
        }

        private void btnAddSite_Click(object sender, EventArgs e)
        {
            // A null result, such as when the prompt is cancelled, changes nothing.
            SPSiteConnection newSiteConnection = SimpleSiteConnectionManager.PromptForNewSiteConnection(AppSiteConnections.Connections, "", "");
            if (newSiteConnection != null)
            {
                AppSiteConnections.Connections.AddSiteConnection(newSiteConnection);
                // The new connection is added to the user's connections and stored before it
                // appears in the browser.
                AppSiteConnections.Store();
                siteBrowser.AddSiteConnection(newSiteConnection);
            }
        }

        private void chkIncludeSubSites_CheckedChanged(object sender, EventArgs e)
        {
            siteBrowser.IncludeSubsites = chkIncludeSubSites.Checked;
            handleDataEntry();
        }

        private void siteBrowser_SelectionsChanged(object Sender)
        {
            handleDataEntry();
        }

        private void siteBrowser_IncludeSubsitesChanged(object Sender, bool newValue)
        {
            // A change made in the browser is copied to the checkbox, whose handler then sets the
            // browser again; when forced, the checkbox stays checked.
            if (!_forceIncludeSubsites)
                chkIncludeSubSites.Checked = newValue;
        }

        protected override void dispose()
        {
            // Only the browser is released here.
            siteBrowser.Dispose();
        }
    }
}
