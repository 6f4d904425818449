using System;
using System.Collections.Generic;
using Elnerex.MindManager.Interop;
using TelmeTro.Data;
using TelmeTro.MMHelpers;
using TelmeTro.Properties;

namespace TelmeTro.Commands
{
    /// <summary>
    /// Starts and follows the refreshes of map parts and linked topics: a map part refresh runs its
    /// SPSynchronizer, then brings search results into the map, deletes the topics no longer
    /// reached (TopicDeleteQueue) and finishes the part (MapPartFinisher); a linked topic refreshes
    /// through its TopicUpdater. One refresh a topic at a time; the periodic refresh of the options
    /// refreshes the active map.
    /// </summary>
    public class SyncManager
    {
        private static SyncManager _instance;

        private class MapPartRefresh
        {
            public SPSynchronizer Synchronizer;
            public MMRefreshContext Context;
            public CommandErrors Errors;
        }

        private readonly Dictionary<string, MapPartRefresh> _mapPartRefreshes = new Dictionary<string, MapPartRefresh>();
        private readonly Dictionary<string, TopicUpdater> _topicRefreshes = new Dictionary<string, TopicUpdater>();
        private System.Windows.Forms.Timer _periodicTimer;

        private SyncManager()
        {
        }

        public static SyncManager Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SyncManager();
                }
                return _instance;
            }
        }

        #region refresh

        /// <summary>Every map part and stand-alone linked topic of the map.</summary>
        public void RefreshMap(IDocument doc, bool silent)
        {
            RefreshMap(doc, silent, null, true);
        }

        /// <summary>
        /// The map parts of the map, only those using one of the sites when sites are given, and the
        /// stand-alone linked topics when asked.
        /// </summary>
        public void RefreshMap(IDocument doc, bool silent, List<string> siteUrls, bool includeStandAloneTopics)
        {
            if (doc == null || !MMAppContext.Instance.AddInEnabled)
            {
                return;
            }
            foreach (Topic aTopic in MMUtils.GetMapParts(doc, includeStandAloneTopics))
            {
                if (siteUrls != null && !MMTopic.MapPartUsesSiteUrls(aTopic, siteUrls))
                {
                    continue;
                }
                if (MMTopic.IsSPAIMapPart(aTopic))
                {
                    RefreshMapPart(aTopic, silent);
                }
                else
                {
                    RefreshTopic(aTopic);
                }
            }
        }

        /// <summary>The stand-alone linked topics of the map, only those whose item has the address when one is given.</summary>
        public void RefreshStandAloneTopics(IDocument doc, bool silent, string itemUrl)
        {
            if (doc == null || !MMAppContext.Instance.AddInEnabled)
            {
                return;
            }
            foreach (Topic aTopic in MMUtils.GetMapParts(doc, true))
            {
                if (MMTopic.IsStandaloneSynchronizedTopic(aTopic) && (Utils.IsBlank(itemUrl)
                    || MMTopic.DoesTopicHaveHyperlink(aTopic, itemUrl)
                    || MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.ItemEditUrl) == itemUrl
                    || MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.ItemViewUrl) == itemUrl))
                {
                    RefreshTopic(aTopic);
                }
            }
        }

        public void RefreshMapPart(Topic mapPart, bool silent)
        {
            string key = getKey(mapPart);
            if (_mapPartRefreshes.ContainsKey(key) || !MMAppContext.Instance.AddInEnabled)
            {
                return;
            }
            SyncDefinition syncDef = MMUtils.GetSyncDefinition(mapPart, false);
            if (syncDef == null)
            {
                return;
            }
            string title = mapPart.Title.Text;
            MMRefreshContext context = new MMRefreshContext();
            context.SyncDef = syncDef;
            context.TargetTopic = mapPart;
            context.OriginalTopicSet = MMUtils.CreateSPTopicLists(mapPart);
            if (syncDef.PreDefinedGrouping != GroupingManager.PreDefinedGroupingSet.None)
            {
                context.SyncGroupings = GroupingManager.GetPreDefinedGroupingSet(syncDef.SyncDefType);
            }

            setVariation(mapPart, MMUtils.SPMapPartVariation.Busy, Res.ActivityText_RefreshText);
            MMTopic.ClearErrorDetails(mapPart);

            MapPartRefresh refresh = new MapPartRefresh();
            refresh.Errors = new CommandErrors();
            refresh.Context = context;
            refresh.Synchronizer = new SPSynchronizer(context, key, title, "", ref refresh.Errors);
            refresh.Synchronizer.IsSilent = silent;
            refresh.Synchronizer.ExecutionFinished += synchronizer_ExecutionFinished;
            _mapPartRefreshes[key] = refresh;
            refresh.Synchronizer.Execute();
        }

        /// <summary>A linked topic, or each linked topic of a map part, from its item.</summary>
        public void RefreshTopic(Topic aTopic)
        {
            string key = getKey(aTopic);
            if (_topicRefreshes.ContainsKey(key) || !MMAppContext.Instance.AddInEnabled)
            {
                return;
            }
            CommandErrors errors = new CommandErrors();
            TopicUpdater updater = new TopicUpdater(aTopic, ref errors);
            _topicRefreshes[key] = updater;
            updater.ExecutionFinished += delegate (object sender)
            {
                _topicRefreshes.Remove(key);
            };
            updater.Execute();
        }

        /// <summary>Cancels the topic's running refresh; the part shows it was cancelled.</summary>
        public void RemoveFromSync(Topic aTopic)
        {
            string key = getKey(aTopic);
            MapPartRefresh refresh;
            TopicUpdater updater;
            if (_mapPartRefreshes.TryGetValue(key, out refresh))
            {
                refresh.Synchronizer.Cancel(true);
                // a queue whose running child had nothing to cancel does not end by itself
                if (_mapPartRefreshes.ContainsKey(key))
                {
                    finishMapPart(key, refresh, CommandResult.Cancelled);
                }
            }
            else if (_topicRefreshes.TryGetValue(key, out updater))
            {
                updater.Cancel(true);
            }
            else
            {
                setVariation(aTopic, MMUtils.SPMapPartVariation.Cancel, "");
            }
        }

        private void synchronizer_ExecutionFinished(object sender)
        {
            SPSynchronizer synchronizer = (SPSynchronizer)sender;
            MapPartRefresh refresh;
            if (_mapPartRefreshes.TryGetValue(synchronizer.Key, out refresh) && refresh.Synchronizer == synchronizer)
            {
                finishMapPart(synchronizer.Key, refresh, CommandResult.Unknown);
            }
        }

        /// <summary>
        /// Search results into the map, the topics not reached deleted (unless the refresh was
        /// cancelled or failed as a whole, or a search missed a site), then the part's final state.
        /// </summary>
        private void finishMapPart(string key, MapPartRefresh refresh, CommandResult forcedResult)
        {
            _mapPartRefreshes.Remove(key);
            SPSynchronizer synchronizer = refresh.Synchronizer;
            MMRefreshContext context = refresh.Context;
            IDocument doc = context.TargetTopic.Document;
            TopicDeleteQueue deleteQueue = null;
            try
            {
                bool completed = forcedResult == CommandResult.Unknown && !synchronizer.Cancelled && !synchronizer.FatalError;
                if (completed && synchronizer.Type == SPSynchronizer.RetrieverType.Search)
                {
                    foreach (SPSiteSearchResults results in synchronizer.SearchResults.Values)
                    {
                        inTransaction(doc, delegate (Document pDocument)
                        {
                            SPSiteSynchronizer.UpdateItemTopics(pDocument, context, results.Items, delegate (string message) { Logging.Log(message); },
                                delegate (DraraVan.Connectors.Item spItem, string details)
                                {
                                    refresh.Errors.Add(CommandErrors.SPOperation.UpdateMapPartTopics, CommandErrors.ErrorCode.Unknown, details, new SharePointContext(results), null);
                                }, ref refresh.Errors);
                        });
                    }
                }
                if (completed && (synchronizer.Type == SPSynchronizer.RetrieverType.List || synchronizer.SearchResults.Count == synchronizer.SPSites.Count))
                {
                    deleteQueue = new TopicDeleteQueue(context.SyncDef, context.TargetTopic.Guid, context.OrphanedTopicSet, synchronizer.SynchronizedListIDs,
                        synchronizer.Type == SPSynchronizer.RetrieverType.List, "", ref refresh.Errors);
                    inTransaction(doc, deleteQueue.Execute);
                }
                MapPartFinisher finisher = forcedResult == CommandResult.Unknown
                    ? new MapPartFinisher(synchronizer, context, "", ref refresh.Errors)
                    : new MapPartFinisher(forcedResult, context, "", ref refresh.Errors);
                inTransaction(doc, finisher.Execute);
            }
            catch (Exception e)
            {
                UIMessaging.ShowErrorMsg(Res.ErrMsg_RefreshingMapPartGeneral + "  " + e.Message);
            }
            finally
            {
                // The synchronizer and the finisher are left to their finalizers: this runs inside the
                // synchronizer's finished event, and the finisher may still wait for a dialog to close.
                if (deleteQueue != null) deleteQueue.Dispose();
            }
        }

        private static void inTransaction(IDocument doc, ITransactionEvents_ExecuteEventHandler handler)
        {
            Transaction transaction = doc.NewTransaction(Res.ActivityText_RefreshText);
            transaction.IsUndoable = false;
            transaction.Execute += handler;
            transaction.Start();
        }

        private static void setVariation(Topic aTopic, MMUtils.SPMapPartVariation variation, string text)
        {
            MMAppContext.Instance.EventHandlers.DisableTopicEvents(aTopic.Guid);
            try
            {
                TopicVariation.SetVariation(aTopic, variation, text);
            }
            finally
            {
                MMAppContext.Instance.EventHandlers.EnableTopicEvents(aTopic.Guid);
            }
        }

        private static string getKey(Topic aTopic)
        {
            return MMUtils.GetMapIdentifier(aTopic.Document) + MMTopic.QualifiedKeyDelim + aTopic.Guid;
        }

        #endregion

        #region periodic refresh

        /// <summary>When the options enable it, the active map is refreshed every interval (milliseconds).</summary>
        public void InitializePeriodicRefresh()
        {
            DisablePeriodicRefresh();
            if (Settings.Default.PeriodicRefreshEnabled && Settings.Default.PeriodicRefreshInterval > 0)
            {
                _periodicTimer = new System.Windows.Forms.Timer();
                _periodicTimer.Interval = Settings.Default.PeriodicRefreshInterval;
                _periodicTimer.Tick += delegate (object sender, EventArgs e)
                {
                    RefreshMap(MMAppContext.Instance.MMApp.ActiveDocument, true);
                };
                _periodicTimer.Start();
            }
        }

        public void DisablePeriodicRefresh()
        {
            if (_periodicTimer != null)
            {
                _periodicTimer.Stop();
                _periodicTimer.Dispose();
                _periodicTimer = null;
            }
        }

        #endregion
    }
}
