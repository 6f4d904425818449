/*
 * Refreshes one map part by building and running one child command per configured site. When
 * execution starts, it reads the sync definition's site connections and resolves each one to a
 * Site. Sites that resolve to a URI string already seen are skipped. For each remaining site it
 * queues an SPSiteSearcher when the definition is a SharePoint search, or an SPSiteSynchronizer
 * otherwise, then runs the queue. As each child completes, childCommandCompleted stores that
 * child's list IDs or search results under the site's URI string, and callers read them through
 * the properties.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TelmeTro.Data;
using TelmeTro.SiteConnections;
using TelmeTro.ErrorsAndReporting;
using DraraVan.Connectors;
using DraraVan;

using DraraVan.Utilities;

namespace TelmeTro.Commands
{
    /// <summary>
    /// This command is called by the map update command and the sync refresh right-click Menu.
    /// 
    /// Its purpose is to:
    /// 1.  Add tasks to its own queue for each site in the configured
    ///     site connections.
    /// 
    /// 2.  Execute the tasks and ensure that the progress report is made.
    /// </summary>
    public class SPSynchronizer : SPCommandQueue
    {
        #region MEMBERS
        /// <summary>
        /// Supplies the sync definition, which holds both the site connections to walk and the
        /// definition type that picks searcher or synchronizer children.
        /// </summary>
        private MMRefreshContext _refreshContext;
        private RetrieverType _retrieverType;
        /// <summary>
        /// Maps a child's key (its site URI string) to the IDs of the lists it synchronized. An
        /// entry is added only when the synchronizer succeeded, and the first entry for a key is
        /// kept.
        /// </summary>
        SortedList<string, List<string>> _listsSynchronized 
            = new SortedList<string, List<string>>();
        /// <summary>
        /// Keyed by the site URI string, so this list is both a result and the duplicate check used
        /// while queuing children.
        /// </summary>
        SortedList<string, Site> _sitesSynchronized = new SortedList<string, Site>();
        SortedList<string, SPSiteSearchResults> _searchResults = new SortedList<string, SPSiteSearchResults>();

        #endregion

        /// <summary>
        /// getRetrieverType produces only List or Search, so Unknown appears only if assigned
        /// through the Type setter.
        /// </summary>
        public enum RetrieverType
        {
            Unknown = 0,
            List = 1,
            Search = 2
        }
        #region CONSTRUCTORS
        public SPSynchronizer(MMRefreshContext refreshContext, 
            string key, 
            string mapPartTitle, 
            string reporterKeyPath, 
            ref CommandErrors errors)
            :base(reporterKeyPath, ref errors)
        {
            this._logCmdNamd = "ITEMRET";
            this._refreshContext = refreshContext;
            // Worked out once here from the definition type. addSiteSyncOperations reads
            // SyncDefType directly rather than this field, so changing Type does not change which
            // children are queued.
            this._retrieverType = this.getRetrieverType(refreshContext.SyncDef);
            
            this._key = key;
            this._operation = CommandErrors.SPOperation.RetrieveItems;
            this._commandName = Utils.StringFormat(Res.Operation_RefreshMapPart,
                mapPartTitle);
            this._serialExecution = true;
            this._disposeOnSerialEndExecution = false;


        }
        #endregion

        #region PROPERTIES
        public RetrieverType Type
        {
            get
            {
                return this._retrieverType;
            }
            set
            {
                this._retrieverType = value;
            }
        }

        public SortedList<string, List<string>> SynchronizedListIDs
        {
            get
            {
                return this._listsSynchronized;
            }
        }

        public SortedList<string, Site> SPSites
        {
            get
            {
                return this._sitesSynchronized;
            }
        }
        public SortedList<string, SPSiteSearchResults> SearchResults
        {
            get
            {
                return this._searchResults;
            }
        }
        #endregion

        /// <summary>
        /// Returns false only when the base queue reports that its cancellation did not succeed.
        /// </summary>
        protected override bool cancelOperation()
        {
            bool cancelled = true;
            if (!base.cancelOperation())
            {
                cancelled = false;
                //the base function likely logged and handled an error
            }
            return cancelled;
            
        }

        
        /// <summary>
        /// The base start runs first, then the children are queued and executed. An exception is
        /// recorded through handleError and makes the start return false.
        /// </summary>
        protected override bool startExecution()
        {
            // first, instantiate sitesynchronizers for each of the site connections
            // add each to its own queue
            base.startExecution();

            bool success = false;
            try
            {
                success = true;
                //This call executes the operations it adds, not starting execution, but stays
                //alive and listening for the completed events fro the subcommands.
                success = addSiteSyncOperations();
            }
            catch (Exception e)
            {
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true, false);
                return false;
            }
            return success;
        }

        /// <summary>
        /// Called per finished child with that child's key. A successful synchronizer contributes
        /// its ListsSynchronized, and a successful searcher contributes an SPSiteSearchResults
        /// pairing its site with its hits. Failed children add nothing. The base call is always
        /// made afterwards, whatever the child type.
        /// </summary>
        protected override void childCommandCompleted(string key)
        {
            SPCommand aCommand = this._commands[key] as SPCommand;
            if (aCommand != null && aCommand is SPSiteSynchronizer)
            {
                SPSiteSynchronizer aSiteSync = aCommand as SPSiteSynchronizer;
                if (aSiteSync.Success && 
                    !this._listsSynchronized.ContainsKey(key))
                {
                    this._listsSynchronized.Add(key, aSiteSync.ListsSynchronized);
                }
            }
            else if (aCommand != null && aCommand is SPSiteSearcher)
            {
                SPSiteSearcher aSiteSearcher = aCommand as SPSiteSearcher;
                
                if (aSiteSearcher.Success)
                {
                    SPSiteSearchResults results = new SPSiteSearchResults(aSiteSearcher.SPSite,
                        aSiteSearcher.SearchResults);
                    // The key is the site URI string, which addSiteSyncOperations has already made
                    // unique, so each searcher adds at most one entry here.
                    this._searchResults.Add(aSiteSearcher.Key, results);
                }
            }
            base.childCommandCompleted(key);
        }

        
        /// <summary>
        /// A SharePointSearch definition maps to Search, and every other definition type maps to
        /// List.
        /// </summary>
        private RetrieverType getRetrieverType(SyncDefinition syncDef)
        {
            
            if (syncDef.SyncDefType == SyncDefinitionType.SharePointSearch)
            {
                return RetrieverType.Search;
            }
            else
            {
                return RetrieverType.List;
            }
         
            
        }

        #region PRIVATE METHODS
        /// <summary>
        /// Returns false only when an exception escapes the loop or the execution call. Sites that
        /// cannot be resolved are reported and skipped, and do not change the return value.
        /// </summary>
        private bool addSiteSyncOperations()
        {
            bool success = true;
            try
            {
                SPSiteConnections siteConnections = this._refreshContext.SyncDef.SiteConnections;
                reportMessage("Creating Site Synchronizers.");
                    // for each site, add a sub command that obtains and merges data in the map
                foreach (SPSiteConnection aSiteConnection in siteConnections.Items)
                {
                    reportMessage("Creating Site Synchronizer for URL " + aSiteConnection.SiteUrl);
                    Site aSite = SPUtils.GetGALVOMEXSite(GALVOMEXLogReporter.SubReporter, aSiteConnection);
                    // An unresolved site is recorded as a CantGetSite error carrying its URL, and
                    // the loop moves on to the next connection.
                    if (aSite == null)
                    {
                        handleError(CommandErrors.ErrorCode.CantGetSite, "", new object[]{aSiteConnection.SiteUrl}, true, false);
                        continue;
                    }
                    //This is to patch the problem with regards to the site url being stored with or 
                    //without a trailing slash
                    if (this._sitesSynchronized.ContainsKey(SPUtils.GetSiteUriString(aSite)))
                    {
                        //Skipping duplicates
                        continue;
                    }
                    // Registering the URI string here means that if two connections resolve to the
                    // same string, only the first one gets a child command.
                    this._sitesSynchronized.Add(SPUtils.GetSiteUriString(aSite), aSite);
                    string displayName = aSite.DisplayName;
                    // Every child gets the same reporter key path: the parent path with this
                    // command's key appended, which places its progress under this command.
                    string objectKeyPath = NestedActivityReporter.AppendKey(
                        this._parentReporterKeyPath, this._reporterKey);
                    if (this._refreshContext.SyncDef.SyncDefType == SyncDefinitionType.SharePointSearch)
                    {
                        //Pass each connection to the syncer 
                        SPSiteSearcher aSearchRetriever =
                            new SPSiteSearcher(aSite,
                            this._refreshContext,
                            objectKeyPath,
                            ref this._errors);
                        // The child's key is the same URI string used in _sitesSynchronized, so
                        // childCommandCompleted can key the search results by site.
                        aSearchRetriever.Key = SPUtils.GetSiteUriString(aSite);
                        reportMessage("Adding Site Searcher to queue",
                                ReporterMessageType.Standard);
                        this.addToCommandQueue(aSearchRetriever);

                    }
                    else
                    {
                        //Pass each connection to the syncer 
                        SPSiteSynchronizer aSiteSynchronizer =
                            new SPSiteSynchronizer(aSite,
                            this._refreshContext,
                            objectKeyPath,
                            ref this._errors);
                        // The synchronizer's key is the site URI string, which becomes the key of
                        // its entry in SynchronizedListIDs.
                        aSiteSynchronizer.Key = SPUtils.GetSiteUriString(aSite);
                        reportMessage("Adding Site Synchronizer to queue",
                                ReporterMessageType.Standard);
                        this.addToCommandQueue(aSiteSynchronizer);
                        
                    }
                    
                    

                }
                reportMessage("Executing Site Synchronizers");
                // The children start only after every connection has been processed, so the whole
                // queue is complete before any child runs.
                executeSubCommands();
                
            }
            catch (Exception e)
            {
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true, false);
                success = false;
            }
            return success;
        }

        /// <summary>
        /// The base is disposed first. After that, SPSites and SearchResults return null, so
        /// callers must read the results before disposal.
        /// </summary>
        protected override void dispose()
        {
            
            base.dispose();
            this._sitesSynchronized = null;
            this._searchResults = null;
            
        }
        #endregion
    }
}
