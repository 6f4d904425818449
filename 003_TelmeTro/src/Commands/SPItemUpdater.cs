using System;
using System.Collections.Generic;
using Elnerex.MindManager.Interop;
using Microsoft.Win32;
using System.Windows.Forms;
using DraraVan.Connectors;
using DraraVan.Columns;
using DraraVan.Data;
using DraraVan.Utilities;
using DraraVan;
using TelmeTro.Utilities;
using TelmeTro.ErrorsAndReporting;
using TelmeTro.Data;
using TelmeTro.MMHelpers;
using View = DraraVan.Connectors.View;

namespace TelmeTro.Commands
{
	/// <summary>
	/// 
	/// This class is the entry point for updating SharePoint item when any properties of a MM Map Part or it's underlying topic
	/// has been changed. Updates to the following properties will cause the Map part to be updated:
	/// MM Map Part properties: Item Title, Start Date, Due Date, Status
	/// MM Topic properties: Subject, Notes, Icons (% complete, Priority, Resources), Either dates
	///
	/// <remarks>
	/// If the SharePoint Item Type being updated has computed properties, updates to Office 2010 SharePoint lists will not
	/// cause the MM Topic or Map Part to reflect the update. 
	/// To get both MM and SP item to match, the updated item should be read back from SP and MM should parse the columns back
	/// to ensure the information is captured.
	/// Column Types supported are: Text, Number, Choice, Calculated, Yes/No, Person or Group, Date and Currency
	/// Schema information is needed to retrieve lookup field values
	/// <para>
	/// For Tasks List item ProgressData:
	/// ProgressData column is not updated correctly when the SharePoint item is created.
	/// The SharePoint ProgressData built-in field only updates when the item is modified.
	/// For Task List item Days:
	/// SharePoint Task Days column is of type calculated so MM was skipping updates to Days.
	/// We found a way to refactor SharePoint Calculated value now we can update the Days field in MM.
	/// </para>
	/// </remarks>
	/// </summary>

    public partial class SPItemUpdater : SPCommand
    {
        #region Class Variables

        private string              _topicGuid = "";
        private string              _topicMapIdentifier = "";
        private SortedList<string, object> _theValues;

        private Site                _spSite;
        private string              _siteUrl = "";
        private List                _spList;
        private string              _listID = "";
        private Item                _spItem;
        private string              _itemID = "";
        private string              _qualifiedItemID = "";
        private string              _folderPath = "";

        protected List<CommandError> _errorSummaries;

        private bool                _createNewItem;
        private SPListsRetriever    _listsRetriever;

        private Topic               _itemTopic;
        private IDocument           _topicMap;

        private Metrics             _metrics;

        private BaseConnector.DraraVanSharePointCallback  _listReadCompletedHandler;
        private BaseConnector.DraraVanSharePointCallback  _listReadViewsCompletedHandler;
        private BaseConnector.DraraVanSharePointCallback  _itemUpdateCompletedHandler;
        private BaseConnector.DraraVanSharePointCallback2 _getItemCompletedHandler;

        #endregion
        #region Public properties

        /// <summary>
        /// 
        /// </summary>
        public string SiteUrl
        {
            get { return _siteUrl; }
            set { _siteUrl = value; }
        }

        /// <summary>
        /// 
        /// </summary>
        public Site Site
        {
            get { return _spSite; }
            set { _spSite = value; }
        }

        /// <summary>
        /// 
        /// </summary>
        public string SPListID
        {
            get { return _listID; }
            set { _listID = value; }
        }

        /// <summary>
        /// 
        /// </summary>
        public List SPList
        {
            get { return _spList; }
            set { _spList = value; }
        }

        /// <summary>
        /// 
        /// </summary>
        public Topic ItemTopic
        {
            get { return _itemTopic; }
        }
        #endregion
        #region Construction

        /// <summary>
        /// 
        /// </summary>
        public SPItemUpdater(
            string mapIdentifier,
            string topicGuid,
            string key,
            string topicName,
            List parentList,
            bool createNewSPItem,
            CommandErrors errors)
            : base("", ref errors)
        {

            _topicGuid = topicGuid;
            _topicMapIdentifier = mapIdentifier;
            _key = key;

            // The site is derived from the list's container. A null list leaves both the site and
            // the list to be found from the cache or the server later.
            _spSite = parentList != null ? parentList.Container as Site : null;
            _spList = parentList;

            // SharePoint call back handler functions.
            _listReadCompletedHandler = new BaseConnector.DraraVanSharePointCallback(list_ReadCompleted);
            _listReadViewsCompletedHandler = new BaseConnector.DraraVanSharePointCallback(list_ReadViewsCompleted);
            _getItemCompletedHandler = new BaseConnector.DraraVanSharePointCallback2(getItemCompleted);
            _itemUpdateCompletedHandler = new BaseConnector.DraraVanSharePointCallback(spItem_UpdateItemCompleted);



            _commandName = Utils.StringFormat(Res.Operation_ItemUpdate, topicName);

            _createNewItem = createNewSPItem;

            // The operation code is recorded so that errors are reported as a create or an update
            // failure.
            if (_createNewItem)
                _operation = TelmeTro.CommandErrors.SPOperation.CreateItem;
            else
                _operation = TelmeTro.CommandErrors.SPOperation.UpdateItem;
        }
        #endregion
        #region Commands excecution

        /// <summary>
        /// Gets the values from the changed item. Connects to Sharepoint and checks if the list in Sharepoint is cached or not.
        /// Updates the Sharepoint Item
        /// </summary>
        protected override bool startExecution()
        {
            base.startExecution();

            bool status = true;
            List<String> matchedResourceNames = new List<string>();
            List<String> matchedCategoryNames = new List<string>();

            Logging.Log("Beginning Item Update");

            try
            {
                // Get topic and SP properties needed
                // Returns error content
                if (!getTopicSPProperties())
                {
                    handleError("");
                    status = false;
                    return status;
                }

                if (_createNewItem)
                {
                    // A new SharePoint item needs a title, so creation stops before any list is
                    // read.
                    if (Utils.IsBlank(_itemTopic.Title.Text))
                    {
                        handleError(CommandErrors.SPOperation.CreateItem, CommandErrors.ErrorCode.BlankTitle, "", _spContext, null);
                        status = false;
                        return status;
                    }
                }

                // Attempt to see if it's already in MM cache (status reflected in the list.Schema.Count)
                if (_spList == null)
                {
                    // A list from the cache is only usable if its schema is filled, and that is
                    // checked below. The site is taken from the list's container so both stay
                    // consistent.
                    _spList = MMAppContext.Instance.SPCache.GetSPList(_siteUrl, _listID);

                    if (_spList != null)
                        _spSite = _spList.Container as Site;
                }

                // Attempt to see if the SP item is already in the MM cache
                if (_spItem == null)
                    _spItem = MMAppContext.Instance.SPCache.GetSPItem(_siteUrl, _listID, _itemID);


                // There are three paths. With no list, it is retrieved and then read. With a list
                // but no schema, the list is read. Only with a cached schema is the item written
                // in this call. The first two paths finish asynchronously, and this method still
                // returns true for them.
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
                        createSPListItem(matchedResourceNames, matchedCategoryNames);
                    }
                    else
                    {
                        if (_spItem == null)
                        {
                            // The item is fetched asynchronously and getItemCompleted performs the
                            // update, so the resource rewrite below is skipped here.
                            retrieveSPItem();
                            return status;
                        }
                        else
                            updateItem(matchedResourceNames, matchedCategoryNames);
                    }

                    if (_itemTopic != null)
                    {
                        string resources = "";
                        if (matchedResourceNames.Count > 0)
                        {
                            // Names are joined with ", " unless any name itself contains a comma.
                            // In that case "; " is used with a trailing ';', so "Lee, Ann" and
                            // "Bo" give "Lee, Ann; Bo;". This keeps the string splittable by the
                            // same separator rule used when reading AssignedTo.
                            char joinChar = ',';
                            foreach (string name in matchedResourceNames)
                            {
                                if (name.IndexOf(',') >= 0)
                                    joinChar = ';';
                            }

                            if (joinChar == ';')
                            {
                                resources = string.Join("; ", matchedResourceNames.ToArray());

                                if (!resources.EndsWith(";"))
                                    resources += ";";
                            }
                            else
                                resources = string.Join(", ", matchedResourceNames.ToArray());
                        }
                        // This runs even when nothing matched, which clears the topic's resources
                        // to the empty string.
                        _itemTopic.Task.Resources = resources;
                    }
                }
            }
            catch (Exception e)
            {
                status = false;
                handleError(CommandErrors.ErrorCode.Unknown, e.Message);
                return status;
            }
            return status;
        }

        /// <summary>
        /// 
        /// </summary>
        protected override void endExecution(
            CommandResult result)
        {
            // Events are switched off while the topic variation is changed, so this command's own
            // edit is not picked up as a new topic change. The finally block turns them back on
            // even if that edit throws.
            MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(false, _key);

            try
            {
                if (result == CommandResult.Failed)
                {
                    // Only a missing item marks the topic as deleted. Other failures leave the
                    // topic's variation as it was.
                    if (_errors.ContainsError(CommandErrors.ErrorCode.ItemDoesNotExist))
                        MMHelpers.TopicVariation.SetVariation(_itemTopic, MMUtils.SPMapPartVariation.Deleted);
                }
            }
            finally
            {
                MMAppContext.Instance.EventHandlers.SetAllEventsEnabledState(true, _key);
                base.endExecution(result);
            }
        }


        #endregion
        #region Disposal

        /// <summary>
        /// Disposes of memory allocated to this object.
        /// </summary>
        protected override void dispose()
        {
            try
            {
                base.dispose();

                disposeListsRetriever();

                // Release the COM object so the dispose command can work so that the document's socket connection can be released.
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

        /// <summary>
        /// Disposes class variables
        /// </summary>
        protected override void disconnectGalvomex()
        {
            try
            {
                // _spSite needs to be disposed prior to deleting the system use.
                _spItem = null;
                _spList = null;
                _spSite = null;

                _listReadCompletedHandler = null;
                _listReadViewsCompletedHandler = null;
                _getItemCompletedHandler = null;
                _itemUpdateCompletedHandler = null;

            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error disconnecting site event handlers");
            }
        }
        #endregion
        #region Execution control

        /// <summary>
        /// Cancels the SPListsRetriever that invokes the CAML query.
        /// </summary>
        protected override bool cancelOperation()
        {
            bool status = true;

            if (_listsRetriever != null)
            {
                // The retriever and the base class are both asked to cancel, even when the first
                // request fails. The result is true only if both succeed.
                if (!_listsRetriever.Cancel())
                    status = false;
            }

            if (!base.cancelOperation())
                status = false;

            return status;
        }
        #endregion

        #region Process List and View

        /// <summary>
        /// 
        /// </summary>
        private void retrieveList()
        {
            // A site from the constructor or the cache takes priority. Otherwise one is looked up
            // by the stored URL.
            if (_spSite == null)
                _spSite = SPUtils.GetGALVOMEXSite(GALVOMEXLogReporter.SubReporter, _siteUrl);

            _listsRetriever = new SPListsRetriever(_spSite);
            _listsRetriever.IsSilent = false;
            _listsRetriever.ExecutionFinished += new ExecutionFinishedEventHandler(listsRetriever_ExecutionFinished);
            // The retriever runs asynchronously, and listsRetriever_ExecutionFinished continues
            // the work.
            _listsRetriever.Execute(false);

            Logging.Log("Done");
        }

        /// <summary>
        /// 
        /// </summary>
        private bool getTopicSPProperties()
        {
            string errorString;
            // The map and topic are needed before anything else. Both out values are checked again
            // because a true return alone is not relied on.
            if (!MMTopic.GetMapAndTopic(_topicMapIdentifier, _topicGuid, out _topicMap,
                out _itemTopic, out errorString))
            {
                reportError(errorString);
                return false;
            }

            if (_topicMap == null || _itemTopic == null)
            {
                reportError(errorString);
                return false;
            }


            // This collects the changed values that the task and issue writers read by key, such
            // as "Priority", "AssignedTo", "Categories" and "Body".
            MMTopic.GetBidirectionalPropertyValues(_itemTopic, ref _theValues);


            // The site, list and item IDs are read only from synchronized topics. For other
            // topics, the fields keep their previous values and true is still returned.
            if (MMTopic.IsSynchronizedTopic(_itemTopic))
            {
                //
                // Get SP server URL for this topic
                //
                Logging.Log("Getting Stored SP Site URL");
                _siteUrl = MMTopic.GetTopicAttrVal(_itemTopic, MMTopic.TopicAttrs.SiteURL);
                if (Utils.IsBlank(_siteUrl))
                {
                    reportError("No valid SharePoint Site URL stored with the topic.");
                    return false;
                }
                Logging.Log("SP Site URL is " + _siteUrl);

                //
                // Get SP List GUID  for this topic
                //
                Logging.Log("Getting Stored SP List ID");
                _listID = MMTopic.GetTopicAttrVal(_itemTopic, MMTopic.TopicAttrs.ListID);
                if (Utils.IsBlank(_listID))
                {
                    reportError("No valid SharePoint List ID stored with the topic.");
                    return false;
                }
                Logging.Log("SP List ID is " + _listID);

                //
                // Get SP Item ID for this topic
                //
                Logging.Log("Getting Stored SP Item ID");
                _qualifiedItemID = MMTopic.GetTopicAttrVal(_itemTopic, MMTopic.TopicAttrs.QualifiedServerID);
                _folderPath = MMTopic.GetTopicAttrVal(_itemTopic, MMTopic.TopicAttrs.FolderPath);
                if (Utils.IsBlank(_qualifiedItemID))
                {
                    reportError("No valid SharePoint Qualified Item ID stored with the topic.");
                    return false;
                }
                Logging.Log("SP Qualified Item ID is " + _qualifiedItemID);

                // The stored qualified ID carries a braced prefix, and the item ID is whatever
                // follows the last '}'. An ID without '}' is rejected here.
                int itemIDStartIndex = _qualifiedItemID.LastIndexOf('}');
                if (itemIDStartIndex == -1)
                {
                    reportError("No valid SharePoint Item ID stored with the topic.");
                    return false;
                }

                _itemID = _qualifiedItemID.Substring(itemIDStartIndex + 1);
                Logging.Log("Sp Item ID is " + _itemID);
            }

            return true;
        }
        #endregion

        /// <summary>
        /// Event fired when the SPListsRetriever has completed its run.
        /// </summary>
        private void listsRetriever_ExecutionFinished(object Sender)
        {
            try
            {
                // A cancelled retrieval neither reads the list nor ends the command. Cancellation
                // is left to the cancel path.
                if (!_listsRetriever.Cancelled)
                {
                    // The list is looked up again by its stored ID among the freshly retrieved
                    // lists. If it is absent, the command fails.
                    _spList = SPUtils.GetListByID(_listsRetriever.Site, _listID);
                    if (_spList != null)
                        readList();
                    else
                        endExecution(CommandResult.Failed);
                }
            }
            catch (Exception e)
            {
                if (_spList != null)
                    _spContext = new SharePointContext(_spList);

                handleError(CommandErrors.SPOperation.GetLists, CommandErrors.ErrorCode.Unknown, e.Message, _spContext);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        private void readList()
        {
            try
            {
                // Views are read first, and list_ReadViewsCompleted then starts the full list
                // read. This order means the views are present when the list read runs.
                _spList.ReadViewsCompleted += _listReadViewsCompletedHandler;

                reportMessage("readListViews", "Reading list views", false);
                _spList.ReadViews();
            }
            catch (Exception e)
            {
                if (_spList != null)
                    _spContext = new SharePointContext(_spList);

                handleError(CommandErrors.SPOperation.ReadList, CommandErrors.ErrorCode.Unknown, e.Message, _spContext);
            }
        }

        /// <summary>
        /// Invoked after the list has been read from Sharepoint.
        /// Creates the item, or retrieves the item to update it.
        /// </summary>
        private void list_ReadCompleted(object sender)
        {
            List spList = sender as List;
            // The handler is detached so that a later read of the same cached list does not
            // re-enter this command.
            spList.ReadCompleted -= _listReadCompletedHandler;

            string listID = _spList.ID;

            List<String> matchedResourceNames = new List<string>();
            List<String> matchedCategoryNames = new List<string>();

            reportDetailsMsg("list_ReadCompleted");

            try
            {
                if (!spList.Success)
                {
                    updateMessage("readlist", "Read List Unsuccessful", ReporterMessageType.Error, true);
                    reportMessage(
                        NestedActivityReporter.AppendKey(_fullReporterKey, "readlist"),
                        "error",
                        _spList.Message,
                        ReporterMessageType.Error);

                    handleError(CommandErrors.SPOperation.ReadList, CommandErrors.ErrorCode.Unknown, "", _spContext);
                    return;
                }

                // Cancellation is checked only after a successful read, so a failed read is
                // reported as an error even if a cancel was also requested.
                if (_cancelled)
                {
                    reportMessage("_cancelled  is true.  Calling endExecution");
                    endExecution(CommandResult.Cancelled);
                    return;
                }

                updateMessage("readlist", "Read List Views Successful", true);

                if (_createNewItem)
                {
                    createSPListItem(matchedResourceNames, matchedCategoryNames);
                }
                else
                {
                    retrieveSPItem();
                }
            }
            catch (Exception e)
            {
                if (_spList != null)
                {
                    _spContext = new SharePointContext(_spList);
                    handleError(CommandErrors.SPOperation.ReadList, CommandErrors.ErrorCode.Unknown, e.Message, _spContext);
                }
            }
        }

        /// <summary>
        /// 
        /// </summary>
        private void list_ReadViewsCompleted(object sender)
        {
            List spList = sender as List;
            // The handler is detached for the same reason as in list_ReadCompleted.
            spList.ReadViewsCompleted -= _listReadViewsCompletedHandler;

            string listID = spList.ID;

            reportDetailsMsg("list_ReadViewsCompleted");

            try
            {
                if (!spList.Success)
                {
                    updateMessage("readListViews", "Read List Views Unsuccessful", ReporterMessageType.Error, true);
                    reportMessage(
                        NestedActivityReporter.AppendKey(_fullReporterKey, "readListViews"),
                        "error",
                        _spList.Message,
                        ReporterMessageType.Error);
                    handleError(CommandErrors.SPOperation.ReadViews, CommandErrors.ErrorCode.Unknown, "", _spContext);
                    return;
                }

                if (_cancelled)
                {
                    updateMessage("readListViews", "Read List Cancelled", true);
                    reportMessage("_cancelled  is true.  Calling endExecution");
                    endExecution(CommandResult.Cancelled);
                    return;
                }

                _spList.ReadCompleted += _listReadCompletedHandler;
                reportMessage("readlist", "Calling List.Read no query", true);

                bool readStatus = false;
                // Calendar lists are read with a null view and no query. Other lists use the
                // default read. Both read recursively, so items in folders are included.
                if (SPUtils.GetListType(_spList) == List.ListTypes.Calendar)
                {
                    reportMessage("List Type is Calendar.  Calling list.Read and passing in null as a view.  Recursive is true");
                    readStatus = _spList.Read((View)null, true);  // Do not pass in Query, for Calendars
                }
                else
                {
                    readStatus = _spList.Read(true);
                }

                // A read that fails to start never raises ReadCompleted, so the command is ended
                // here.
                if (!readStatus)
                    endExecution(CommandResult.Failed);
            }
            catch (Exception e)
            {
                if (_spList != null)
                {
                    _spContext = new SharePointContext(_spList);
                    handleError(CommandErrors.SPOperation.ReadList, CommandErrors.ErrorCode.Unknown, e.Message, _spContext);
                }
            }
        }

        /// <summary>
        /// Fetches the item asynchronously; the work continues in getItemCompleted. This call also
        /// overwrites _qualifiedItemID with its stripped form, so a second run of this method
        /// strips nothing further.
        /// </summary>
        private void retrieveSPItem()
        {
            try
            {
                _spList.GetItemCompleted += _getItemCompletedHandler;
                //
                // The stored ID with the topic, is the qualifiedid (not the one that comes from getItemCompleted)
                //  This in turn yields item IDs that have a character or two not meant to be used
                //  as an item ID and cause a SharePointFault, so they have to be stripped out prior to call GetItem.
                //
                int qualIdStartIndex = _qualifiedItemID.LastIndexOf("}") + 1;
                _qualifiedItemID = _qualifiedItemID.Substring(qualIdStartIndex);

                _spList.GetItem(_folderPath, _qualifiedItemID);
            }
            catch (Exception e)
            {
                if (_spList != null)
                    _spContext = new SharePointContext(_spList);

                handleError(CommandErrors.SPOperation.UpdateItem, CommandErrors.ErrorCode.Unknown, e.Message, _spContext);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        private void createSPListItem(List<String> matchedResourceNames, List<String> matchedCategoryNames)
        {
            try
            {
                Item spItem = new Item(_galvomexSubReporter, _spList);
                if (spItem == null)
                {
                    handleError("");
                    return;
                }
                TaskData spTask = new TaskData(spItem);

                updateTaskItem(_spList, spItem, matchedResourceNames, matchedCategoryNames);
            }
            catch (Exception e)
            {
                _spContext = new SharePointContext(_spList);
                handleError(CommandErrors.SPOperation.CreateItem, CommandErrors.ErrorCode.Unknown, e.Message, _spContext);
            }
        }

        /// <summary>
        /// This will be called when the item is already available from the cache, or
        /// when the list is read as part of caching or refreshing and the item in SP was found in that refreshed list.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="data"></param>
        private void getItemCompleted(object sender, object data)
        {
            try
            {
                _spList = sender as List;
                // The handler is detached before any early return so it cannot fire twice for this
                // command.
                _spList.GetItemCompleted -= _getItemCompletedHandler;

                if (!_spList.Success)
                {
                    handleError(_spList.Message);
                    return;
                }

                _spItem = data as Item;
                // A successful call that returns no Item means the item is gone from SharePoint.
                // endExecution uses this error code to mark the topic as deleted.
                if (_spItem == null)
                {
                    handleError(CommandErrors.ErrorCode.ItemDoesNotExist, "");
                    return;
                }

                List<String> matchedResourceNames = new List<string>();
                List<String> matchedCategoryNames = new List<string>();

                updateItem(matchedResourceNames, matchedCategoryNames);
                if (_itemTopic != null)
                {
                    if (matchedResourceNames.Count > 0)
                        _itemTopic.Task.Resources = string.Join("; ", matchedResourceNames.ToArray());
                    else
                        _itemTopic.Task.Resources = "";
                }
            }
            catch (Exception e)
            {
                handleError(e.Message);
                return;
            }
        }

        /// <summary>
        /// 
        /// </summary>
        private void updateItem(
            List<String> matchedResourceNames,
            List<String> matchedCategoryNames)
        {
            // Only task and issue lists are written. Any other list type ends the command as
            // successful with no change.
            switch (SPUtils.GetListType(_spList))
            {
                case List.ListTypes.Tasks:
                    updateTaskItem(_spList, _spItem, matchedResourceNames, matchedCategoryNames);
                    break;

                case List.ListTypes.Issues:
                    updateIssueItem(_spSite, _spList, _spItem, matchedResourceNames, matchedCategoryNames);
                    break;

                default:
                    endExecution(CommandResult.Successful);
                    break;
            }
        }

        /// <summary>
        /// Sets a taskData object with akk the values that need updating
        /// then calls the member _spItem.UpdateItem(TaskData) member, and sends
        /// itself as the context.  The UpdateItemCompleted() method should be fired when that is complete.
        /// </summary>
        /// <param name="spItem"></param>
        /// <param name="spList"></param>
        private void updateTaskItem(
            List spList, 
            Item spItem, 
            List<String> matchedResourceNames,
            List<String> matchedCategoryNames)
        {
            // The completion handler is attached before the write, so an update that completes
            // synchronously is not missed.
            spItem.UpdateItemCompleted += _itemUpdateCompletedHandler;

            SortedList<string, BaseColumn> schema = spList.Schema;
            TaskData spTask       = new TaskData(spItem);

            // We don't want to update the description if it contains tags, since that will kill the user's editing of the cell
            //  in Word, or Excel or Outlook, where remainder of the text the user has typed .
            bool shouldUpdateBodyColumn = ! Utils.ContainTags(spItem.Description);

            // Task list and Summary Task will both have the fields we need.
            if (SPUtils.AssignTaskData(_spSite, spList, spTask, _theValues, schema, _spContext, handleError, !_createNewItem, shouldUpdateBodyColumn, matchedResourceNames, matchedCategoryNames))
            {
                if (_createNewItem)
                    spTask.Create(spList.FolderFullUrl);
                else
                    spTask.Write();

                // Cancellation and failure are checked right after the call. On success,
                // spItem_UpdateItemCompleted ends the command.
                if (spItem.Cancelled)
                {
                    endExecution(CommandResult.Cancelled);
                    return;
                }

                if (!spItem.Success)
                {
                    handleError(spItem.Message);
                    return;
                }

                if (!spList.Success)
                {
                    handleError(spList.Message);
                    return;
                }                
            }
            else
            {
                updateTopic();
                endExecution(CommandResult.Successful);
            }
        }

        /// <summary>
        /// Sets a issueData object with all the values that need updating
        /// then calls the member _spItem.UpdateItem(issueData) member, and sends
        /// itself as the context.  The UpdateItemCompleted() method should be fired when that is complete.
        /// </summary>
        /// <param name="spItem"></param>
        /// <param name="spList"></param>
        private void updateIssueItem(
            Site spSite,
            List spList, 
            Item spItem, 
            List<String> matchedResourceNames,
            List<String> matchedCategoryNames)
        {
            spItem.UpdateItemCompleted += _itemUpdateCompletedHandler;

            Boolean updateItem = false;

            object newValue;

            IssuesData spItemData = new IssuesData(spItem);

            //
            // Priority
            //
            updateItem = false;
            if (_theValues.TryGetValue("Priority", out newValue))
            {
                SortedList<string, BaseColumn> spListSchema = spList.Schema;
                // Convert.ToInt16 throws on a non-numeric or out-of-range value. The exception is
                // caught by the caller's catch block.
                int priorityRating = Convert.ToInt16(newValue);
                string priorityValue = SPUtils.GetPriorityValue(spListSchema, priorityRating, _spContext, handleError, !_createNewItem);

                if (spItemData.Priority != priorityValue)
                {
                    spItemData.Priority = priorityValue;
                    updateItem = true;
                }
            }

            //
            // AssignedTo
            //
            if (_theValues.TryGetValue("AssignedTo", out newValue))
            {
                string newAssignedTo = "";
                if (newValue != null)
                {
                    bool itemToNotFound = false;
                    bool assignToCheckboxIsNotSupported = false;

                    List<String> notFoundMMResourcesSeperatedByComma = new List<string>();

                    //
                    // All names (correctly) found in SP
                    //
                    string assignedListNames = newValue as string;
                    // A semicolon anywhere makes ';' the separator for the whole string, so "Lee,
                    // Ann; Bo" splits into "Lee, Ann" and " Bo". Otherwise ',' is used, and "Lee,
                    // Ann" becomes two names.
                    char splitChar = assignedListNames.IndexOf(';') > -1 ? ';' : ',';

                    string[] assignedNames = assignedListNames.Split(splitChar);
                    List<String> potentialAssignedNames = new List<string>();

                    // Remove empty strings that result due to users using double commas to indicate
                    //  'I didn't add/remove any resources'.
                    foreach (string potentialAssignedName in assignedNames)
                    {
                        // Blank entries left by repeated separators, such as "Ann,,Bo", are
                        // dropped before counting names.
                        if (!string.IsNullOrWhiteSpace(potentialAssignedName))
                            potentialAssignedNames.Add(potentialAssignedName);
                    }
                    assignedNames = potentialAssignedNames.ToArray();

                    //
                    // Validate more than one name is not assigned to a SharePoint column if the SharePoint column
                    // does not accept multiple values.
                    //
                    if (assignedNames.Length > 1)
                    {
                        // The column's multi-value setting is checked only when more than one name
                        // is given.
                        PersonOrGroup assignedToColumn = spList.Schema["AssignedTo"] as PersonOrGroup;
                        if (assignedToColumn == null)
                        {
                            string message = Res.Resources_SPAssignedToColumn_NotFound;
                            UIMessaging.ShowMsg(message);
                            updateItem = false;
                        }
                        else
                        {
                            if (!assignedToColumn.SupportsMultipleAssignments)
                            {
                                assignToCheckboxIsNotSupported = true;
                                string message = Res.Resources_SingleAssignment_Warning;
                                UIMessaging.ShowMsg(message);
                            }
                        }
                    }

                    //
                    // For each name we want to check if it exists in the SP container and log an error if it doesn't
                    //
                    foreach (string assignedName in assignedNames)
                    {
                        if (assignedName == null || assignedName.Length == 0)
                            continue;

                        bool nameFoundInSP = false;

                        string name = assignedName.Trim();
                        string shortName = name.ToLowerInvariant();

                        foreach (Member member in spSite.Members)
                        {
                            // Names are matched on the whole display name without regard to case.
                            // Both sides are trimmed or lowered first, so "ann lee " matches "Ann
                            // Lee".
                            string SPMemberDisplayName = member.DisplayName.ToLowerInvariant();

                            if (shortName == SPMemberDisplayName)
                            {
                                // When the column takes a single person, only the first match is
                                // written and kept in matchedResourceNames. Later matches end the
                                // member loop here without being added.
                                if (assignToCheckboxIsNotSupported && matchedResourceNames.Count > 0)
                                {
                                    nameFoundInSP = true;
                                    break;
                                }

                                if (newAssignedTo.Length > 0)
                                    newAssignedTo = newAssignedTo + ";#";

                                // SharePoint person values use the "id;#name" form, with further
                                // people added after ";#", for example "12;#Ann Lee;#15;#Bo Chan".
                                // The display name is taken from SharePoint, so the casing typed
                                // in the map is replaced.
                                newAssignedTo = newAssignedTo + member.ID + ";#" + member.DisplayName;

                                nameFoundInSP = true;
                                matchedResourceNames.Add(member.DisplayName);

                                break;
                            }
                        }

                        if (!nameFoundInSP)
                        {
                            notFoundMMResourcesSeperatedByComma.Add(name);
                            itemToNotFound = true;
                        }
                    }

                    //
                    // Update Resources to match success of SharePoint add.
                    //
                    if (matchedResourceNames.Count > 0)
                    {
                        string assignedTo = "";
                        if (splitChar == ';')
                        {
                            foreach (string assignedResource in matchedResourceNames)
                                assignedTo = assignedTo + assignedResource + "; ";
                        }
                        else
                            assignedTo = string.Join(", ", matchedResourceNames.ToArray());

                        _itemTopic.Task.Resources = assignedTo;
                    }
                    else
                        _itemTopic.Task.Resources = "";

                    //
                    // Log/report not found errors and update status
                    //
                    if (itemToNotFound)
                    {
                        string warningMessage = Res.Resources_MMResourcesNotFoundInSharePoint;
                        if (splitChar == ';')
                            warningMessage = warningMessage + " " + string.Join(";", notFoundMMResourcesSeperatedByComma.ToArray());
                        else
                            warningMessage = warningMessage + " " + string.Join(",", notFoundMMResourcesSeperatedByComma.ToArray());

                        UIMessaging.ShowMsg(warningMessage);
                    }

                    //
                    // If person matches up
                    //
                    if (spItemData.AssignedTo != newAssignedTo)
                    {
                        spItemData.AssignedTo = newAssignedTo;
                        updateItem = true;
                    }
                }
            }

            //
            // Categories
            //
            if (_theValues.TryGetValue("Categories", out newValue))
            {
                String newCategories = "";

                if (newValue != null)
                {
                    bool categoryNotFound = false;
                    bool categoryCheckboxIsNotSupported = false;

                    // keep track of these so if found none in SP, add a message about that category
                    // but only add that if the category checkbox is settable:
                    List<String> notFoundCategoriesSeperatedByComma = new List<string>();

                    string allNames = newValue as string;
                    // Categories use the same separator rule as assignees: a semicolon anywhere
                    // wins over commas.
                    string[] splitNames = (allNames.IndexOf(';') > -1) ? allNames.Split(';') : allNames.Split(',');

                    if (splitNames.Length > 1)
                    {
                        BaseColumn baseColumnCategories = spList.Schema["Categories"];
                        if (baseColumnCategories == null)
                        {
                            string message = Res.Categories_SPCategoriesNotFound;
                            UIMessaging.ShowMsg(message);
                            // This leaves the method without writing the item and without calling
                            // endExecution.
                            return;
                        }

                        //
                        // Genuine category checkbox - don't allow multiple
                        // either extensible list of categories or comma delimited don't require this
                        // validation:
                        //
                        if (baseColumnCategories is Choice)
                        {
                            Choice categoriesColumn = baseColumnCategories as Choice;

                            if (categoriesColumn.DisplayOption != Choice.DisplayOptions.Checkboxes)
                            {
                                categoryCheckboxIsNotSupported = true;
                                string message = Res.Categories_SingleValue_Warning;
                                UIMessaging.ShowMsg(message);
                            }
                        }
                    }

                    foreach (string category in splitNames)
                    {
                        if (category == null || category.Length == 0)
                            continue;

                        string name = category.Trim();
                        string shortName = name.ToLowerInvariant ();

                        bool foundThisCategory = false;

                        foreach (string match in spList.Categories)
                        {
                            if (shortName == match.ToLowerInvariant ())
                            {
                                if (newCategories.Length > 0)
                                    newCategories += ";";

                                // Matched categories are stored with a leading space after each
                                // separator. For example, "Red" then "Blue" gives " Red; Blue",
                                // while names added in the fill-in branch below get "; " and no
                                // leading space. The comparison with spItemData.Categories further
                                // down works on this exact string.
                                newCategories = newCategories + " " + match;
                                foundThisCategory = true;

                                if (categoryCheckboxIsNotSupported)
                                {
                                    if (matchedCategoryNames.Count > 0)
                                        break;
                                    else
                                        matchedCategoryNames.Add(match);
                                }
                                else
                                    matchedCategoryNames.Add(match);

                                break;
                            }
                        }

                        if(!foundThisCategory)
                        {
                            notFoundCategoriesSeperatedByComma.Add (name);
                            
                            // A column that is not a Choice is treated as open to new values. Only
                            // a Choice column with AllowFillIn off causes unknown categories to be
                            // reported instead of added.
                            BaseColumn baseColumn = spList.Schema["Categories"];
                            bool supportsAppendToList = true;
                            if (baseColumn is Choice)
                            {
                                supportsAppendToList = ((baseColumn as Choice).AllowFillIn);
                            }
                            
                            // if can't ADD a category to the list...
                            if ( !supportsAppendToList )
                            {
                                categoryNotFound = true;
                            }
                            else
                            {
                                // The new name is added to the cached category list, so later
                                // items in this list will find it as an existing category.
                                spList.Categories.Add (name);
                                if (newCategories.Length > 0)
                                    newCategories += "; ";
                                
                                newCategories = newCategories + name;
                            }          
                        }
                    }
                    
                    if ( categoryNotFound )
                    {
                        string warningMessage = Res.Categories_SPCategoriesNotFound;
                        warningMessage = warningMessage + " " + string.Join(",", notFoundCategoriesSeperatedByComma.ToArray());
                        UIMessaging.ShowMsg(warningMessage);
                    }
                    
                    if (spItemData.Categories != newCategories)
                    {
                        spItemData.Categories = newCategories;
                        updateItem = true;
                    }
                }
            }

            //
            // Description
            //
            if (updateItem)
            {
                // The Body is copied only when another issue field has already changed. A
                // notes-only change on an issue therefore writes nothing.
                if (_theValues.TryGetValue("Body", out newValue))
                {
                    spItemData.Description = (String)newValue;
                }  
            }

            // The item is written only when priority, assignees or categories differ from the
            // stored values.
            if (updateItem)
            {
                spItemData.Write();

                if (spItem.Cancelled)
                {
                    endExecution(CommandResult.Cancelled);
                    return;
                }

                if (!spItem.Success)
                {
                    handleError(spItem.Message);
                    return;
                }
            }
            else
            {
                // Nothing changed in SharePoint. The topic is refreshed only when errors were
                // recorded, so that warnings from priority, person or category matching still
                // reach the map.
                if (_errors != null && _errors.Count > 0)
                    updateTopic();

                endExecution(CommandResult.Successful);
            }
        }

        /// <summary>
        /// Updates the stored topic data after the call to spItem.UpdateItem(TaskData);
        /// Only required when the SharePoint item is created.
        /// </summary>
        void spItem_UpdateItemCompleted(object sender)
        {
            try
            {
                Item item = sender as Item;
                // The handler is detached first so that a later write on the same cached Item does
                // not call back into this finished command.
                item.UpdateItemCompleted -= _itemUpdateCompletedHandler;

                if (item.Success)
                {
                    _spItem = item;
                    // After a successful write, the topic is rewritten only for new items, which
                    // need the server ID stored, or when warnings were recorded. A plain update
                    // just finishes.
                    if (_createNewItem || (_errors != null && _errors.Count > 0))
                    {
                        // A created item that comes back with no ID is reported as an access
                        // problem rather than a write failure.
                        if (Utils.IsBlank(_spItem.ID))
                        {
                            //
                            // The item was not given an ID by SharePoint.
                            //
                            handleError(CommandErrors.ErrorCode.InsufficientAccess, "", null, true, true);
                        }
                        else
                        {
                            updateTopic();
                            endExecution(CommandResult.Successful);
                        }
                    }
                    else
                        endExecution(CommandResult.Successful);
                }
                else
                {
                    handleError(item.Message);
                }
            }
            catch (Exception e)
            {
                handleError(e.Message);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        private bool disposeListsRetriever()
        {
            bool status = true;
            try
            {
                if (_listsRetriever != null)
                    { _listsRetriever.Dispose(); _listsRetriever = null; }
            }
            catch (Exception e)
            {
                status = false;
                Logging.LogException(e, "Error disposing of the Lists retriever in the ItemUpdater.");
            }

            return status;
        }
    }
}
