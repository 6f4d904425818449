/*
 * Opens a SharePoint create form for a chosen list, or updates fields on an existing task item.
 * executeOperation reads the site's lists asynchronously and attaches a completion handler chosen
 * by the operation. The handler finds the list whose ID equals _listID. For a create, it builds a
 * create-form URI and shows it in the embedded browser. For an update, it requests the item, and
 * getItemCompleted applies the stored Priority and PercentComplete values and writes them. The
 * fields carry state from the public call to these later callbacks, and the retriever is disposed
 * when the work ends.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TelmeTro.ErrorsAndReporting;
using TelmeTro.Commands;
using DraraVan;
using System.Windows;
using DraraVan.Data;
using DraraVan.Columns;
using DraraVan.Utilities;

namespace TelmeTro.SharePointItems
{
    class CRUDItem : IDisposable
    {
        /// <summary>
        /// executeOperation attaches a handler only for Create and Update; Read or Delete would run
        /// the retrieval with no handler attached.
        /// </summary>
        public enum Operation { Create, Update, Read, Delete }
	
        string _siteURL = "";
        System.Uri _siteURI;
        string _listID = "";
        string _folderPath = "";
        bool _isFolder;
        string _itemID = "";
        /// <summary>
        /// New values keyed by field name, set by update and read later in getItemCompleted; only
        /// the keys "Priority" and "PercentComplete" are applied.
        /// </summary>
        SortedList<string, string> _propertyValues;

        DraraVan.Connectors.List _list;
        SPListsRetriever _spListRetriever;
        
        public CRUDItem(string siteUrl, string listID, string folderPath , bool isFolder)
        {
            _siteURL = siteUrl;
            _siteURI = General.BuildContainerUri(siteUrl);
            _listID = listID;
            // A null folderPath leaves _folderPath at its initial "", while an empty string sets
            // it to null; a non-empty path goes through Lookup.ParseValue first.
            if (folderPath != null)
            {
                if (folderPath.Length > 0)
                    _folderPath = Lookup.ParseValue(folderPath);
                else
                    _folderPath = null;
            }
            _isFolder = isFolder;
        }
        public void Dispose()
        {
            if (_spListRetriever != null)
            {
            }
        }

        #region Create
        public void create()
        {
            executeOperation(Operation.Create);   
        }
        #endregion 
        #region Update
        /// <summary>
        /// The item ID and values go into fields before executing because the handlers that use
        /// them run after the retrieval finishes.
        /// </summary>
        public void update(string itemID, SortedList<string, string> propertyValues)
        {
            _itemID = itemID;
            _propertyValues = propertyValues;
            executeOperation(Operation.Update);
        }
        #endregion

        /// <summary>
        /// The retriever is owned here until Execute(true) succeeds; after that the completion
        /// handler disposes it.
        /// </summary>
        private void executeOperation(Operation op)
        {
            DraraVan.Connectors.Site site;

            try
            {
                site = SPUtils.GetGALVOMEXSite(GALVOMEXLogReporter.SubReporter, _siteURL);
                _spListRetriever = new SPListsRetriever(site);
                // Only one handler is subscribed for each call, so the event decides whether the
                // create or the update path runs.
                switch (op)
                { 
                    case Operation.Create: 
                        _spListRetriever.ExecutionFinished += new ExecutionFinishedEventHandler(_spListRetriever_CreateExecutionFinished);
                        break;
                    case Operation.Update:
                        _spListRetriever.ExecutionFinished += new ExecutionFinishedEventHandler(_spListRetriever_UpdateExecutionFinished);
                        break;
                }  

                if (_spListRetriever.Execute(true))
                {
                    // Disposed on SPListsRetriever_ExecutionFinished event.
                }
                else
                {
                    _spListRetriever.Dispose();
                }
            }
            catch (Exception ex)
            {
                // If the failure came after the retriever was built, it is disposed here, so no
                // handler is left holding it.
                UIMessaging.ShowErrorMsg(Res.ErrMsg_ReadingSPLists + "  " + ex.Message);
                if (_spListRetriever != null)
                    _spListRetriever.Dispose();
            }
        }
        #region Execution Finished Event Handlers
        private void _spListRetriever_CreateExecutionFinished(Object Sender)
        {
            System.Uri createUri;
            try
            {
                // Opening the form needs both a successful retrieval and an enabled browser
                // add-in. If the add-in is disabled, the else branch still shows the reading error
                // unless the retrieval was cancelled.
                if (_spListRetriever.Success && MMAppContext.Instance.EmbeddedBrowser.IsBrowserAddInEnabled)
                {
                    // Matchup retrieved lists to the selected GUID.

                    foreach (DraraVan.Connectors.List list in _spListRetriever.Site.Lists)
                    {
                        // Plain string equality is ordinal and case-sensitive, so the list ID must
                        // match character for character, including case and braces.
                        if (list.ID == _listID)
                        {

                            _list = list;
                            // Create the browser URI.
                            createUri = DraraVan.Utilities.SharePoint.BuildCreateUri(_list.CreateUri, _folderPath, _isFolder);
                            // Invoke form containing the SharePoint browser.
                            MMAppContext.Instance.EmbeddedBrowser.InvokeMMBrowser(createUri);
                            // Stops at the first matching list, so only one form is opened.
                            break;
                        }
                    }
                }
                else
                {
                    if (!_spListRetriever.Cancelled)
                        UIMessaging.ShowErrorMsg(Res.ErrMsg_ReadingSPLists);
                }
            }
            catch (Exception exception)
            {
                UIMessaging.ShowErrorMsg(Res.ErrMsg_ReadingSPLists + "  " + exception.Message);
            }
            finally
            {
                // Create handling ends here, so the retriever is disposed whether the form opened,
                // an error was shown or an exception was caught.
                if (_spListRetriever != null)
                    _spListRetriever.Dispose();
            }
        }
        /// <summary>
        /// Unlike the create handler, this one leaves the retriever open; getItemCompleted disposes
        /// it after the item request completes.
        /// </summary>
        private void _spListRetriever_UpdateExecutionFinished(Object Sender)
        {
            try
            {
                if (_spListRetriever.Success)
                {
                    // Matchup retrieved lists to the selected GUID.

                    foreach (DraraVan.Connectors.List list in _spListRetriever.Site.Lists)
                    {
                        if (list.ID == _listID)
                        {
                            _list = list;
                            // The callback is subscribed before GetItem so the completion is
                            // handled when it arrives.
                            _list.GetItemCompleted += new DraraVan.Connectors.BaseConnector.DraraVanSharePointCallback2(getItemCompleted);
                            _list.GetItem(_folderPath, _itemID);
                            break;
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                UIMessaging.ShowErrorMsg(Res.ErrMsg_ReadingSPLists + "  " + exception.Message);
            }
        }

        private void getItemCompleted(object sender, object data)
        {
            try
            {
                DraraVan.Data.TaskData item;
                string priority;
                string percentComplete;
                double percentValue;
                bool itemUpdated;

                // Update record.
                DraraVan.Connectors.List list = (DraraVan.Connectors.List)sender;
                DraraVan.Connectors.Item receivedItem = (DraraVan.Connectors.Item)data;

                DraraVan.Connectors.List.ListTypes listType = SPUtils.GetListType(list);

                // A null item means nothing was received; the finally block still disposes the
                // retriever.
                if (receivedItem != null)
                {
                    // Only task lists are updated; any other list type falls through and writes
                    // nothing.
                    switch (listType)
                    { 
                        case DraraVan.Connectors.List.ListTypes.Tasks: 
                            item = new TaskData(receivedItem);
                            itemUpdated = false;
                            if (_propertyValues.TryGetValue("Priority", out priority))
                            {
                                item.Priority = priority;
                                itemUpdated = true;
                            }
                            if (_propertyValues.TryGetValue("PercentComplete", out percentComplete))
                            {
                                // The raw string is converted by SPNumberToPercentComplete before
                                // it is assigned to the double property.
                                percentValue = DraraVan.Columns.Number.SPNumberToPercentComplete(percentComplete);
                                item.PercentComplete = percentValue;
                                itemUpdated = true;
                            }
                            // Write runs only if at least one known key was present. For example,
                            // values holding only "Title" leave the item unwritten.
                            if (itemUpdated)
                                item.Write();
                            break;
                    }
                }
            }
            finally
            {
                // There is no catch here, so an exception from the cast or the write propagates
                // after the retriever is disposed.
                if (_spListRetriever != null)
                    _spListRetriever.Dispose();
            }
        }        

        #endregion Event Handlers
    }
}
