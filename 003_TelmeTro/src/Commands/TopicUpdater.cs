/*
 * Refreshes one map topic from the SP list item it is linked to, as a command run by the SPCommand
 * machinery. startExecution finds the topic again by its stored guid and marks it busy. When no
 * item was passed in, it starts an SPItemRetriever to fetch the list and item; when both were
 * passed in, it goes straight on to transactionPerformUpdate. Once an item is known, PerformUpdate
 * finds the topic in the target document and calls the static UpdateTopicFromSP, which sets the
 * topic type, translates the item's fields, writes the link attributes, resets the task and marks
 * the topic read or unread. endExecution turns the command result into a topic variation, and map
 * edits are wrapped in calls that switch the application's event handlers off and back on under
 * this command's _key.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Xml.XPath;
using System.Xml.Serialization;

using Microsoft.Win32;

using Elnerex.MindManager.Interop;

using TelmeTro.Data;
using TelmeTro.Utilities;

using DraraVan;
using System.Collections.Specialized;
using DraraVan.Connectors;
using DraraVan.Columns;
using DraraVan.Utilities;

using StringDictionary = System.Collections.Specialized.StringDictionary;
using File = System.IO.File;


namespace TelmeTro.Commands
{
    /// <summary>
    /// A command which updates a topic from a SharePoint item.
    /// This command runs the update asyncronously.
    /// </summary>
    /// 
    #region TopicUpdater

    public partial class TopicUpdater : SPCommand
    {
        #region fields

        /// <summary>
        /// Created in startExecution only when no item was supplied. Its finished event carries the
        /// update on, and cancelOperation forwards cancellation to it.
        /// </summary>
        private SPItemRetriever _spItemRetriever = null;
        private Item _spItem = null;
        private List _spList = null;
        private Topic _itemTopic = null;
        /// <summary>
        /// Kept apart from _itemTopic so that startExecution can find the topic again by guid among
        /// the document's SP topics.
        /// </summary>
        private string _itemTopicGuid = "";
        private Document _itemTopicDocument = null;
        private string _siteListPath = "";
        private string _spFolderPath = "";
        /// <summary>
        /// SetTopicSPProperties writes this back onto the topic, and the first constructor reads it
        /// from the topic's own attribute.
        /// </summary>
        private string _spaiMapPartGuid = "";
        private SortedList<String, BaseColumn> _listSchema = null;
        private List<FieldSwitch> _fieldSwitches = null;
        /// <summary>
        /// Holds the delegate attached to the retriever's ExecutionFinished event.
        /// </summary>
        private ExecutionFinishedEventHandler _itemRetrieverFinished = null;
        private SortedList<string, SPCommand> _rtfConverters = new SortedList<string, SPCommand>();
        private SortedList<string, Topic> _rtfTopics = new SortedList<string, Topic>();
        private bool _displayRefreshIcon = false;

        #endregion

        #region constructors

        // TopicUpdater used when it is the first action in the command chaing.
        public TopicUpdater(Topic itemTopic, ref CommandErrors errors)
        {
            // The list, item, schema and field switches stay null here.
            // _spItemRetriever_ExecutionFinished fills them once the retriever has fetched the
            // item.
            _itemTopic = itemTopic;
            _itemTopicGuid = _itemTopic.Guid;
            _itemTopicDocument = itemTopic.Document;
            
            _spContext = MMUtils.GetSPContext(itemTopic);
            
            _spFolderPath = _spContext.FolderPath;

            _spaiMapPartGuid = TelmeTro.MMHelpers.MMTopic.GetTopicAttrVal(itemTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.SpaiMapPartGuid);
            // The key is the topic guid with the current tick count appended, so two updaters for
            // the same topic get different keys. It tags every enable/disable call on the event
            // handlers.
            _key = itemTopic.Guid + DateTime.Now.Ticks;
            _errors = errors;
        }

        // TopicUpdater used when it is not the first action in the command chain.
        public TopicUpdater(Topic itemTopic, List spList, Item spItem, string spFolderPath, List<FieldSwitch> fieldSwitches, string spaiMapPartGuid, SharePointContext spContext, ref CommandErrors errors)
        {
            // Because _spItem is set here, startExecution skips the retriever and goes straight to
            // transactionPerformUpdate.
            _spItem = spItem;
            _spList = spList;
            _itemTopic = itemTopic;
            _itemTopicGuid = itemTopic.Guid;
            _itemTopicDocument = itemTopic.Document;
            _siteListPath = SPUtils.CreateSharePointPath(_spList);
            _spFolderPath = spFolderPath;
            _spaiMapPartGuid = spaiMapPartGuid;
            _listSchema = _spList.Schema;
            _spContext = spContext;
            _fieldSwitches = fieldSwitches;
            _key = itemTopic.Guid + DateTime.Now.Ticks;
            _errors = errors;
        }

        #endregion

        /// <summary>
        /// Null until the retriever has returned an item, unless the second constructor supplied
        /// one. dispose releases and clears it.
        /// </summary>
        public Item SPItem
        {
            get
            {
                return this._spItem;
            }
        }

        public bool DisplayRefreshIcon
        {
            get
            {
                return this._displayRefreshIcon;
            }
            set {
                _displayRefreshIcon = false;
            }
        }

        #region perform update

        /// <summary>
        /// Performs the update of a list item.
        /// </summary>
        public void PerformUpdate(IDocument doc) {

            // A document that cannot be edited is left as it is, and the command still ends as
            // successful.
            if (doc.IsEditable) {
                // Event handlers are switched off under this command's key so the topic edits
                // below do not trigger the application's own topic handlers.
                MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(false, this._key);

                Topic _targetTopic = null;

                string txtErrorMessage = Res.ErrMsg_UpdatingTopicFromSP;

                try {

                    // The topic is looked up by guid in the given document, so the edits land on
                    // that document's own topic object. If no topic is found, the command ends as
                    // failed.
                    _targetTopic = (Topic)doc.Range(MmRange.mmRangeAllTopics).FindByGuid(_itemTopic.Guid);

                    if (_targetTopic != null) {

                        UpdateTopicFromSP(_targetTopic, _spList, _spItem, _spFolderPath, _fieldSwitches, _spaiMapPartGuid, _spContext, new ReportMessageCallback(reportMessage), new HandleItemErrorCallback(handleItemError), ref _errors);
                        // Handlers are switched back on before endExecution, which turns them off
                        // and on again around the variation change. They are then switched off
                        // once more for the description step.
                        MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(true, this._key);

                        endExecution(CommandResult.Successful);

                        MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(false, this._key);
                        convertDescriptionRTF(_targetTopic, _spItem);
                    }
                    else {
                        endExecution(CommandResult.Failed);
                    }
                }
                catch (Exception ex) {
                    // Any exception is reported against the item through handleItemError, with the
                    // generic update message in front.
                    handleItemError(_spItem, txtErrorMessage + "  " + ex.Message);
                }
                finally {
                    if (_targetTopic != null) {
                        // Only the reference returned by FindByGuid is released here; _itemTopic
                        // is not touched.
                        ComUtilities.Release(_targetTopic);
                    }
                    // The finally block re-enables handlers whether the update succeeded, failed
                    // or threw.
                    MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(true, this._key);
                }
            }
            else {
                this.endExecution(CommandResult.Successful);
            }
        }

        /// <summary>
        /// Performs the update of a SP item as a topic in MindManager.
        /// </summary>
        /// <param name="itemTopic">Topic to update</param>
        /// <param name="spList">Item's SharePoint list</param>
        /// <param name="spItem">Item to update topic from</param>
        /// <param name="spFolderPath">Folder path to use if item is a SP folder</param>

        public static bool UpdateTopicFromSP(Topic itemTopic, List spList, Item spItem, string spFolderPath, List<FieldSwitch> fieldSwitches, string spaiMapPartGuid, SharePointContext spContext, ReportMessageCallback reportMessage, HandleItemErrorCallback handleItemError, ref CommandErrors errors) {
            
            // Static, so it can run with any topic, list and item plus the two callbacks. The
            // result comes from TranslateFromSP, or is false if any step throws. Steps run in this
            // order: marker group, topic type, field translation, attributes, task reset, read
            // state, thumbnail, then hiding the data container.
            bool _result = true;
            DraraVan.Connectors.List.ListTypes _spListType;
            string _qualifiedServerId = "";
            string _siteListPath = "";
            Document itemTopicDocument = null;
            Task t = null;
            DataContainer dc = null;

            // The qualified server ID combines the list ID with the item, and SetTopicSPProperties
            // stores it on the topic.
            _qualifiedServerId = SPUtils.CreateQualifiedServerID(spList.ID, spItem);
            _siteListPath = SPUtils.CreateSharePointPath(spList);
            SortedList<String, BaseColumn> _listSchema = spList.Schema;
            string txtErrorMessage = Res.ErrMsg_UpdatingTopicFromSP;
            MapMarkerGroup siteListMarkerGroup = null;

            try {
                _spListType = SPUtils.GetListType(spList);

                // Each reportElapsed call records, under the given label, the time taken by the
                // step just before it.
                TelmeTro.Utilities.Metrics met = new TelmeTro.Utilities.Metrics();
                 
                itemTopicDocument = itemTopic.Document;

                // The site/list marker group is created in the topic's document, and
                // UpdateSPItemTopicType places the topic's location under it.
                siteListMarkerGroup = TelmeTro.MMHelpers.MMTopic.CreateSiteListMarker(itemTopicDocument, _siteListPath);
                met.reportElapsed("SiteListMarkerGroupCreation");

                reportMessage(String.Format("Starting item translate  for topic '{0}'.", itemTopic.Title.Text));

                TopicUpdater.UpdateSPItemTopicType(itemTopic, spList, spItem, _listSchema, _siteListPath, siteListMarkerGroup, reportMessage, handleItemError);

                met.reportElapsed("UpdateItemTopics");

                _result = MMSPTranslator.TranslateFromSP(itemTopic, spItem, fieldSwitches, _listSchema, _spListType, spContext, ref errors);
                
                met.reportElapsed("TranslateFromSP");

                // The last argument marks the topic as not being an SP folder.
                TopicUpdater.SetTopicSPProperties(itemTopic, spList, spItem, spaiMapPartGuid, _qualifiedServerId, spFolderPath, false);
                met.reportElapsed("SetTopicProperties");

                t = itemTopic.Task;
                // Duration and effort on the topic's task are set to zero on every refresh.
                t.DurationInHours = 0;
                t.SetEffort(MmDurationUnit.mmDurationUnitMinute, 0);

                // An item counts as unread when it was created less than 24 hours ago; see
                // IsListItemUnread.
                if (TopicUpdater.IsListItemUnread(spItem))
                {
                    met.reportElapsed("MarkUnread");

                    TelmeTro.MMHelpers.MMTopic.MarkUnread(itemTopic);
                }
                else {
                    met.reportElapsed("MarkRead");

                    TelmeTro.MMHelpers.MMTopic.MarkRead(itemTopic);
                }

                // Thumbnails are only looked for when the list is an image list.
                if (_spListType == DraraVan.Connectors.List.ListTypes.Images) {
                    TopicUpdater.AssignThumbnailToTopic(spList, spItem, spFolderPath, itemTopic, handleItemError);
                }
                
                dc = itemTopic.DataContainer;
                // The data container is hidden here, and finally hides it again before releasing
                // it.
                dc.Visible = false;
            }
            catch (System.Exception e) {
                handleItemError(spItem, txtErrorMessage + "  " + e.Message);
                _result = false;
            }
            finally {

                // The finally block releases the COM objects obtained during this call. itemTopic
                // belongs to the caller and is not released.
                if (dc != null) {
                    dc.Visible = false;
                    ComUtilities.Release(dc);
                }

                if (siteListMarkerGroup != null) {
                    ComUtilities.Release(siteListMarkerGroup);
                }

                if (itemTopicDocument != null) {
                    ComUtilities.Release(itemTopicDocument);
                }

                if (t != null) {
                    ComUtilities.Release(t);
                }
            }
            return _result;
        }

        #endregion

        #region misc topic updates

        private void convertDescriptionRTF(Topic aTopic, Item spItem) {
        }


        /// <summary>
        /// Only CreatedOn is compared with the local clock. An item created 23.5 hours ago gives
        /// true; one created exactly 24 hours ago or earlier gives false. A CreatedOn in the future
        /// gives a negative age and also true.
        /// </summary>
        public static bool IsListItemUnread(BaseConnector spListItem) {
            
            bool wasModified = false;
            TimeSpan itemAge = DateTime.Now.Subtract(spListItem.CreatedOn);

            if (itemAge.TotalHours < 24) {
                wasModified = true;
            }
            return wasModified;
        }
        
        /// <summary>
        /// Builds a local path from the thumbnail folder, the list's display name and the part of
        /// the item's file reference that follows the list's folder URL, with forward slashes
        /// turned into backslashes. For example, reference '/s/Pics/a/b.jpg' with folder URL
        /// '/s/Pics' gives '\a\b.jpg', which is appended after the folder, a backslash and the
        /// display name. An image is added only if that file exists, and any exception goes to
        /// handleItemError with the image message.
        /// </summary>
        public static void AssignThumbnailToTopic(List spList, Item spItem, string spFolderPath, Topic aTopic, HandleItemErrorCallback handleItemError) {
            
            try {

                string _imgPath = "";
                int _startPos = spItem.FileReference.IndexOf(spList.FolderRelativeUrl);
                _startPos = _startPos + spList.FolderRelativeUrl.Length;
           
                string relativeFilePath = spItem.FileReference.Substring(_startPos);
                relativeFilePath = relativeFilePath.Replace("/", "\\");

                StringBuilder sb = new StringBuilder();
                sb.Append(SPUtils.GetThumbnailDir(spList));
                sb.Append("\\");
                sb.Append(spList.DisplayName);
                sb.Append(relativeFilePath);

                _imgPath = sb.ToString();

                if (!Utils.IsBlank(_imgPath) && File.Exists(_imgPath))
                {
                    aTopic.CreateImage(_imgPath);
                }
            }
            catch (System.Exception e)
            {
                handleItemError(spItem, Res.ErrMsg_AssigningTopicImage + "  " + e.Message);
            }
        }

        /// <summary>
        /// Writes nine attributes that link the topic back to its site, list and item. The first
        /// constructor reads back the SpaiMapPartGuid written here, and IsFolder is stored as the
        /// bool's text.
        /// </summary>
        public static void SetTopicSPProperties(Topic aTopic, List spList, Item spItem, string spaiMapPartGuid, string qualifiedServerID, string folderPath, bool IsFolder) {

            TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(aTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.SiteURL, SPUtils.GetSiteUriString(spList.Container as Site));
            TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(aTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.ListID, spList.ID);
            TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(aTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.ListType, SPUtils.GetListType(spList).ToString());
            TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(aTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.QualifiedServerID, qualifiedServerID);
            TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(aTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.ServerID, spItem.ID);
            TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(aTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.ItemURL, SPUtils.GetIdentityUri(spItem));
            TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(aTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.FolderPath, folderPath);
            TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(aTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.SpaiMapPartGuid, spaiMapPartGuid);
            TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(aTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.IsSPFolder, IsFolder.ToString());
        }

        /// <summary>
        /// Sets the topic's read-only state, hyperlink, control strips, business type, location and
        /// image from the item. txtErrorMessage is changed before the later steps so that a failure
        /// is reported with the message for that step. A null topic returns false without reporting
        /// anything.
        /// </summary>
        public static bool UpdateSPItemTopicType(Topic aTopic, List spList, Item spItem, SortedList<String, BaseColumn> schema, string siteListPath, MapMarkerGroup siteListMarkerGroup, ReportMessageCallback reportMessage, HandleItemErrorCallback handleItemError) {
            
            bool result = true;
            string txtErrorMessage = Res.ErrMsg_UpdatingTopicFromSP;
            BusinessTopic _aBusinessTopic = null;
            DataContainer dc = null;

            try {
                if (aTopic == null) {
                    return false;
                }

                dc = aTopic.DataContainer;

                List.ListTypes SPlistType = SPUtils.GetListType(spList);
                reportMessage("Setting topic field enabled states");
                MMUtils.SetItemTopicReadOnlyState(aTopic, true, SPUtils.GetListType(spList));

                txtErrorMessage = Res.ErrMsg_CreatingTopicHyperlink;
                reportMessage("Setting topic SharePoint hyperlinks.");
                TelmeTro.MMHelpers.MMTopic.SetTopicHyperlink(aTopic, spItem, SPlistType);
                // The external control strip type is removed from the topic once the hyperlink has
                // been set.
                aTopic.RemoveControlStripType(TelmeTro.MMHelpers.SPAIControlStrips.GetExternalSPControlStripUri());

                reportMessage("Setting topic business type.");
                _aBusinessTopic = aTopic.BusinessTopic;
                _aBusinessTopic.BusinessTypeUri = SPLinkedBusinessTopic.GetSPAIResultBusinessTopicUri();

                reportMessage("Updating topic SharePoint location information.");
                // Places the topic's location information under the site/list marker group passed
                // in by the caller.
                TelmeTro.MMHelpers.MMTopic.UpdateTopicSharePointLocation(aTopic, siteListPath, siteListMarkerGroup);

                txtErrorMessage = String.Format("{0}  ", Res.ErrMsg_AssigningTopicImage);
                TelmeTro.MMHelpers.MMTopic.SetTopicImage(spList, spItem, aTopic);

            }
            catch (System.Exception e) {
                handleItemError(spItem, txtErrorMessage + "  " + e.Message);
                result = false;
            }
            finally {
                // The data container is hidden before release, as in UpdateTopicFromSP.
                if (dc != null) {
                    dc.Visible = false;
                    ComUtilities.Release(dc);
                }
                if (_aBusinessTopic != null) {
                    ComUtilities.Release(_aBusinessTopic);
                }
            }

            return result;
        }

        #endregion

        #region startup / shutdown

        /// <summary>
        /// Walks the document's SP topics looking for the stored guid. Each topic passed over is
        /// released, while the match replaces _itemTopic and is kept. If nothing matches,
        /// _itemTopic stays as the constructor set it.
        /// </summary>
        protected override bool startExecution() {

            List<Topic> spTopics = MMUtils.GetSPTopics(_itemTopicDocument);

            foreach (Topic aTopic in spTopics) {
                
                if (aTopic.Guid == _itemTopicGuid) {
                    _itemTopic = aTopic;
                    break;
                }
                ComUtilities.Release(aTopic);
            }


            
            // The base result is returned whichever path is taken below.
            bool started = base.startExecution();

            try {

                MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(false, this._key);

                // Shows the busy variation with the refresh text while the item is fetched and
                // applied; endExecution later replaces it.
                TelmeTro.MMHelpers.TopicVariation.SetVariation(_itemTopic, MMUtils.SPMapPartVariation.Busy, Res.ActivityText_RefreshLinkedText);
            }
            finally {
                MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(true, this._key);
            }

            // With no item, the retriever runs and _spItemRetriever_ExecutionFinished carries the
            // work on. Otherwise the update runs at once.
            if (_spItem == null) {
                _spItemRetriever = new SPItemRetriever(MMUtils.GetMapIdentifier(_itemTopicDocument), _itemTopic.Guid, MMAppContext.Instance.MMApp, _key, _itemTopic.Title.Text, null, false, _errors);
                _itemRetrieverFinished = new ExecutionFinishedEventHandler(_spItemRetriever_ExecutionFinished);
                _spItemRetriever.ExecutionFinished += this._itemRetrieverFinished;
                _spItemRetriever.Execute();
            }
            else {
                transactionPerformUpdate();
            }
            return started;
        }

        /// <summary>
        /// Maps the result to a topic variation. Failed with an ItemDoesNotExist error gives
        /// Deleted, any other Failed gives Error, Cancelled gives Cancel and Successful gives
        /// Normal. base.endExecution sits in finally, so it runs even if setting the variation
        /// throws.
        /// </summary>
        protected override void endExecution(CommandResult result) {

            MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(false, this._key);

            try {
                
                if (result == CommandResult.Failed) {
                    if (_errors.ContainsError(CommandErrors.ErrorCode.ItemDoesNotExist)) {
                        TelmeTro.MMHelpers.TopicVariation.SetVariation(_itemTopic, MMUtils.SPMapPartVariation.Deleted);
                    }
                    else {
                        TelmeTro.MMHelpers.TopicVariation.SetVariation(_itemTopic, MMUtils.SPMapPartVariation.Error);
                    }
                    
                }
                else if (result == CommandResult.Cancelled) {
                    TelmeTro.MMHelpers.TopicVariation.SetVariation(_itemTopic, MMUtils.SPMapPartVariation.Cancel);
                }
                else if (result == CommandResult.Successful) {
                    TelmeTro.MMHelpers.TopicVariation.SetVariation(_itemTopic, MMUtils.SPMapPartVariation.Normal);
                }
            }
            finally {
                MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(true, this._key);
                base.endExecution(result);
            }
        }

        /// <summary>
        /// Disposes the base first, then the retriever, then releases the list and item COM
        /// objects. The fields are nulled so a repeat call does not release them again, and
        /// exceptions are logged rather than rethrown.
        /// </summary>
        protected override void dispose() {

            try {
                base.dispose();
                disposeItemRetriever();
                disposeRTFConverter();

                if (_spList != null) {
                    ComUtilities.Release(_spList);
                }
                if (_spItem != null) {
                    ComUtilities.Release(_spItem);
                }
                _spList = null;
                _spItem = null;
            }
            catch (System.Exception e) {
                Logging.LogException(e, "Error disposing Item Updater");
            }
        }

        /// <summary>
        /// The retriever and the base are both asked to cancel even if the retriever refuses. False
        /// is returned if either reports failure.
        /// </summary>
        protected override bool cancelOperation() {

            bool result = true;

            if (_spItemRetriever != null ) {
                if (!_spItemRetriever.Cancel())
                    result = false;
            }
            

            if (!base.cancelOperation()) {
                result = false;
            }

            return result;
        }

        #endregion

        #region event handlers

        /// <summary>
        /// Runs when the retriever finishes. Cancellation and failure end the command directly, and
        /// a null item raises ItemDoesNotExist. Otherwise the list, schema, path and field switches
        /// are taken from the retriever before the update runs. Exceptions are reported as a
        /// GetLists error carrying the message.
        /// </summary>
        private void _spItemRetriever_ExecutionFinished(object Sender) {
            
            try {
                if (_spItemRetriever.Cancelled) {
                    endExecution(CommandResult.Cancelled);
                }
                else if (!_spItemRetriever.Success) {
                    endExecution(CommandResult.Failed);
                }
                else {
                    _spItem = _spItemRetriever.SPItem;
                    _spList = _spItemRetriever.SPList;

                    if (_spItem == null) {
                        this.handleError(CommandErrors.ErrorCode.ItemDoesNotExist);
                    }
                    else {
                        _listSchema = _spItemRetriever.SPList.Schema;
                        _siteListPath = SPUtils.CreateSharePointPath(_spList);
                        _fieldSwitches = _spItemRetriever.SPList.FieldSwitches;

                        transactionPerformUpdate();
                    }
                }
            }
            catch (System.Exception e) {
                this.handleError(CommandErrors.SPOperation.GetLists, CommandErrors.ErrorCode.Unknown, e.Message, _spContext);
            }
            finally {
                // Whatever happened above, the topic and document references are released and
                // cleared once the update step has run.
                if (_itemTopic != null) {
                    ComUtilities.Release(_itemTopic);
                }
                _itemTopic = null;

                if (_itemTopicDocument != null) {
                    ComUtilities.Release(_itemTopicDocument);
                }
                _itemTopicDocument = null;
            }
        }

        #endregion

        #region support (in begin/end exec, cancel and dispose

        /// <summary>
        /// Returns false only when Dispose threw. In that case the error is logged and the field
        /// keeps its reference.
        /// </summary>
        private bool disposeItemRetriever() {

            bool result = true;
            try {
                if (_spItemRetriever != null) {
                    _spItemRetriever.Dispose();
                    _spItemRetriever = null;
                }
            }
            catch (System.Exception e) {
                result = false;
                Logging.LogException(e, "Error disposing the Item retriever in the TopicUpdater.");
            }

            return result;
        }

        private bool disposeRTFConverter() {

            bool result = true;

            return result;
        }

        #endregion

        #region description rtf conversion

        private void _rtfConverter_ExecutionFinished(object Sender) {
        }

        #endregion
    }

    #endregion
}
