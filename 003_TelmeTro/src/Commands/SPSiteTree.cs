using System;
using System.Collections;
using System.Collections.Generic;

using DraraVan;
using DraraVan.Connectors;
using TelmeTro.ErrorsAndReporting;
using TelmeTro.SiteConnections;
using TelmeTro.Data;
using DraraVan.Utilities;

namespace TelmeTro.Commands
{
    /// <summary>
    /// Command that builds tree of sites based on a sites connection and optionally, sub sites discovered in the portal.
    /// </summary>
    internal class SPSiteTree
    {
        #region Events
        public event SubsiteRetrievalCompletedHandler SubsitesRetrieved;
        public event NewSiteHandler NewSite;
        #endregion
        #region Members
        /// <summary>
        /// Sites keyed by the string SPUtils.GetSiteUriString returns, so the same site stored with
        /// or without a trailing slash maps to one entry.
        /// </summary>
        SortedList<string, Site> _sites = new SortedList<string, Site>();
        SortedList<string, SPSiteSynchronizer> _siteSynchronizers = new SortedList<string, SPSiteSynchronizer>();
        /// <summary>
        /// URLs whose sub-sites were requested or are loading; GetSubSites removes an entry on
        /// failure so a later call can try again.
        /// </summary>
        List<string> _populatedSites = new List<string>();
        #endregion

        #region Constructors

        public SPSiteTree()
        {}
        #endregion

        #region Public methods

        /// <summary>
        /// Returns false if any connection fails to add or the loop throws; connections added
        /// before a throw stay in the tree.
        /// </summary>
        public bool LoadSiteConnections(SPSiteConnections siteConnections)
        {
            bool loadOk = true;
            try
            {
                foreach (SPSiteConnection aConnection in siteConnections.Items)
                {
                    if (!this.addSiteConnection(aConnection))
                    {
                        loadOk = false; 
                    }
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error loading site connections in the SPSiteTree");
                loadOk = false;
            }
            return loadOk;
            
        }

        /// <summary>
        /// Gets a list of sub-sites the current site in site tree.
        /// </summary>
        /// <returns></returns>
        public bool GetSubSites(string siteURL)
        {
            bool success = false;
            SPSiteSynchronizer aSiteSync = null;
            try
            {
                // An unknown URL or one already populated counts as success with no work, so
                // repeated expand requests only fetch once.
                if (_sites.ContainsKey(siteURL) && 
                    !_populatedSites.Contains(siteURL))
                {
                    // Marked before executing so a re-entrant call during the synchronous run sees
                    // the site as populated and returns.
                    this._populatedSites.Add(siteURL);
                    Site aSite = _sites[siteURL];
                    if (aSite != null)
                    {
                        //Pass a SPSitesynchronizer to the retrieve worker, with IncludeSubSites = true
                        //and that command will get the sub-sites.
                        //Some things we want to reuse, other settings are used to shut off the 
                        //other mundane operations.
                        aSiteSync = new SPSiteSynchronizer();
                        aSiteSync.Key = siteURL;
                        aSiteSync.Site = aSite;
                        aSiteSync.GetSiteChildren = true; // get list children
                        aSiteSync.IncludeSubsites = true;  //get sub site children
                        aSiteSync.RecurseSubsites = false; // don't go beyond a single level for this next level of sub sites
                        aSiteSync.SyncLists = false; // don't bother synchronizing lists
                        aSiteSync.GetSiteInformation = false;
                        aSiteSync.ExecutionFinished += new ExecutionFinishedEventHandler(aSiteSync_ExecutionFinished);
                        // Add throws on a duplicate key; the catch then shows an error, removes
                        // this URL's entry and disposes the synchronizer.
                        _siteSynchronizers.Add(siteURL, aSiteSync); //hold a pointer to it to impact cancellation
                        // By the time this returns the finished handler may already have disposed
                        // the synchronizer and removed it from the list.
                        success = aSiteSync.Execute(true); // execute synchronously to block UI
                        //after returning from here, the command should be finished.
                    }
                }
                else
                {
                    success = true;
                }
            }
            catch (Exception e)
            {
                UIMessaging.ShowEx(e, Res.ErrMsg_RetrievingSubsites);
                this.removeSiteSync(siteURL);
                if (aSiteSync != null)
                {
                    aSiteSync.Dispose();
                }
            }
            // Covers both a false return and an exception, so the site can be requested again.
            if (!success)
            {
                this._populatedSites.Remove(siteURL);
            }
            return success;
        }

        public bool AddSiteConnection(SPSiteConnection aSiteConnection)
        {
            return this.addSiteConnection(aSiteConnection);
        }

        #endregion
        /// <summary>
        /// Adds a site connection to the tree.  
        /// </summary>
        /// <param name="aSiteConnection"></param>
        /// <returns></returns>
        private bool addSiteConnection(SPSiteConnection aSiteConnection)
        {
            try
            {
                //create a galvomex site from the site url and the list path
                Site aSPSite = SPUtils.GetGALVOMEXSite(null, aSiteConnection);
                // The check uses SiteUrl but the insert uses the normalized string; when the two
                // differ in a trailing slash and the normalized key exists, Add throws and the
                // method returns false.
                if (!this._sites.ContainsKey(aSiteConnection.SiteUrl))
                {
                    this._sites.Add(SPUtils.GetSiteUriString(aSPSite) , aSPSite);
                }
                // Raised for every connection even when the site was already in the list, so
                // listeners may get NewSite more than once for a URL.
                this.fireNewSite(aSPSite, null, aSiteConnection.DisplayName, true);
                return true;
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error adding site connection to SiteTreeBuilder.");
                return false;
            }
        }
        #region Events
        /// <summary>
        /// Phew - This is a bunch of nonsense to get the app to work and isn't tied to this comman, but
        /// to the main form's drag and drop nodes and a few other things.  Because we could products children
        /// sites that need additional synchronization here, this worker was created to provide the functionality
        /// in isolation of the treeview and UI objects.
        /// </summary>
        /// <param name="spSite"></param>
        /// <param name="parentSite"></param>
        /// <param name="displayName"></param>
        /// <param name="isSiteConnection"></param>
        private void fireNewSite(Site spSite, Site parentSite, string displayName, bool isSiteConnection)
        {
            if (this.NewSite != null)
            {
                this.NewSite(this, spSite, parentSite, displayName, isSiteConnection);
            }
        }
        
        private void fireSubSitesRetrieved(SPSiteSynchronizer siteSync)
        {
            if (this.SubsitesRetrieved != null)
            {
                // Reports the parent site and the final result for every outcome, including failed
                // and cancelled runs.
                this.SubsitesRetrieved(this, siteSync.Site, siteSync.Result);
            }
        }

        #endregion
        #region Event Handlers
        private void aSiteSync_ExecutionFinished(object Sender)
        {
            // Assumes the sender is always an SPSiteSynchronizer; any other sender causes a null
            // reference in the finally block.
            SPSiteSynchronizer aSiteSynchronizer = Sender as SPSiteSynchronizer;
            try
            {
                // Failed or cancelled clears the populated mark and shows an error; any other
                // non-success result clears the mark without an error.
                if (aSiteSynchronizer.Result == CommandResult.Failed ||
                    aSiteSynchronizer.Result == CommandResult.Cancelled)
                {
                    this._populatedSites.Remove(SPUtils.GetSiteUriString(aSiteSynchronizer.Site));
                    UIMessaging.ShowErrorMsg(Res.ErrMsg_RetrievingSubsites);
                }
                else if (aSiteSynchronizer.Result == CommandResult.Successful)
                {
                    foreach (Site aSubSite in aSiteSynchronizer.Site.SubSites)
                    {
                        // A sub-site already known keeps its existing entry, but NewSite is still
                        // raised with this run's object and its parent.
                        if (!this._sites.ContainsKey(SPUtils.GetSiteUriString(aSubSite)))
                        {
                            this._sites.Add(SPUtils.GetSiteUriString(aSubSite), aSubSite);
                        }
                        this.fireNewSite(aSubSite, aSiteSynchronizer.Site, aSubSite.DisplayName, false);
                    }
                }
                else
                {
                    this._populatedSites.Remove(SPUtils.GetSiteUriString(aSiteSynchronizer.Site));
                }
                this.fireSubSitesRetrieved(aSiteSynchronizer);
            }
            finally
            {
                // Disposed first, then removed by Key, which GetSubSites set to the requested URL,
                // not the normalized site string.
                aSiteSynchronizer.Dispose();
                this.removeSiteSync(aSiteSynchronizer.Key);
                aSiteSynchronizer = null;
            }
        }

        private void removeSiteSync(string siteURL)
        {
            if (this._siteSynchronizers.ContainsKey(siteURL))
            {
                this._siteSynchronizers.Remove(siteURL);
            }
        }
        #endregion
        #region IDisposable Members

        public void Dispose()
        {
            // Disposes every synchronizer still held, logging rather than throwing on each failure
            // so the rest still get disposed.
            foreach(SPSiteSynchronizer aSiteSynccer in this._siteSynchronizers.Values)
            {
                this.disposeSiteSynchronizer(aSiteSynccer);
                
            }
            this._siteSynchronizers.Clear();
        }
        
        private void disposeSiteSynchronizer(SPSiteSynchronizer aSiteSynchronizer)
        {
            try
            {
                aSiteSynchronizer.Dispose();
            }
            catch(Exception e)
            {
                Logging.LogException(e, "Error disposing Site Synchronizer.");
            }
        }
        #endregion

        #region Delegates
        public delegate void SubsiteRetrievalCompletedHandler(object Sender, Site aParentSite, CommandResult result);
        public delegate void NewSiteHandler(object Sender, Site aNewSite, Site parentSite, string siteDisplayName, bool isSiteConnection);
        #endregion
    }
}
