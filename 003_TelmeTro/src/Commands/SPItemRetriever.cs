/*
 * Loads one topic of a map and checks the SharePoint site URL, list ID and item ID stored on it.
 * It then either fetches that item or builds a new Item for the topic's list. startExecution picks
 * the entry into a chain of asynchronous steps: with no list it runs an SPListsRetriever and finds
 * the list by ID, with a list lacking a schema it reads the list, and otherwise it creates or
 * retrieves directly. Each completion handler starts the next step, and the last one stores
 * _spItem and ends the command. dispose releases the COM map and topic, while disconnectGalvomex
 * unsubscribes handlers and clears the list and item.
 */
using System;
using Elnerex.MindManager.Interop;
using TelmeTro.Data;
using TelmeTro.MMHelpers;
using TelmeTro.Utilities;
using System.Collections.Generic;
using DraraVan.Columns;
using DraraVan.Connectors;
using DraraVan.Data;
using DraraVan.Utilities;

namespace TelmeTro.Commands
{
    public class SPItemRetriever : SPCommand
    {
        /// <summary>
        /// Topic GUID and map identifier locate the topic in getTopicSPProperties. When the topic
        /// is synchronized, site URL, list ID, item ID and folder path are overwritten there from
        /// the topic's stored attributes.
        /// </summary>
        private string _topicGuid = "";
        private string _topicMapIdentifier = "";
        private string _siteUrl = "";
        private string _listID = "";
        private string _itemID = "";
        private string _folderPath = "";
        private Site _site;
        /// <summary>
        /// Either supplied by the caller or found by ID after the lists retriever finishes.
        /// getItemCompleted replaces it with the sender of that event.
        /// </summary>
        private List _spList;
        /// <summary>
        /// Kept in step with _spList wherever the list is assigned. readList uses it to choose the
        /// calendar form of Read.
        /// </summary>
        private List.ListTypes _spListType;
        private Item _spItem;
        /// <summary>
        /// Child command, created only when no list was supplied. It is cancelled with this command
        /// and disposed in dispose.
        /// </summary>
        private SPListsRetriever _listsRetriever;        
        /// <summary>
        /// The handler delegates are held so disconnectList and disconnectSPItem can remove the
        /// same instances.
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _listReadCompletedHandler;
        private BaseConnector.DraraVanSharePointCallback2 _getItemCompletedHandler;
        private BaseConnector.DraraVanSharePointCallback _itemUpdateCompletedHandler;
        private System.Collections.Generic.SortedList<string, object> _theValues;
        protected List<CommandError> _errorSummaries;
        private bool _createNewItem;
        private Topic _itemTopic;
        private IDocument _topicMap;
        private Metrics _metrics;
        
        public SPItemRetriever(string mapIdentifier, string topicGuid, Application mmApp, string key, string itemname,
            List parentList, bool createNewSPItem, CommandErrors errors)
            : base("", ref errors)
        {
            _topicGuid = topicGuid;
            _topicMapIdentifier = mapIdentifier;
            _key = key;
            _spList = parentList;
            _spListType = SPUtils.GetListType(_spList);
            _commandName = Utils.StringFormat(Res.Operation_ItemUpdate,itemname);
            _createNewItem = createNewSPItem;
            // The operation recorded for errors is CreateItem or RetrieveItem depending on
            // createNewSPItem. An empty reporter key path is passed to the base.
            if (_createNewItem)
            {
               _operation = CommandErrors.SPOperation.CreateItem;   
            }
            else
            {
                _operation = CommandErrors.SPOperation.RetrieveItem;   
            }
        }

        public string SiteUrl
        {
            get
            {
                return _siteUrl;
            }
            set
            {
                _siteUrl = value;
            }
        }

        public Site Site
        {
            get
            {
                return _site;
            }
            set
            {
                _site = value;
            }
        }

        public string SPListID
        {
            get
            {
                return _listID;
            }
            set
            {
                _listID = value;
            }
        }

        public List SPList
        {
            get
            {
                return _spList;
            }
            set
            {
                // Setting the list also derives its type again, so the calendar check in readList
                // matches the new list.
                _spList = value;
                _spListType = SPUtils.GetListType(_spList);
            }
        }

        public Item SPItem
        {
            get
            {
                return _spItem;
            }
            set
            {
                _spItem = value;
            }            
        }

        public Topic ItemTopic
        {
            // Filled only once startExecution has loaded the topic, and released and set to null
            // by dispose.
            get
            {
                return _itemTopic;
            }
        }

        protected override bool startExecution()
        {
            base.startExecution();
            bool retVal = true;
            Logging.Log("Beginning Item Retrieval");
            try
            {
                if (!getTopicSPProperties())
                {
                    // A failed lookup has already gone through reportError inside
                    // getTopicSPProperties; this handleError with an empty message follows it.
                    handleError("");
                    retVal = false;
                }
                else if (_createNewItem && Utils.IsBlank(_itemTopic.Title.Text))
                {
                    // A blank title is rejected only when creating. Retrieving an existing item
                    // proceeds with any title.
                    handleError(CommandErrors.SPOperation.CreateItem, CommandErrors.ErrorCode.BlankTitle, "",
                                _spContext);
                    retVal = false;
                }
                else
                {
                    // Task resources on the topic raise a CreateItem error with
                    // ResourceCantBeTranslated, but execution continues past it in either mode.
                    if (!Utils.IsBlank(_itemTopic.Task.Resources))
                    {
                        handleError(CommandErrors.SPOperation.CreateItem, CommandErrors.ErrorCode.ResourceCantBeTranslated,
                                    "", _spContext, null, false);
                    }

                    // Example: a caller that passed no list goes through retrieveList, and a list
                    // whose Schema is null or empty is read first. Only a list with a loaded
                    // schema goes straight to create or retrieve.
                    if (_spList == null)
                    {
                        retrieveList();
                    }
                    else if (_spList.Schema == null || _spList.Schema.Count == 0)
                    {
                        readList();
                    }
                    else
                    {
                        if (_createNewItem)
                        {
                            createSPListItem();
                        }
                        else
                        {
                            retrieveSPItem();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                retVal = false;
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true);
                return false;
            }
            return retVal;
        }

        protected override void dispose()
        {
            try
            {
                base.dispose();

                // The child lists retriever is disposed before the COM references to the topic and
                // map are released and cleared.
                disposeListsRetriever();

                ComUtilities.Release(_itemTopic);
                _itemTopic = null;
                ComUtilities.Release(_topicMap);
                _topicMap = null;
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error disposing Item Updater");
            }
        }

        protected override void disconnectGalvomex()
        {
            try
            {
                // Unsubscribing also clears _spList and _spItem, so SPList and SPItem read null
                // after this runs. A caller needs the item before disconnection.
                disconnectList();
                disconnectSPItem();
                // Not disconnected in listsretriever
                _site = null;
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error disconnecting site event handlers");
            }
        }

        protected override bool cancelOperation()
        {
            bool retVal = true;

            // Both the child retriever and the base are asked to cancel. A failure from either
            // makes the result false, and a child failure does not stop the base cancel.
            if (_listsRetriever != null)
            {
                if (!_listsRetriever.Cancel())
                {
                    retVal = false;
                }
            }

            if (!base.cancelOperation())
            {
                retVal = false;
            }

            return retVal;
        }

        private void retrieveList()
        {
            // Uses _siteUrl, which getTopicSPProperties loads for synchronized topics or SiteUrl
            // sets. Completion arrives in listsRetriever_ExecutionFinished.
            _site = SPUtils.GetGALVOMEXSite(TelmeTro.ErrorsAndReporting.GALVOMEXLogReporter.SubReporter, _siteUrl);
            _listsRetriever = new SPListsRetriever(_site);
            _listsRetriever.IsSilent = false;
            _listsRetriever.ExecutionFinished += listsRetriever_ExecutionFinished;
            _listsRetriever.Execute(false);
            Logging.Log("Done");
        }

        private bool getTopicSPProperties()
        {
            string errMessage;
            // Fails, with the error reported, when the lookup returns false or leaves the map or
            // topic null.
            if (!MMTopic.GetMapAndTopic(_topicMapIdentifier, _topicGuid, out _topicMap, out _itemTopic, out errMessage)
                || _topicMap == null || _itemTopic == null)
            {
                reportError(errMessage, "");
                return false;
            }

            MMTopic.GetBidirectionalPropertyValues(_itemTopic, ref _theValues);

            // For a topic that is not synchronized, only the map and topic are loaded and true is
            // returned. The URL, list ID and item ID keep whatever the properties set.
            if (MMTopic.IsSynchronizedTopic(_itemTopic))
            {
                Logging.Log("Getting Stored SP Site URL");
                _siteUrl = MMTopic.GetTopicAttrVal(_itemTopic, MMTopic.TopicAttrs.SiteURL);
                if (Utils.IsBlank(_siteUrl))
                {
                    reportError("No valid SharePoint Site URL stored with the topic.", "");
                    return false;
                }
                Logging.Log("SP Site URL is " + _siteUrl);

                Logging.Log("Getting Stored SP List ID");
                _listID = MMTopic.GetTopicAttrVal(_itemTopic, MMTopic.TopicAttrs.ListID);
                if (Utils.IsBlank(_listID))
                {
                    reportError("No valid SharePoint List ID stored with the topic.", "");
                    return false;
                }
                Logging.Log("SP List ID is " + _listID);

                Logging.Log("Getting Stored SP Item ID");
                _itemID = MMTopic.GetTopicAttrVal(_itemTopic, MMTopic.TopicAttrs.QualifiedServerID);
                // The folder path is read alongside the item ID but never checked, so a blank path
                // is passed on to GetItem.
                _folderPath = MMTopic.GetTopicAttrVal(_itemTopic, MMTopic.TopicAttrs.FolderPath);
                if (Utils.IsBlank(_itemID))
                {
                    reportError("No valid SharePoint Item ID stored with the topic.", "");
                    return false;
                }
                Logging.Log("SP Item ID is " + _itemID);
           }
            return true;
        }

        private void listsRetriever_ExecutionFinished(object Sender)
        {
            try
            {
                // A cancelled child ends this command as cancelled without looking up the list.
                if (_listsRetriever.Cancelled)
                {
                    endExecution(CommandResult.Cancelled);
                }
                else
                {
                    // The list is looked up by _listID on the retriever's site. No match ends the
                    // command as Failed without going through handleError.
                    _spList = SPUtils.GetListByID(_listsRetriever.Site, _listID);
                    _spListType = SPUtils.GetListType(_spList);
                    if (_spList != null)
                    {
                        readList();
                    }
                    else
                    {
                        endExecution(CommandResult.Failed);
                    }
                }
            }
            catch (Exception e)
            {
                // The list, if it was found before the exception, becomes the error's context.
                // Otherwise the previous _spContext is used.
                if (_spList != null)
                {
                    _spContext = new SharePointContext(_spList);
                }
                handleError(CommandErrors.SPOperation.GetLists, CommandErrors.ErrorCode.Unknown, e.Message,
                            _spContext, null, true);
            }
        }

        private void readList()
        {
            try
            {
                // The handler is subscribed before Read is called, so list_ReadCompleted is
                // attached by the time the read completes.
                _listReadCompletedHandler = list_ReadCompleted;
                _spList.ReadCompleted += _listReadCompletedHandler;
                reportMessage("readlist", "Calling List.Read no query");
                bool retVal = false;
                // This fixes an exception being thrown when reading the calendar list with no view 
                if(_spListType == List.ListTypes.Calendar)
                {
                    reportMessage("List Type is Calendar.  Calling list.Read and passing in null as a view.  Recursive is true");
                    retVal = _spList.Read(null, true);
                }
                else
                {
                    retVal = _spList.Read(true);
                }
                // A false return from Read ends the command as Failed.
                if (!retVal)
                {
                    endExecution(CommandResult.Failed);
                }
            }
            catch (Exception e)
            {
                if (_spList != null)
                {
                    _spContext = new SharePointContext(_spList);
                }
                handleError(CommandErrors.SPOperation.ReadList, CommandErrors.ErrorCode.Unknown, e.Message,
                            _spContext, null, true);
            }
        }

        private void list_ReadCompleted(object sender)
        {
            List spList = sender as List;
            string strID = ((List)spList).ID;
            reportDetailsMsg("list_ReadCompleted");
            try
            {
                // Failure is checked before cancellation, so a failed read reports an error even
                // if the command was cancelled meanwhile.
                if (!spList.Success)
                {

                    updateMessage("readlist", "Read List Unsuccessful", ReporterMessageType.Error);
                    reportMessage(NestedActivityReporter.AppendKey(_fullReporterKey, "readlist"), "error",
                                  _spList.Message, ReporterMessageType.Error);
                    
                    handleError(CommandErrors.SPOperation.ReadList, CommandErrors.ErrorCode.Unknown, "", _spContext, null);
                    
                }
                else if (_cancelled)
                {                    
                    reportMessage("_cancelled  is true.  Calling endExecution");
                    endExecution(CommandResult.Cancelled);                    
                }
                else
                {
                    updateMessage("readlist", "Read List Successful");

                    // After a successful read, the same create-or-retrieve choice as in
                    // startExecution is made.
                    if (_createNewItem)
                    {
                        createSPListItem();
                    }
                    else
                    {
                        retrieveSPItem();
                    }
                }
            }
            catch (Exception e)
            {
                // An exception here is reported only when a list is present. With _spList null,
                // nothing is reported.
                if (_spList != null)
                {
                    _spContext = new SharePointContext(_spList);
                    handleError(CommandErrors.SPOperation.ReadList, CommandErrors.ErrorCode.Unknown, e.Message,
                                _spContext);
                }
            }
        }

        private void retrieveSPItem()
        {
            try
            {
                // Connect the completedhander
                _getItemCompletedHandler = getItemCompleted;
                _spList.GetItemCompleted += _getItemCompletedHandler;

                // Keeps only the text after the last '}'. For "{abc}42", LastIndexOf gives 4, so
                // Substring(5) leaves "42". Without a '}', LastIndexOf is -1, the start is 0, and
                // the ID is kept whole. The stripped value replaces _itemID.
                int i = _itemID.LastIndexOf("}") + 1;
                _itemID = _itemID.Substring(i);
                _spList.GetItem(_folderPath, _itemID);
            }
            catch (Exception e)
            {
                if (_spList != null)
                {
                    _spContext = new SharePointContext(_spList);
                }
                handleError(CommandErrors.SPOperation.UpdateItem, CommandErrors.ErrorCode.Unknown, e.Message,
                            _spContext, null, true);
            }
        }

        private void createSPListItem()
        {
            try
            {
                // The Item is built for _spList and the command ends successful at once, with no
                // completion event awaited. The caller reads the item from SPItem.
                Item newItem =  new Item( _galvomexSubReporter, _spList);
                if (newItem == null)
                {
                    handleError("");
                    return;
                }
                else
                {
                    TaskData data = new TaskData(newItem);
                    _spItem = newItem;
                    endExecution(CommandResult.Successful);
                }
            }
            catch (Exception e)
            {
                _spContext = new SharePointContext(_spList);
                handleError(CommandErrors.SPOperation.CreateItem, CommandErrors.ErrorCode.Unknown, e.Message,
                            _spContext, null, true);
            }
        }

        private void getItemCompleted(object sender, object data)
        {
            try
            {
                // The sender replaces _spList, and its type is derived again, before the success
                // flag is checked.
                _spList = sender as List;
                _spListType = SPUtils.GetListType(_spList);
                if (!_spList.Success)
                {
                    handleError(_spList.Message);
                    return;
                }

                // data is cast with as, so a payload that is not an Item leaves _spItem null while
                // the command still ends successful.
                _spItem = data as Item;
                endExecution(CommandResult.Successful);
            }
            catch(Exception e)
            {
                handleError(e.Message);
            }
        }

        private bool disposeListsRetriever()
        {
            // Returns false when disposal throws. The exception is logged, and dispose does not
            // look at the result.
            bool retVal = true;
            try
            {
                if (_listsRetriever != null)
                {
                    _listsRetriever.Dispose();
                    _listsRetriever = null;
                }
            }
            catch (Exception e)
            {
                retVal = false;
                Logging.LogException(e, "Error disposing of the Lists retriever in the ItemUpdater.");
            }
            return retVal;
        }

        private void disconnectList()
        {
            try
            {
                if (_spList != null)
                {
                    if (_getItemCompletedHandler != null)
                    {
                        _spList.GetItemCompleted -= _getItemCompletedHandler;
                        _getItemCompletedHandler = null;
                    }
                    if (_listReadCompletedHandler != null)
                    {
                        _spList.ReadCompleted -= _listReadCompletedHandler;
                        _listReadCompletedHandler = null;
                    }
                    _spList = null;
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error disconnecting SPList in SPItemRetriever.  " + e.Message);
            }
        }

        private void disconnectSPItem()
        {
            try
            {
                if (_spItem != null)
                {
                    // Only the UpdateItemCompleted handler is detached from the item, and only if
                    // its delegate field was set.
                    if (_itemUpdateCompletedHandler != null)
                    {
                        _spItem.UpdateItemCompleted -= _itemUpdateCompletedHandler;
                        _itemUpdateCompletedHandler = null;
                    }
                    _spItem = null;
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error disconnecting SPItem in SPItemRetriever.  " + e.Message);
            }
        }
    }
}
