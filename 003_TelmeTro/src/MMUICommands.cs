using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Elnerex.MindManager;
using Elnerex.MindManager.Interop;
using DraraVan;
using static DraraVan.Connectors.List;
using TelmeTro.SharePointItems;
using System.IO;
using TelmeTro.SiteConnections;
using TelmeTro.Commands;
using TelmeTro.Utilities;
using static DraraVan.Connectors.Site;
using TelmeTro.Data;
using TelmeTro.MMHelpers;
using System.Xml;

namespace TelmeTro
{
    /// <summary>
    /// 
    /// This class encapsulates the ribbon/command initialization 
    /// that is used by the SharePoint MindManager Add-In
    /// 
    /// </summary>
    partial class MMUICommands : SPAIBackGroundWorker    
    {
        #region private members

        // these are the guids the MindManager uses to determine which
        // buttons go on the ribbon
        private const string ribbonSendToGroupUri = @"http://www.elnerex.com/MindManager/Ribbon/2007/SendTasksToGroup";
        private const string ribbonQueriesGroupUri = @"http://www.elnerex.com/MindManager/Ribbon/2007/QueriesGroup";        

        Elnerex.MindManager.Interop.Control _mainSPAIDropdown = null;
        Elnerex.MindManager.Interop.Control _taskSPAIDropdown = null;
        /// <summary>
        /// The main SPAI command - used to retrive the ribbon
        /// </summary>
        private Command _mainSPAICommand = null;
        private ICommandEvents_UpdateStateEventHandler _mainCmdUpdateState = null;
        private ICommandEvents_UpdateCommandEventHandler _mainCmdUpdateCommand = null;

        private List<MMUICommand> _uiCommands = null;
        #endregion

        #region Constructor            

        /// <summary>
        /// ctor
        /// </summary>
        public MMUICommands()
        {
            _uiCommands = new List<MMUICommand>();
            _logOperationDescription = "Adding Ribbon Commands";            
        }
        #endregion

        #region public methods

        /// <summary>
        /// Adds a UI command to the list
        /// </summary>
        /// <param name="cmdName">UI command name</param>
        /// <param name="cmdToolTipShort">Short version of the tool tip</param>
        /// <param name="cmdToolTipLong">Long version of the tool tip</param>
        /// <param name="accelerator">Accelerator string</param>
        /// <param name="location">location on the ribbon</param>
        /// <param name="commandMethod">command to execute</param>  
        /// <param name="ctrlCollection"></param>
        public void Add(string cmdName, string cmdToolTipShort, string cmdToolTipLong, string accelerator,
            MMUICommand.CommandScope location, MMUICommand.commandCallback commandMethod, Controls ctrlCollection)
        {
            // Shorter overload: no dynamic menu, and state is not checked across every selected
            // topic.
            Add(cmdName, cmdToolTipShort, cmdToolTipLong, accelerator, location, commandMethod, ctrlCollection, MmDynamicMenu.mmDynamicMenuNone, false);
        }

        /// <summary>
        /// Adds a UI command to the list
        /// </summary>
        /// <param name="cmdName">UI command name</param>
        /// <param name="cmdToolTipShort">Short version of the tool tip</param>
        /// <param name="cmdToolTipLong">Long version of the tool tip</param>
        /// <param name="accelerator">Accelerator string</param>
        /// <param name="location">location on the ribbon</param>
        /// <param name="commandMethod">command to execute</param>  
        /// <param name="ctrlCollection"></param>
        /// <param name="dynamicMenu">attach the ribbon item to a dynamic menu</param>
        /// <param name="checkAllSelectedForState">indicated that the command's state should be determined by checking the states of the topics that are selected</param>
        public void Add(string cmdName, string cmdToolTipShort, string cmdToolTipLong, string accelerator,
            MMUICommand.CommandScope location, MMUICommand.commandCallback commandMethod, Controls ctrlCollection, MmDynamicMenu dynamicMenu, bool checkAllSelectedForState)
        {
            // Command names are the identity key: a second Add with a name already in the list
            // only places the existing command's button into the new control collection. The
            // tooltips, accelerator, scope, callback, dynamic menu and state flag passed the
            // second time are ignored, so one command can appear in several menus but keeps its
            // first settings.
            MMUICommand cmd = _uiCommands.Find(
                delegate(MMUICommand uiCommand)
                {
                    return uiCommand.CommandName == cmdName;
                }
            );

            if (cmd != null)
            {
                ctrlCollection.AddButton(cmd.MmCommand);
            }
            else
            {
                // First registration of this name; the MMUICommand is built from every argument
                // and kept in _uiCommands so that CleanUp can release it later.
                MMUICommand uiCommand = new MMUICommand(
                    cmdName, cmdToolTipShort, cmdToolTipLong, accelerator, location, commandMethod,
                    ctrlCollection, dynamicMenu); 
                // When true, the command's enabled state is decided from all selected topics
                // rather than only one; the send and refresh entries below pass true.
                uiCommand.UseAllSelectedToDetermineState = checkAllSelectedForState;
                _uiCommands.Add(uiCommand);
            }
        }

        /// <summary>
        /// Tears down everything this class registered. Each MMUICommand is cleaned up first, then
        /// the main command's COM event handlers are detached, and only then is the command itself
        /// released.
        /// </summary>
        public void CleanUp()
        {
            foreach (MMUICommand cmd in _uiCommands)
            {
                cmd.CleanUp();
            }

            // remove the command event handlers                          
            if (_mainSPAICommand != null)
            {
                // Events have to be detached with the same delegate instance that was attached.
                // That is why both handlers are kept in fields rather than created inline.
                _mainSPAICommand.UpdateState -= _mainCmdUpdateState;
                _mainCmdUpdateState = null;

                _mainSPAICommand.UpdateCommand -= _mainCmdUpdateCommand;
                _mainCmdUpdateCommand = null;

                // This repeats the outer null check; the release happens once and the field is
                // cleared afterwards, so a second CleanUp call skips the whole block.
                if (_mainSPAICommand != null)
                {
                    ComUtilities.Release(_mainSPAICommand);
                }
                _mainSPAICommand = null;
            }

            // The dropdown controls are COM objects held by this class and are released separately
            // from the command.
            if (_mainSPAIDropdown != null)
            {
                ComUtilities.Release(_mainSPAIDropdown);
                _mainSPAIDropdown = null;
            }

            if (_taskSPAIDropdown != null)
            {
                ComUtilities.Release(_taskSPAIDropdown);
                _taskSPAIDropdown = null;
            }

        }

        #endregion

        /// <summary>
        /// Background-worker entry point; all ribbon setup happens in initializeUICommands.
        /// </summary>
        protected override void doWork()
        {
            initializeUICommands();
        }        

        #region private methods
        /// <summary>
        /// Remove the sharepoint menu
        /// </summary>
        /// <param name="cmdRibbonGroup"></param>
        private void removeSpaiRibbonCommand(RibbonGroup cmdRibbonGroup)
        {
            // Controls are matched by caption text, so a renamed title resource stops this lookup
            // from finding the button. Only the first match is deleted.
            foreach (Elnerex.MindManager.Interop.Control ctrl in cmdRibbonGroup.GroupControls)
            {
                if (ctrl.Caption.Equals(Res.Cmd_MainButton_Title))
                {
                    ctrl.Delete();
                    break;
                }
            }
        }

        /// <summary>
        /// remove the send menus
        /// </summary>
        /// <param name="sendRibbonGroup"></param>
        private void removeSendRibbonCommand(RibbonGroup sendRibbonGroup)
        {
            // Same caption-based removal as above, keyed on the send button title, and only the
            // first match is deleted.
            foreach (Elnerex.MindManager.Interop.Control ctrl in sendRibbonGroup.GroupControls)
            {
                if (ctrl.Caption.Equals(Res.SendToSPRibbon_MainBtnTitle))
                {
                    ctrl.Delete();
                    break;
                }
            }
        }        

        /// <summary>
        /// adds the buttons to the ribbon
        /// </summary>
        /// <param name="ribbonGroup"></param>
        private Elnerex.MindManager.Interop.Control addButtonToRibbon(RibbonGroup ribbonGroup)
        {
            // add the main button 
            Elnerex.MindManager.Interop.Control mainSPAICtrl = ribbonGroup.GroupControls.AddButton(_mainSPAICommand);

            // the send to command is a submenu
            this.Add(Res.SendToSPRibbon_SendBtnTitle, "", "",
                Res.SendToSPRibbon_SendHotKey,
                MMUICommand.CommandScope.AllNonBusinessTopics, new MMUICommand.commandCallback(sendTopicToSP_Click), mainSPAICtrl.Controls, MmDynamicMenu.mmDynamicMenuSendTo, true);

            // import/create commands                                
            mainSPAICtrl.Controls.AddLabel(Res.Ribbon_Query_Menu_Label);

            // Every entry below follows the same pattern: a resource title, two tooltips, an
            // accelerator, a scope and a click handler, attached to the main button's submenu. The
            // order of these calls and of the labels and separators is the order the menu shows.
            this.Add(Res.Cmd_Documents_Title,
                Res.Cmd_Documents_ToolTipShort,
                Res.Cmd_Documents_ToolTip,
                Res.Cmd_Documents_Accelerator,
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(addDocumentsMapPart_Click), mainSPAICtrl.Controls);

            // This entry takes the About accelerator, not an Images one.
            this.Add(Res.Cmd_Images_Title,
                Res.Cmd_Images_ToolTipShort,
                Res.Cmd_Images_ToolTip,
                Res.Cmd_About_Accelerator,
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(addImagesMapPart_Click), mainSPAICtrl.Controls);

            this.Add(Res.Cmd_List_Title,
                Res.Cmd_List_ToolTipShort,
                Res.Cmd_List_ToolTip,
                Res.Cmd_List_Accelerator,
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(addSharePointListMapPart_Click), mainSPAICtrl.Controls);

            this.Add(Res.Cmd_CustomList_Title,
                Res.Cmd_CustomList_ToolTipShort,
                Res.Cmd_CustomList_ToolTip,
                Res.Cmd_CustomList_Accelerator,
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(addSharePointCustomListMapPart_Click), mainSPAICtrl.Controls);

            this.Add(Res.Cmd_Calendar_Title,
                Res.Cmd_Calendar_ToolTipShort,
                Res.Cmd_Calendar_ToolTip,
                Res.Cmd_Calendar_Accelerator,
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(addCalendarMapPart_Click), mainSPAICtrl.Controls);

            this.Add(Res.Cmd_Tasks_Title,
                Res.Cmd_Tasks_ToolTipShort,
                Res.Cmd_Tasks_ToolTip,
                Res.Cmd_Tasks_Accelerator,
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(addTasksMapPart_Click), mainSPAICtrl.Controls);

            this.Add(Res.Cmd_Issues_Title,
                Res.Cmd_Issues_ToolTipShort,
                Res.Cmd_Issues_ToolTip,
                Res.Cmd_Issues_Accelerator,
               MMUICommand.CommandScope.None, new MMUICommand.commandCallback(addIssuesMapPart_Click), mainSPAICtrl.Controls);

            // add a seperator between the "create" commands and the search command
            mainSPAICtrl.Controls.AddSeparator();

            this.Add(Res.Cmd_Search_Title,
                Res.Cmd_Search_ToolTipShort,
                Res.Cmd_Search_ToolTip,
                Res.Cmd_Search_Accelerator,
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(addSearchMapPart_Click), mainSPAICtrl.Controls);

            // add a seperator between the "create" commands and the site explorer command
            mainSPAICtrl.Controls.AddSeparator();

            this.Add(Res.Cmd_SiteExplorer_Title,
                Res.Cmd_SiteExplorer_ToolTipShort,
                Res.Cmd_SiteExplorer_ToolTip,
                Res.Cmd_SiteExplorer_Accelerator,
               MMUICommand.CommandScope.None, new MMUICommand.commandCallback(addSiteExplorerMapPart_Click), mainSPAICtrl.Controls);

            // add new folder command
            mainSPAICtrl.Controls.AddLabel(Res.Ribbon_Management_Menu_Label);

            this.Add(Res.Cmd_NewSPFolder_Title,
                Res.Cmd_NewSPFolder_ToolTipShort,
                Res.Cmd_NewSPFolder_ToolTip,
                Res.Cmd_NewSPFolder_Accelerator,
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(createNewSPFolder), mainSPAICtrl.Controls);

            // add new item command.
            this.Add(Res.Cmd_NewSPItem_Title,
                Res.Cmd_NewSPItem_ToolTipShort,
                Res.Cmd_NewSPItem_ToolTip,
                Res.Cmd_NewSPItem_Accelerator,
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(createNewSPItem), mainSPAICtrl.Controls);

            // add a seperator between the new folder \ item commands and dashboards
            mainSPAICtrl.Controls.AddSeparator();

            // create the new dashboard command            
            this.Add(Res.Cmd_Dashboard_Title,
                Res.Cmd_Dashboard_ToolTipShort,
                Res.Cmd_Dashboard_ToolTip,
                Res.Cmd_Dashboard_Accelerator,
                MMUICommand.CommandScope.Universal, new MMUICommand.commandCallback(createNewDashBoard), mainSPAICtrl.Controls);

            // add a seperator between the dashboard command and the syncing commands
            mainSPAICtrl.Controls.AddSeparator();

            // The refresh entries have empty tooltips and use all-selected state checking. Refresh
            // Selected applies to synchronized topics, and Refresh All is scoped to maps that
            // contain such topics.
            this.Add(Res.SendToSPRibbon_RefreshSelectedBtnTitle, "", "",
                Res.SendToSPRibbon_RefreshSelectedBtnHotkey,
                MMUICommand.CommandScope.AllSPCTopics, new MMUICommand.commandCallback(refreshSelected_Click), mainSPAICtrl.Controls, MmDynamicMenu.mmDynamicMenuNone, true);

            this.Add(Res.SendToSPRibbon_RefreshAllBtnTitle, "", "",
                Res.SendToSPRibbon_RefreshAllBtnHotkey,
                MMUICommand.CommandScope.MapHasSPTopics, 
                new MMUICommand.commandCallback(refreshAll_Click), mainSPAICtrl.Controls, MmDynamicMenu.mmDynamicMenuNone, true);

            mainSPAICtrl.Controls.AddLabel(Res.Ribbon_Import_Menu_Label);

            // import commands
            this.Add(Res.Cmd_ImportResources_Title,
                Res.Cmd_ImportResources_ToolTipShort,
                Res.Cmd_ImportResources_ToolTip,
                Res.Cmd_ImportResources_Accelerator,
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(importSPResources_Click), mainSPAICtrl.Controls);

            // Import Categories is registered with no accelerator.
            this.Add(Res.Cmd_ImportCategories_Title,
                Res.Cmd_ImportCategories_ToolTipShort,
                Res.Cmd_ImportCategories_ToolTip,
                "",
                MMUICommand.CommandScope.None, new MMUICommand.commandCallback(importSPCategories_Click), mainSPAICtrl.Controls);

            // The caller receives the main button control so it can keep and later release it.
            return mainSPAICtrl;
        }

        /// <summary>
        /// handles the update command event of the main command
        /// </summary>
        private void _mainSPAICommand_UpdateCommand()
        {
        }

        /// <summary>
        /// enables / disables the ribbon dropdown
        /// </summary>
        /// <param name="pEnabled"></param>
        /// <param name="pChecked"></param>
        private void _mainSPAICommand_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            // The main dropdown is enabled only while the add-in is enabled. Child entries are
            // enabled or disabled one by one, because disabling the parent also disables children
            // that do not support it.
            if (MMAppContext.Instance.AddInEnabled == false)
            {
                pEnabled = false;
            }
            else
            {   
                // enable the ribbon
                pEnabled = true;
            }

            // disabling the main 'dropdown' causing all children to 
            // become disabled - even if they don't support it
            // so disabling them individuated

            // scenarios to hide and show the entire spai ribbon menu
            if (MMAppContext.Instance.MMApp.Edition != MmEdition.mmEdition17Enterprise)
            {                                
                // The whole menu is shown only when the host reports the Enterprise edition
                // checked here, and hidden for every other edition. This is re-evaluated on each
                // state update.
                _mainSPAICommand.VisibleInRibbon = false;
            }
            else 
            {
                _mainSPAICommand.VisibleInRibbon = true;
            }                      
        }

        /// <summary>
        /// Inserts the map-part template file for the given sync type as a subtopic of the selected
        /// topic, or of the central topic when nothing is selected. Nothing happens when no
        /// document is open.
        /// </summary>
        private void addMapPart(SyncDefinitionType syncDefType)
        {
            Topic srcTopic = null;
            try
            {
                if (MMAppContext.Instance.MMApp.ActiveDocument != null)
                {
                    string filePath = MMUtils.GetSPMapPartFilePath(syncDefType);
                    // A missing template file is reported to the user rather than thrown.
                    if (File.Exists(filePath) == true)
                    {
                        // get the target topic (default to central topic if no selected topic)
                        srcTopic = MMUtils.GetSelectedTopic();

                        if (srcTopic == null)
                        {
                            srcTopic = MMAppContext.Instance.MMApp.ActiveDocument.CentralTopic;
                        }

                        srcTopic.AllSubTopics.Add(filePath);
                    }
                    else
                    {
                        UIMessaging.ShowMsg(Res.ErrMsg_AddingNewMapPart + "  " + Res.ErrMsgDetails_CantGetMapPart);
                    }
                }
            }

            catch (System.Exception ex)
            {
                ErrorHandling.HandleException(ex, Res.ErrMsg_AddingNewMapPart, true);
            }
            finally
            {
                // The topic came from COM and is released whether the insert succeeded or failed.
                if (srcTopic != null)
                {
                    ComUtilities.Release(srcTopic);
                }
            }
        }

       /// <summary>
        /// sends the topics to the sharepoint connector
        /// </summary>
        private void sendSelectedToSharePoint()
        {                        
            // The selected topics are COM objects owned here and are released in finally, even if
            // the dialog throws.
            List<Topic> selectedTopics = MMUtils.GetSelectedTopics();
            try
            {
                // display the generic from for sp connections - pass null for the site url to show all available siteurls
                List<ListTypes> allowedListTypes = new List<DraraVan.Connectors.List.ListTypes>();
                allowedListTypes.Add(DraraVan.Connectors.List.ListTypes.Generic);

                // Passing null for the site URL offers every stored connection. Only generic lists
                // are allowed as targets.
                SPItem.DialogCreate(MMAppContext.Instance.MMApp, AppSiteConnections.Connections, null, allowedListTypes, null, false, selectedTopics);
            }
            finally
            {
                // cleanup the list of Topics
                foreach (Topic selectedTopic in selectedTopics)
                {
                    ComUtilities.Release(selectedTopic);
                }
            }
        }        

        /// <summary>
        /// creates a new sharepoint dashboard map
        /// </summary>
        private void createNewDashBoard()
        {
            MMAppContext.Instance.DashboardBusinessTopic.CreateNewDashboard();
        }

        /// <summary>
        /// creates a new sharepoint item (currently generic lists only)
        /// </summary>
        private void createNewSPItem()
        {
            // Shared with createNewSPFolder; the only difference between the two is this flag.
            bool createFolder = false;
            this.createItem(createFolder);
        }

        /// <summary>
        /// Associates a topic with an existing SharePoint site connection
        /// </summary>
        private void addToSiteConnections_Click()
        {
            // The selected topic obtained here is not released in this method.
            Topic topic = MMUtils.GetSelectedTopic();
            MMTopic.AddToSiteConnections(topic, false);
        }

        /// <summary>
        /// creates a new sharepoint folder ( currently folder only )
        /// </summary>
        private void createNewSPFolder()
        {
            bool createFolder = true;
            this.createItem(createFolder);
        }

        /// <summary>
        /// creates a new item ( folder for item ) in the selected map
        /// </summary>
        private void createItem(bool isFolder)
        {
            Topic topic = null;            

            try
            {
                // Nothing happens while the add-in is disabled.
                if (!MMUtils.IsAddInEnabled(false))
                {
                    return;
                }                

                topic = MMUtils.GetSelectedTopic();

                // With no selected topic, a general context is used instead of one derived from a
                // topic.
                SharePointContext context = null;
                if (topic != null)
                {
                    context = MMUtils.GetSPContext(topic);                    
                }
                else
                {
                    context = MMUtils.CreateGeneralSPContext();
                }
  
                // When the context already identifies both a site and a list, the item is created
                // directly in that list, under the context's folder path, without showing a
                // dialog.
                if (!Utils.IsBlank(context.SiteURL) 
                    && !Utils.IsBlank(context.ListID))
                {                                       
                    string siteURL = context.SiteURL;
                    string listID = context.ListID;                    
                    string parentPath = context.FolderPath;

                    SPItem.Create(siteURL, listID, parentPath, isFolder);
                }
                else
                {
                    // Otherwise the dialog's connection choices are narrowed: the topic's own site
                    // if it has one, then the sites in whose scope it falls, and finally all
                    // connections.
                    SPSiteConnections allowedConnections = new SPSiteConnections();

                    // If the topic is already synchronized, display only that site connection
                    if (!Utils.IsBlank(context.SiteURL))
                    {
                        SPSiteConnection connection = AppSiteConnections.Connections.GetSiteConnectionByUrl(context.SiteURL);
                        allowedConnections.AddSiteConnection(connection);
                    }
                    // otherwise, If the topic is within the scope of other site connections, display those
                    else if (context.AvailableSiteUrls != null && context.AvailableSiteUrls.Count > 0)
                    {
                        foreach (string url in context.AvailableSiteUrls)
                        {
                            SPSiteConnection connection = AppSiteConnections.Connections.GetSiteConnectionByUrl(url);
                            // URLs with no matching stored connection are skipped.
                            if (connection != null)
                            {
                                allowedConnections.AddSiteConnection(connection);
                            }
                        }
                    }
                    // otherwise, display all site connections
                    else
                    {
                        // This hands over the shared application collection itself rather than a
                        // filtered copy.
                        allowedConnections = AppSiteConnections.Connections;
                    }
                    

                    SPItem.DialogCreate(MMAppContext.Instance.MMApp, allowedConnections, null, context.AvailableTypes, null, isFolder);
                }
            }
            catch (System.Exception ex)
            {
                // Failures are reported with the exception message appended and are not rethrown.
                UIMessaging.ShowErrorMsg(Res.ErrMsg_CreatingNewSPItem + "  " + ex.Message);
            }
            finally
            {
                if (topic != null)
                {
                    ComUtilities.Release(topic);
                }
            }            
        }

        /// <summary>
        /// adds the sp list map part
        /// </summary>
        private void addSharePointListMapPart_Click()
        {
            this.addMapPart(TelmeTro.Data.SyncDefinitionType.SharePointList);
        }

        /// <summary>
        /// adds the sp custom list map part
        /// </summary>
        private void addSharePointCustomListMapPart_Click()
        {
            this.addMapPart(TelmeTro.Data.SyncDefinitionType.SharePointCustomList);
        }

        /// <summary>
        /// adds the sp documents map part
        /// </summary>
        private void addDocumentsMapPart_Click()
        {
            this.addMapPart(TelmeTro.Data.SyncDefinitionType.SharePointDocuments);
        }

        /// <summary>
        /// launches the sp map part file site explorer
        /// </summary>
        private void addSiteExplorerMapPart_Click()
        {
            this.addMapPart(TelmeTro.Data.SyncDefinitionType.SiteExplorer);
        }        

        /// <summary>
        /// launches the tasks detail
        /// </summary>
        private void addTasksMapPart_Click()
        {
            this.addMapPart(TelmeTro.Data.SyncDefinitionType.MyTasks);
        }

        /// <summary>
        /// launches the issues detail
        /// </summary>
        private void addIssuesMapPart_Click()
        {
            this.addMapPart(TelmeTro.Data.SyncDefinitionType.Issues);
        }

        /// <summary>
        /// launches the calendar detail
        /// </summary>
        private void addCalendarMapPart_Click()
        {
            this.addMapPart(TelmeTro.Data.SyncDefinitionType.MyCalendar);
        }

        /// <summary>
        /// launches the search map part
        /// </summary>
        private void addSearchMapPart_Click()
        {
            this.addMapPart(TelmeTro.Data.SyncDefinitionType.SharePointSearch);
        }

        /// <summary>
        /// launches the images map part
        /// </summary>
        private void addImagesMapPart_Click()
        {
            this.addMapPart(TelmeTro.Data.SyncDefinitionType.Images);
        }
        

        /// <summary>
        /// sends the selected topic to SharePoint
        /// </summary>
        private void sendTopicToSP_Click()
        {
            this.sendSelectedToSharePoint();
        }

        /// <summary>
        /// refreshes the selected map part
        /// </summary>
        private void refreshSelected_Click()
        {
            List<Topic> selectedTopics = MMUtils.GetSelectedTopics();
            try
            {
                // The map parts to refresh are keyed by topic GUID, so a topic selected twice is
                // refreshed once.
                Dictionary<string, Topic> mapPartsToRefresh = new Dictionary<string, Topic>();

                // add the selected map parts
                foreach (Topic topic in selectedTopics)
                {
                    // The first pass collects the selected map-part roots.
                    if (MMTopic.IsSPAIMapPart(topic))
                    {
                        mapPartsToRefresh.Add(topic.Guid, topic);
                    }
                }

                // check if selected map parts not included as well as adding the topics to the list
                foreach (Topic topic in selectedTopics)
                {
                    // The second pass adds individually synchronized topics, but only when their
                    // owning map part is not already queued. Refreshing the whole map part covers
                    // them, so refreshing them again would duplicate the work. The order of these
                    // two passes is what makes that check work.
                    if (MMTopic.IsSynchronizedTopic(topic))
                    {               
                        string mapPartGuid = MMTopic.GetTopicAttrVal(topic, MMTopic.TopicAttrs.SpaiMapPartGuid);
                        if (!mapPartsToRefresh.ContainsKey(mapPartGuid)
                            && !mapPartsToRefresh.ContainsKey(topic.Guid))
                        {
                            mapPartsToRefresh.Add(topic.Guid, topic);                            
                        }
                    }                                        
                }

                // refresh each map part
                foreach(Topic topic in mapPartsToRefresh.Values)
                {
                    // Map parts get a full refresh and plain synchronized topics get a topic-level
                    // refresh.
                    if (MMTopic.IsSPAIMapPart(topic))
                    {
                        SyncManager.Instance.RefreshMapPart(topic, true);
                    }
                    else
                    {
                        SyncManager.Instance.RefreshTopic(topic);
                    }
                }
            }

            catch (Exception ex)
            {
                // Errors are shown to the user; the topics are released regardless.
                UIMessaging.ShowEx(ex, Res.ErrMsg_RefreshingSelected);                
            }
            finally
            {
                foreach (Topic topic in selectedTopics)
                {
                    ComUtilities.Release(topic);
                }
            }
        }

        private void refreshAll_Click()
        {            
            // The whole active document is refreshed with the second argument set to false, unlike
            // the selected-part refresh, which passes true.
            SyncManager.Instance.RefreshMap(MMAppContext.Instance.MMApp.ActiveDocument, false);
        }

        /// <summary>
        /// launches the import dialog to import users and groups from sharepoint
        /// </summary>
        private void importSPResources_Click()
        {
            // A fresh import definition is opened for editing with 0 as the second argument;
            // Import Categories below does the same.
            TelmeTro.Data.SyncDefinition syncDef = new TelmeTro.Data.SyncDefinition(TelmeTro.Data.SyncDefinitionType.ImportResources);
            MMUtils.EditSyncDefinition(syncDef, 0);            
        }

        private void importSPCategories_Click()
        {
            TelmeTro.Data.SyncDefinition syncDef = new TelmeTro.Data.SyncDefinition(TelmeTro.Data.SyncDefinitionType.ImportCategories);
            MMUtils.EditSyncDefinition(syncDef, 0);
        }

        private void testControlStrips()
        {
            Topic topic = MMUtils.GetSelectedTopic();
            // When nothing is selected and a debugger is attached, execution stops at a
            // breakpoint; otherwise nothing happens.
            if (topic != null)
            {                
                topic.AddControlStripType(SPAIControlStrips.GetExternalSPControlStripUri());

                ComUtilities.Release(topic);
            }
            else
            {
                if (System.Diagnostics.Debugger.IsAttached)
                {
                    System.Diagnostics.Debugger.Break();
                }
            }
        }        

        /// <summary>
        /// activate the add-in help file.  if the help file doesn't exist, it wont error.
        /// </summary>
        private void help()
        {
            try
            {
                // The help topic id is passed as is. Any failure is shown to the user with the
                // application name and not rethrown.
                MMAppContext.Instance.MMApp.ShowHelp(398398);
            }
            catch (Exception ex)
            {
                UIMessaging.ShowErrorMsg(Utils.StringFormat("Unable to display {1} help.  {0}", Utils.GetAppName(),ex.Message));
            }            
        }

        /// <summary>
        /// not implemented
        /// </summary>
        private void info()
        {
        }

        private void about()
        {
            Utils.ShowAboutBox();
        }

        private void testPadding()
        {
            try
            {
                Topic topic = MMUtils.GetSelectedTopic();
                string xmlData = topic.Xml;

                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.LoadXml(xmlData);

                XmlNodeList childNodes = xmlDoc.SelectNodes("[@Width]");
                if (childNodes != null)
                {
                    childNodes.Count.ToString();
                }                
            }
            catch (Exception)
            {
                
            }
        }

        private void testAddDefinition(CustomPropertiesDefinition definitions, string name)
        {
            CustomPropertyDefinition definition = definitions.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition(name, name);
            definition.Format.FormatType = MmCustomPropertyFormatType.mmCustomPropertyFormatTypeText;
            definition.ReadOnly = false;
            definition.Basic = true;          

        }

        private void assignBusTypeUri()
        {            
            Topic topic = MMUtils.GetSelectedTopic();
            topic.BusinessTopic.BusinessTypeUri = SPConnectorBusinessTopic.GetSPAIBusinessTopicUri();

            SyncDefinitionType syncDefType = SyncDefinitionType.SharePointCustomList;
            topic[TelmeTro.MMUtils.SpaiMapPartNameSpace].SetAttributeValue("MapPartType", syncDefType.ToString());
        }

        private void setTopicText()
        {
            Topic topic = MMUtils.GetSelectedTopic();
            // Toggles a two-line title. A title with no newline gets a newline and the RTF status
            // text appended. A title with a newline after its first character is cut back to the
            // first line. A title that begins with a newline is left as it is.
            int newLineIndex = topic.Title.Text.IndexOf("\n");
            if (newLineIndex == -1)
            {
                topic.Title.Text = topic.Title.Text + System.Environment.NewLine.ToString();
                string text = "(Connecting to Site...)";
                string richText = @"{\rtf1\ansi\ansicpg1252\deff0\deflang1033{\fonttbl{\f0\fmodern\fprq1\fcharset0 Arial;}}
{\colortbl ;\red50\green50\blue50;}
\viewkind4\uc1\pard\cf1\b\f0\fs20" + text + @"\par
}
";

                // Inserted at one past the current text length, which is after the newline added
                // just above.
                topic.Title.InsertTextRTF(topic.Title.Text.Length + 1, richText);
            } 
            else if (newLineIndex > 0)
            {
                topic.Title.Text = topic.Title.Text.Substring(0, newLineIndex);
            }

        }

        private void testSetAuto()
        {
            Topic topic = MMUtils.GetSelectedTopic();            
            // Adds 50 subtopics named Test0 to Test49, each with an automatic shape.
            for(int index = 0; index < 50; index ++)
            {
                Topic newTopic = topic.AddSubTopic("Test" + index.ToString());
                Shape newShape = newTopic.Shape;
                newShape.SetAutomatic();
            }            
        }
        #endregion

        #region Test TopicUpdater Class

        public class TestTopicUpdater
        {        
            // PROPERTIES
            private string _topicGUID = "";

            /// <summary>
            /// ctor
            /// </summary>
            public TestTopicUpdater(string topicGUID)
            {
                _topicGUID = topicGUID;
            }

            /// <summary>
            /// Executes the runner.
            /// </summary>
            public void Execute(IDocument doc)
            {    
                Topic topic = null;
                try
                {
                    // Looks the topic up by GUID across all topics of the document and retitles
                    // it. The topic is released even if the update throws.
                    topic = (Topic)doc.Range(MmRange.mmRangeAllTopics, true).FindByGuid(_topicGUID);

                    topic.Text = "New Test Text";
                }
                finally
                {
                    if (topic != null)
                    {
                        ComUtilities.Release(topic);
                    }                  
                }
            }

        }
        #endregion
    }
}
