/*
 * Runs as a chain of asynchronous calls. startExecution connects through SPConnector, and its
 * finish handler starts the steps: optional site information, optional sub-sites, then for each
 * queued site its lists, its members and then each selected list, one read at a time. One
 * delegate, _siteCallback, is attached to whichever site event the current step waits for, and
 * _step tells site_StepCompleted which step has just ended; list reads come back through
 * _listReadCallback. When _listsToRead runs out, readNextList falls back to readNextSite, and
 * readNextSite ends the command successfully once _sitesToRead is empty. Each list read goes
 * either into CollectedItems or into topics through UpdateItemTopics, and its ID into
 * ListsSynchronized.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Elnerex.MindManager.Interop;
using DraraVan.Connectors;
using TelmeTro.Data;
using TelmeTro.ErrorsAndReporting;
using TelmeTro.MMHelpers;

namespace TelmeTro.Commands
{
    /// <summary>
    /// Reads one site for a map part: tests the connection, reads the site's information and its
    /// sub-sites when asked, gets the lists and members of the site (and of its sub-sites), reads
    /// the items of the lists the definition selects and brings them into the map part's topics,
    /// one list at a time. Each step starts from the completion event of the one before.
    /// </summary>
    public class SPSiteSynchronizer : SPCommand
    {
        /// <summary>
        /// The root site: it receives the information and sub-site calls, and queueSites starts
        /// from it.
        /// </summary>
        private Site _site;
        /// <summary>
        /// Supplies the definition (query, sub-site and list selection), the target topic and the
        /// topic sets. It stays null after the parameterless constructor; then isListSelected
        /// queues no list, so readNextList never reaches the query.
        /// </summary>
        private MMRefreshContext _refreshContext;
        private SPConnector _spConnector;
        /// <summary>
        /// False by default; the full constructor sets it to true.
        /// </summary>
        private bool _getSiteInformation = false;
        private bool _includeSubsites = false;
        /// <summary>
        /// Passed to GetSubSites along with SubSiteLimit.
        /// </summary>
        private bool _recurseSubsites = true;
        /// <summary>
        /// When false, readNextSite ends the command at once, so no lists or items are read.
        /// </summary>
        private bool _getSiteChildren = true;
        private bool _syncLists = true;
        private List<string> _listsSynchronized = new List<string>();
        private List<Item> _collectedItems = null;
        /// <summary>
        /// Sites and lists still to read; one site's selected lists are read in full before the
        /// next site is dequeued.
        /// </summary>
        private Queue<Site> _sitesToRead = new Queue<Site>();
        private Queue<List> _listsToRead = new Queue<List>();
        /// <summary>
        /// Kept so that disconnectGalvomex can detach the handlers from the site and list still in
        /// progress.
        /// </summary>
        private Site _currentSite;
        private List _currentList;
        /// <summary>
        /// Each handler is held in one field, so it is attached and detached through the same
        /// delegate.
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _siteCallback;
        private BaseConnector.DraraVanSharePointCallback _listReadCallback;

        /// <summary>
        /// Which asynchronous call the shared site callback is answering; Members is always asked
        /// for right after Lists.
        /// </summary>
        private enum Step { Connection, Information, SubSites, Lists, Members }
        private Step _step = Step.Connection;

        /// <summary>Recursive sub-site reads go this deep at most.</summary>
        private const int SubSiteLimit = 10;

        /// <summary>
        /// Leaves the site and refresh context unset; the properties fill in the rest.
        /// </summary>
        public SPSiteSynchronizer()
        {
            _logCmdNamd = "SITESYNC";
            _operation = CommandErrors.SPOperation.SyncSite;
            _siteCallback = site_StepCompleted;
            _listReadCallback = list_ReadCompleted;
        }

        public SPSiteSynchronizer(Site site, MMRefreshContext refreshContext, string reporterKeyPath, ref CommandErrors errors)
            : base(reporterKeyPath, ref errors)
        {
            _logCmdNamd = "SITESYNC";
            _operation = CommandErrors.SPOperation.SyncSite;
            _siteCallback = site_StepCompleted;
            _listReadCallback = list_ReadCompleted;
            _site = site;
            _refreshContext = refreshContext;
            // the site's title names its grouping topic
            _getSiteInformation = true;
            // Sub-sites follow the definition; RecurseSubsites keeps its default of true.
            _includeSubsites = refreshContext.SyncDef.IncludeSubSites;
            _spContext = new SharePointContext(site);
            _commandName = Utils.StringFormat(Res.Operation_RefreshMapPart, site.DisplayName);
        }

        #region properties

        public Site Site
        {
            get { return _site; }
            set { _site = value; }
        }

        public bool GetSiteInformation
        {
            get { return _getSiteInformation; }
            set { _getSiteInformation = value; }
        }

        public bool IncludeSubsites
        {
            get { return _includeSubsites; }
            set { _includeSubsites = value; }
        }

        public bool RecurseSubsites
        {
            get { return _recurseSubsites; }
            set { _recurseSubsites = value; }
        }

        public bool GetSiteChildren
        {
            get { return _getSiteChildren; }
            set { _getSiteChildren = value; }
        }

        public bool SyncLists
        {
            get { return _syncLists; }
            set { _syncLists = value; }
        }

        /// <summary>The IDs of the lists whose items were read and brought into the map.</summary>
        public List<string> ListsSynchronized
        {
            get { return _listsSynchronized; }
        }

        /// <summary>When set, the items read are gathered here instead of being written to topics (a search).</summary>
        internal List<Item> CollectedItems
        {
            get { return _collectedItems; }
            set { _collectedItems = value; }
        }

        #endregion

        #region execution

        /// <summary>
        /// Returns whether the connection test started; an exception while setting it up is
        /// reported and counts as not started.
        /// </summary>
        protected override bool startExecution()
        {
            base.startExecution();
            try
            {
                // The connector's reporter key nests under this command's own key.
                _spConnector = new SPConnector(_site, NestedActivityReporter.AppendKey(_parentReporterKeyPath, _reporterKey), ref _errors);
                _spConnector.ExecutionFinished += spConnector_ExecutionFinished;
                return _spConnector.Execute();
            }
            catch (Exception e)
            {
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true, false);
                return false;
            }
        }

        private void spConnector_ExecutionFinished(object sender)
        {
            try
            {
                // Cancellation is checked before success, so a cancelled connection ends as
                // Cancelled rather than as an error.
                if (_spConnector.Cancelled || _cancelled)
                {
                    endExecution(CommandResult.Cancelled);
                }
                else if (!_spConnector.Success)
                {
                    handleError(CommandErrors.ErrorCode.CantGetSite, Res.ErrMsgDetails_UnableToConnect, new object[] { SPUtils.GetSiteUriString(_site) }, true, false);
                }
                else
                {
                    readInformation();
                }
            }
            catch (Exception e)
            {
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true, false);
            }
        }

        /// <summary>
        /// First link of the chain: information, then sub-sites, then the sites' lists.
        /// </summary>
        private void readInformation()
        {
            if (_getSiteInformation)
            {
                _step = Step.Information;
                _site.GetInformationCompleted += _siteCallback;
                reportMessage("Calling GetInformation");
                // If the call did not start, no completion event will come, so callOrFail reports
                // it and the chain goes no further.
                callOrFail(_site.GetInformation());
            }
            else
            {
                readSubSites();
            }
        }

        private void readSubSites()
        {
            if (_includeSubsites)
            {
                _step = Step.SubSites;
                _site.GetSubSitesCompleted += _siteCallback;
                reportMessage("Calling GetSubSites");
                // Sub-sites are asked for at most SubSiteLimit (10) levels deep.
                callOrFail(_site.GetSubSites(_recurseSubsites, SubSiteLimit));
            }
            else
            {
                // Without sub-sites, only the root site is queued.
                _sitesToRead.Enqueue(_site);
                readNextSite();
            }
        }

        /// <summary>The site's information, its sub-sites, then the lists and members of each site come back here.</summary>
        private void site_StepCompleted(object sender)
        {
            // The site whose event fired: the root after the information and sub-site steps,
            // _currentSite after the lists and members steps.
            Site site = sender as Site;
            try
            {
                // The step that fired is not tracked separately, so the handler is removed from
                // all four events.
                site.GetInformationCompleted -= _siteCallback;
                site.GetSubSitesCompleted -= _siteCallback;
                site.GetListsCompleted -= _siteCallback;
                site.GetMembersCompleted -= _siteCallback;
                if (_cancelled)
                {
                    endExecution(CommandResult.Cancelled);
                }
                else if (!site.Success)
                {
                    // The error context is built for the site that failed, not for the root.
                    _spContext = new SharePointContext(site);
                    handleError(CommandErrors.SPOperation.GetSiteInfo, CommandErrors.ErrorCode.Unknown, site.Message, _spContext, null, true, false);
                }
                else if (_step == Step.Information)
                {
                    readSubSites();
                }
                else if (_step == Step.SubSites)
                {
                    // Queues from the root, whose SubSites the completed call has filled. For
                    // example, root R with sub-sites A (child A1) and B gives R, A, A1, B.
                    queueSites(_site);
                    readNextSite();
                }
                else if (_step == Step.Lists && _syncLists)
                {
                    // then its members, read with the lists as SPListsRetriever reads them: the
                    // write-back of the cached lists' topics matches their resources among them
                    _step = Step.Members;
                    site.GetMembersCompleted += _siteCallback;
                    callOrFail(site.GetMembers());
                }
                else
                {
                    // Reached after the members step, or straight after the lists step when
                    // _syncLists is false; readNextList then skips the queued lists and moves to
                    // the next site.
                    foreach (List aList in site.Lists)
                    {
                        if (isListSelected(aList))
                        {
                            _listsToRead.Enqueue(aList);
                        }
                    }
                    readNextList();
                }
            }
            catch (Exception e)
            {
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true, false);
            }
        }

        /// <summary>The site, then its sub-sites, depth first.</summary>
        private void queueSites(Site site)
        {
            _sitesToRead.Enqueue(site);
            if (site.SubSites != null)
            {
                foreach (Site subSite in site.SubSites)
                {
                    queueSites(subSite);
                }
            }
        }

        private void readNextSite()
        {
            // Ends the command when no site is left, or at once when GetSiteChildren is false.
            if (!_getSiteChildren || _sitesToRead.Count == 0)
            {
                _currentSite = null;
                endExecution(CommandResult.Successful);
                return;
            }
            // _step is set before the call so that the callback knows the lists have returned.
            _step = Step.Lists;
            _currentSite = _sitesToRead.Dequeue();
            _currentSite.GetListsCompleted += _siteCallback;
            reportMessage("Calling GetLists for " + _currentSite.DisplayName);
            callOrFail(_currentSite.GetLists());
        }

        private void readNextList()
        {
            if (!_syncLists || _listsToRead.Count == 0)
            {
                readNextSite();
                return;
            }
            _currentList = _listsToRead.Dequeue();
            _currentList.ReadCompleted += _listReadCallback;
            // Without a definition query, the list is read with Read(true); otherwise with the
            // query.
            Query query = _refreshContext.SyncDef.GetQuery();
            reportMessage("Reading list " + _currentList.DisplayName);
            bool started = query == null ? _currentList.Read(true) : _currentList.Read(query);
            // A read that does not start brings no callback, so the handler is removed, the error
            // is reported with false, unlike the site-level errors, and the next list follows at
            // once.
            if (!started)
            {
                _currentList.ReadCompleted -= _listReadCallback;
                handleError(CommandErrors.SPOperation.ReadList, CommandErrors.ErrorCode.Unknown, _currentList.Message, new SharePointContext(_currentList), null, false, false);
                readNextList();
            }
        }

        /// <summary>
        /// A list that can't be read is reported and left out of ListsSynchronized, so its topics are
        /// kept; the other lists go on.
        /// </summary>
        private void list_ReadCompleted(object sender)
        {
            List aList = sender as List;
            try
            {
                // Detached first, so a later read of the same list object does not call this
                // handler twice.
                aList.ReadCompleted -= _listReadCallback;
                if (_cancelled)
                {
                    endExecution(CommandResult.Cancelled);
                    return;
                }
                if (!aList.Success)
                {
                    _spContext = new SharePointContext(aList);
                    handleError(CommandErrors.SPOperation.ReadList, CommandErrors.ErrorCode.Unknown, aList.Message, _spContext, null, false, false);
                }
                else if (_collectedItems != null)
                {
                    // Both branches cache the list and record its ID; only this one keeps the
                    // items instead of writing topics.
                    MMAppContext.Instance.SPCache.AddSPList(aList);
                    _collectedItems.AddRange(aList.Items);
                    _listsSynchronized.Add(aList.ID);
                }
                else
                {
                    MMAppContext.Instance.SPCache.AddSPList(aList);
                    _spContext = new SharePointContext(aList);
                    updateTopics(aList);
                    _listsSynchronized.Add(aList.ID);
                }
            }
            catch (Exception e)
            {
                handleError(CommandErrors.SPOperation.SyncList, CommandErrors.ErrorCode.Unknown, e.Message, _spContext, null, false, false);
            }
            // The next list is read only while the command is still executing; a command ended
            // meanwhile starts no more reads.
            if (_isExecuting)
            {
                readNextList();
            }
        }

        private void callOrFail(bool started)
        {
            if (!started)
            {
                // Every failure to start a site call is reported as CantGetSite with the root
                // site's address, and with true where the per-list errors pass false.
                handleError(CommandErrors.ErrorCode.CantGetSite, "", new object[] { SPUtils.GetSiteUriString(_site) }, true, false);
            }
        }

        /// <summary>
        /// A list's items go into the map in a single transaction of the map part's map.
        /// </summary>
        private void updateTopics(List aList)
        {
            // The transaction belongs to the document of the map part's topic and is not undoable;
            // the topics are written in its Execute handler, against the document it passes in.
            Document doc = _refreshContext.TargetTopic.Document;
            Transaction transaction = doc.NewTransaction(Utils.StringFormat(Res.Operation_RefreshMapPart, _refreshContext.TargetTopic.Text));
            transaction.IsUndoable = false;
            transaction.Execute += delegate (Document pDocument)
            {
                UpdateItemTopics(pDocument, _refreshContext, aList.Items, reportMessage, handleItemError, ref _errors);
            };
            transaction.Start();
        }

        /// <summary>
        /// Each item gets its topic below the grouping topic it belongs in: the topic that already
        /// stands for it (moved there when the grouping changed) or a new one, then updated from the
        /// item. Topics reached are taken off the refresh's orphans. The map's events are off
        /// meanwhile, so that the refresh's own edits are not written back to the items.
        /// </summary>
        public static void UpdateItemTopics(IDocument doc, MMRefreshContext refreshContext, IEnumerable<Item> items,
            ReportMessageCallback reportMessage, HandleItemErrorCallback handleItemError, ref CommandErrors errors)
        {
            // The map part is found again by GUID in the given document; if it is gone, no item is
            // written.
            Topic mapPart = MMUtils.FindTopicByGuid(doc, refreshContext.TargetTopic.Guid);
            if (mapPart == null)
            {
                return;
            }
            // Events are turned off only for the map part, and the finally block turns them back
            // on even when an item throws.
            MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(false, mapPart.Guid);
            try
            {
                // The grouping target topics are made before any item, so GetTargetTopic can place
                // each item under them.
                GroupingManager.CreateFilterTargetTopics(mapPart, refreshContext.SyncGroupings, new SharePointContext(), refreshContext.OrphanedTopicSet);
                foreach (Item spItem in items)
                {
                    List spList = spItem.Container as List;
                    SharePointContext itemContext = new SharePointContext(spList);
                    // The qualified ID combines the list ID and the item; it is the value
                    // findItemTopic looks for in OriginalTopicSet.
                    string qualifiedID = SPUtils.CreateQualifiedServerID(spList.ID, spItem);
                    Topic parent = GroupingManager.GetTargetTopic(mapPart, refreshContext.SyncGroupings, spItem, itemContext, refreshContext.OrphanedTopicSet);
                    Topic itemTopic = findItemTopic(doc, refreshContext.OriginalTopicSet, qualifiedID);
                    // No earlier topic: a new one, titled from the item, is added under the
                    // grouping parent after EnsureNotFlowchart has been called on that parent.
                    if (itemTopic == null)
                    {
                        MMUtils.EnsureNotFlowchart(parent);
                        itemTopic = parent.AddSubTopic(SPUtils.GetItemTitle(spItem, SPUtils.GetListType(spList)));
                    }
                    else if (itemTopic.ParentTopic == null || itemTopic.ParentTopic.Guid != parent.Guid)
                    {
                        // An existing topic with no parent, or with another one, is moved under
                        // the grouping parent.
                        parent.AllSubTopics.Insert(itemTopic);
                    }
                    TopicUpdater.UpdateTopicFromSP(itemTopic, spList, spItem, "", spList.FieldSwitches, mapPart.Guid, itemContext,
                        reportMessage, handleItemError, ref errors);
                    TopicVariation.SetVariation(itemTopic, MMUtils.SPMapPartVariation.Normal, "", false, false);
                    // The topic is taken off the orphans, so it is not treated as an orphan when
                    // the refresh ends.
                    refreshContext.TopicRefreshed(itemTopic.Guid);
                    // Set once any item has been handled, and never reset here.
                    refreshContext.ContentSearchFoundItems = true;
                }
            }
            finally
            {
                MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(true, mapPart.Guid);
            }
        }

        /// <summary>
        /// Linear scan of entries keyed by topic GUID with the qualified ID as value; the first
        /// entry whose topic still exists and is valid wins, and stale entries are skipped.
        /// </summary>
        private static Topic findItemTopic(IDocument doc, Hashtable originalTopics, string qualifiedID)
        {
            foreach (DictionaryEntry entry in originalTopics)
            {
                if ((string)entry.Value == qualifiedID)
                {
                    Topic aTopic = MMUtils.FindTopicByGuid(doc, (string)entry.Key);
                    if (aTopic != null && aTopic.IsValid)
                    {
                        return aTopic;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// The lists the definition names; without any, the lists of its object types; without
        /// those, every list.
        /// </summary>
        private bool isListSelected(List aList)
        {
            if (_refreshContext == null)
            {
                return false;
            }
            SyncDefinition syncDef = _refreshContext.SyncDef;
            // Named lists take precedence: once any is given, object types are not looked at.
            if (syncDef.SiteListViews != null && syncDef.SiteListViews.Count > 0)
            {
                return SPSiteListView.IncludesSPList(syncDef.SiteListViews, aList.ID);
            }
            if (syncDef.ObjectTypes != null && syncDef.ObjectTypes.Count > 0)
            {
                return syncDef.ObjectTypes.Contains(SPUtils.GetListType(aList));
            }
            return true;
        }

        /// <summary>
        /// _cancelled is set even if the connector refuses to cancel, so callbacks still pending
        /// end with Cancelled; the result is false if either the connector or the base refused.
        /// </summary>
        protected override bool cancelOperation()
        {
            bool result = true;
            if (_spConnector != null && _spConnector.IsExecuting && !_spConnector.Cancel())
            {
                result = false;
            }
            _cancelled = true;
            if (!base.cancelOperation())
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Removes the step handlers from the root site and from the site and list in progress,
        /// then clears both current references.
        /// </summary>
        protected override void disconnectGalvomex()
        {
            if (_site != null)
            {
                _site.GetInformationCompleted -= _siteCallback;
                _site.GetSubSitesCompleted -= _siteCallback;
            }
            if (_currentSite != null)
            {
                _currentSite.GetListsCompleted -= _siteCallback;
            }
            if (_currentList != null)
            {
                _currentList.ReadCompleted -= _listReadCallback;
            }
            _currentSite = null;
            _currentList = null;
        }

        /// <summary>
        /// The connector is disposed after the base command and then dropped, so a repeated dispose
        /// skips it.
        /// </summary>
        protected override void dispose()
        {
            base.dispose();
            if (_spConnector != null)
            {
                _spConnector.Dispose();
                _spConnector = null;
            }
        }

        #endregion
    }
}
