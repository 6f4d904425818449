/*
 * Manages a dashboard business topic type in the host mind-map application and the four map parts
 * generated beneath a new dashboard. CreateNewDashboard opens a document and assigns its central
 * topic through AssignTopic. When the BusinessTopicAdded handler sees a topic with no stored sync
 * definition, it prompts an edit and then builds task, week, issue and month child topics, each
 * with its own sync definition copied from the dashboard's site connections. The GUID of each
 * child is recorded on the document, so a later editor session can push changed connections to the
 * children. Most handlers release the COM objects they receive or look up in a finally block. The
 * flag _newDashCancelled carries the outcome of the first edit from the added handler back to
 * AssignTopic.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TelmeTro.MMHelpers;
using Data = TelmeTro.Data;
using Conn = DraraVan.Connectors;
using SiteConns = TelmeTro.SiteConnections;
using Elnerex.MindManager.Interop;
using Application = Elnerex.MindManager.Interop.Application;

namespace TelmeTro
{

    public partial class SPDashboardBusinessTopic
    {
        /// <summary>
        /// Raised through fireTopicRefreshed with only strings (map identifier, topic GUID, title),
        /// so subscribers keep no reference to the COM topic that the handlers release right
        /// afterwards.
        /// </summary>
        public event TopicRefreshedEventHandler TopicRefreshed;

        /// <summary>
        /// Refresh handler: its only work is to raise TopicRefreshed, and it then releases both COM
        /// arguments.
        /// </summary>
        private void m_SPConnectorType_Refresh(Document pDocument, Topic pTopic)
        {
            try
            {
                fireTopicRefreshed(pTopic);
            }
            finally
            {
                // Runs in finally, so the document and topic are released even if a TopicRefreshed
                // subscriber throws.
                ComUtilities.Release(pDocument);
                ComUtilities.Release(pTopic);
            }
        }

        /// <summary>
        /// Editor start handler; pCancel tells the host whether to abandon the edit. The title is
        /// read before the try block so the error message can still name the topic.
        /// </summary>
        private void DataContainerDefinition_StartEditor(Topic pTopic, out bool pCancel)
        {
            string topicText = pTopic.Title.Text;
            try
            {
                // With the add-in disabled the edit is cancelled outright and no dialog is shown.
                if(MMAppContext.Instance.AddInEnabled == false)
                {
                    pCancel = true;
                }
                else
                {
                    DialogResult editResult = MMUtils.EditSPAIMapPart(pTopic, false);
                    
                    // Only DialogResult.Cancel counts as a cancel; any other result from the
                    // dialog lets the changes go through.
                    pCancel = (editResult == DialogResult.Cancel);

                    //if ok clicked then update the matching child topics with same site connections
                    if (pCancel == false)
                    {
                        // Connections are pushed to the children before the event is raised, so
                        // subscribers refreshing on TopicRefreshed see the updated child topics.
                        applySiteConnectionsToChildTopics(pTopic);
                        fireTopicRefreshed(pTopic);
                    }
                }
                
            }
            catch (Exception ex)
            {
                // Any failure in the dialog or the propagation cancels the edit and reports the
                // error with the topic title and the exception message.
                pCancel = true;
                ErrorHandling.HandleException(ex, string.Format(Res.ErrMsg_EditMapPart, topicText, ex.Message), true);
            }
            finally
            {
                ComUtilities.Release(pTopic);
            }
        }

        /// <summary>
        /// Reads the site connections and the include-subsites flag from the dashboard topic and
        /// writes both to every map part GUID stored on its document. The GUID list is taken from
        /// the document, not from the topic, so it covers every GUID that createDashPart registered
        /// there.
        /// </summary>
        private void applySiteConnectionsToChildTopics(Topic dashTopic)
        {
            SiteConns.SPSiteConnections childTopSiteConns = MMUtils.GetSPConnections(dashTopic);
            
            bool childTopIncludeSub = MMUtils.GetIncludeSubSites(dashTopic);

            List<string> childTops = MMUtils.GetSPAIMapPartGuids(dashTopic.Document);
            
            MMUtils.UpdateStoredConnections(dashTopic.Document, childTops, childTopSiteConns);

            MMUtils.UpdateIncludeSubSites(dashTopic.Document, childTops, childTopIncludeSub);
        }


        /// <summary>
        /// The command is always enabled; pChecked is left as the host passed it.
        /// </summary>
        private void _command_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            pEnabled = true;
        }

        private void _command_UpdateCommand()
        {
            //not implemented
        }

        /// <summary>
        /// Edits the currently selected topic through editMapPart and ignores whether the user
        /// cancelled. The selected topic is released even if the edit throws.
        /// </summary>
        private void _command_Click()
        {
            Topic topic = MMUtils.GetSelectedTopic();

            try
            {
                editMapPart(topic);
            }
            finally
            {
                ComUtilities.Release(topic);
            }
        }

		/// <summary>
		/// Adds a new document and tries to make its central topic a dashboard. If AssignTopic
		/// reports that the first edit was cancelled, the new document is closed again.
		/// </summary>
		public void CreateNewDashboard()
		{
			Document doc;
			Topic newCentTop = null;

			// This first value is overwritten once the new document is added, so the release in
			// finally normally targets the new document. It targets this original one only if Add
			// throws.
			doc = MMAppContext.Instance.MMApp.ActiveDocument;
			
			try
			{
				//add document
				MMAppContext.Instance.MMApp.AllDocuments.Add(true);
				
				// Relies on Add(true) having made the new document the active one.
				doc = MMAppContext.Instance.MMApp.ActiveDocument;
				newCentTop = doc.CentralTopic;
				// AssignTopic returns false only when _newDashCancelled is true, which means the
				// user cancelled the first edit.
				if (MMAppContext.Instance.DashboardBusinessTopic.AssignTopic(newCentTop) == false)
				{
					doc.Close();
				}
			}
			finally
			{
				ComUtilities.Release(newCentTop);
				ComUtilities.Release(doc);
			}
		}
        
        /// <summary>
        /// Runs when a topic gets this business type. It resets _newDashCancelled and suppresses
        /// two document events. A topic that already has a stored sync definition is left as it is.
        /// Only a blank definition, with the add-in enabled, is treated as a new dashboard.
        /// </summary>
        private void _spConnectorType_BusinessTopicAdded(Document pDocument, Topic pTopic)
        {
            try
            {
                _newDashCancelled = false;
                // Switching these events off keeps the add-in's ObjectModified and DocumentAdded
                // handlers from reacting to the edit and to the many topic changes made below.
                MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagObjectModified, false);
                MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagDocumentAdded, false);
                Logging.Log("Bump def exists.  Assigning topic as business topic.");

                string objDef = MMHelpers.MMTopic.GetTopicAttrVal(pTopic, MMHelpers.MMTopic.TopicAttrs.SyncDefinition);

                //treat it as a new dashboard when there is no syncdef stored
                if (Utils.IsBlank(objDef) && MMAppContext.Instance.AddInEnabled)
                {
                    // editMapPart returns true on cancel; the value stays in the field so that
                    // AssignTopic can report it after this handler returns.
                    _newDashCancelled = editMapPart(pTopic);

                    if (!_newDashCancelled)
                    {
                        // The title is set first; the sync definition is then read back from the
                        // just-edited topic and serves as the template for the site connections of
                        // all four parts.
                        pTopic.Title.Text = Res.DashboardTitle;
                        Data.SyncDefinition syncDef = MMUtils.GetSyncDefinition(pTopic, false);

                        // Parts are added as balanced subtopics in this order: tasks, this week,
                        // issues, this month.
                        createDashPart(pTopic, syncDef, DashboardPart.MyTasks);
                        createDashPart(pTopic, syncDef, DashboardPart.ThisWeek);
                        createDashPart(pTopic, syncDef, DashboardPart.MyIssues);
                        createDashPart(pTopic, syncDef, DashboardPart.ThisMonth);

                        // Events are switched back on before Refresh, so changes made during the
                        // refresh are not suppressed; the finally block repeats this harmlessly.
                        MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagObjectModified, true);
                        MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagDocumentAdded, true);

                        pTopic.BusinessTopic.Refresh();
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are shown and not rethrown. An exception after the edit leaves
                // _newDashCancelled false, so AssignTopic still reports success.
                UIMessaging.ShowErrorMsg(ex.Message);
            }
            finally
            {
                // The ObjectModified and DocumentAdded flags switched off at the start of the
                // handler are restored here on every exit path, including a throw or a cancelled
                // edit.
                MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagObjectModified, true);
                MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagDocumentAdded, true);
            }
        }

        /// <summary>
        /// Returns the localized title for a part; a value outside the four cases yields an empty
        /// string.
        /// </summary>
        private static string getDashPartName(DashboardPart partType)
        {
            string name = "";

            switch(partType)
            {
                case DashboardPart.MyTasks:
                    name = Res.Dashboard_TaskTitle;
                    break;
                case DashboardPart.MyIssues:
                    name = Res.Dashboard_IssuesTitle;
                    break;
                case DashboardPart.ThisWeek:
                    name = Res.Dashboard_ThisWeekTitle;
                    break;
                case DashboardPart.ThisMonth:
                    name = Res.Dashboard_ThisMonthTitle;
                    break;
            }

            return name;
        }

        /// <summary>
        /// Both ThisWeek and ThisMonth map to MyCalendar; only the query from getDashPartQuery
        /// tells them apart. Any unmatched value falls back to MyTasks.
        /// </summary>
        private static Data.SyncDefinitionType getDashPartSyncDefType(DashboardPart partType)
        {
            Data.SyncDefinitionType defType = Data.SyncDefinitionType.MyTasks;

            switch (partType)
            {
                case DashboardPart.MyTasks:
                    defType = Data.SyncDefinitionType.MyTasks;
                    break;
                case DashboardPart.MyIssues:
                    defType = Data.SyncDefinitionType.Issues;
                    break;
                case DashboardPart.ThisWeek:
                    defType = Data.SyncDefinitionType.MyCalendar;
                    break;
                case DashboardPart.ThisMonth:
                    defType = Data.SyncDefinitionType.MyCalendar;
                    break;
            }

            return defType;
        }

        /// <summary>
        /// Returns a one-element list of list types for each known part, and an empty list for any
        /// other value.
        /// </summary>
        private static List<Conn.List.ListTypes> getDashPartObjectTypes(DashboardPart partType)
        {
            List<Conn.List.ListTypes> objTypes = new List<Conn.List.ListTypes>();
            
            switch (partType)
            {
                case DashboardPart.MyTasks:
                    objTypes.Add(Conn.List.ListTypes.Tasks);
                    break;
                case DashboardPart.MyIssues:
                    objTypes.Add(Conn.List.ListTypes.Issues);
                    break;
                case DashboardPart.ThisWeek:
                    objTypes.Add(Conn.List.ListTypes.Calendar);
                    break;
                case DashboardPart.ThisMonth:
                    objTypes.Add(Conn.List.ListTypes.Calendar);
                    break;
            }

            return objTypes;
        }

        
        /// <summary>
        /// Every part maps to None, so each dashboard part is created without a predefined
        /// grouping.
        /// </summary>
        private static GroupingManager.PreDefinedGroupingSet getDashPartGrouping(DashboardPart partType)
        {
            GroupingManager.PreDefinedGroupingSet grouping = GroupingManager.PreDefinedGroupingSet.None;

            switch (partType)
            {
                case DashboardPart.MyTasks:
                    grouping = GroupingManager.PreDefinedGroupingSet.None;
                    break;
                case DashboardPart.MyIssues:
                    grouping = GroupingManager.PreDefinedGroupingSet.None;
                    break;
                case DashboardPart.ThisWeek:
                    grouping = GroupingManager.PreDefinedGroupingSet.None;
                    break;
                case DashboardPart.ThisMonth:
                    grouping = GroupingManager.PreDefinedGroupingSet.None;
                    break;
            }

            return grouping;
        }

        /// <summary>
        /// Builds one child map part: a sync definition with the template's connections and a
        /// per-part query, type, name, object types and grouping, then a subtopic with icon, stored
        /// definition, business URI, type attribute and connection property. Its GUID is recorded
        /// on the document for later propagation.
        /// </summary>
        private static void createDashPart(Topic parentTopic, Data.SyncDefinition templateSyncDef, DashboardPart partType)
        {
            Topic newTopic = null;

            try
            {
                string name = getDashPartName(partType);

                // The type given to the constructor is replaced a few lines below, so ThisWeek,
                // for example, ends up as MyCalendar.
                Data.SyncDefinition dashPartSyncDef = new Data.SyncDefinition(Data.SyncDefinitionType.SharePointSearch);
                dashPartSyncDef.SiteConnections = templateSyncDef.SiteConnections;
                dashPartSyncDef.IncludeSubSites = templateSyncDef.IncludeSubSites;
                dashPartSyncDef.SetQuery(getDashPartQuery(partType));
                dashPartSyncDef.SyncDefType = getDashPartSyncDefType(partType);
                dashPartSyncDef.DisplayName = name;
                dashPartSyncDef.ObjectTypes = getDashPartObjectTypes(partType);
                dashPartSyncDef.PreDefinedGrouping = getDashPartGrouping(partType);
                // Site connections on a part are not edited directly; they change when the
                // dashboard is edited and applySiteConnectionsToChildTopics copies them down.
                dashPartSyncDef.AllowEditSiteConnections = false;

                newTopic = parentTopic.AddBalancedSubTopic(name);

                //set the icon to the one associated with the type specified
                newTopic.CreateImage(MMUtils.GetMapPartImagePath(dashPartSyncDef.SyncDefType, true));

                Data.SyncDefinition.StoreWithTopic(newTopic, dashPartSyncDef, false);

                //set the business topic uri now
                newTopic.BusinessTopic.BusinessTypeUri = SPConnectorBusinessTopic.GetSPAIBusinessTopicUri();

                //set the synctype on the topic
                MMTopic.SetTopicAttrVal(newTopic, "MapPartType", dashPartSyncDef.SyncDefType.ToString());

                //for site connection editing
                MMUtils.SetSiteConnectionsProperty(dashPartSyncDef, newTopic);

                //add the guid to the list of guids; helps associate dashboard to child topics
                MMUtils.AddSPAIMapPartGuid(parentTopic.Document, newTopic.Guid);
            }
            catch (Exception ex)
            {
                // A failure is shown and swallowed, so the remaining parts are still created; a
                // subtopic added before the failure stays in the map.
                UIMessaging.ShowEx(ex);
            }
            finally
            {
                ComUtilities.Release(newTopic);
            }
        }

        /// <summary>
        /// Builds the filter query for a part. MyTasks: assigned to "Me" and not fully complete.
        /// MyIssues: assigned to "Me". ThisWeek and ThisMonth: EventDate equal to the range name.
        /// </summary>
        private static Conn.Query getDashPartQuery(DashboardPart part)
        {
            Conn.Query query = new Conn.Query();

            DraraVan.Columns.BaseColumn column = null,
                                    column1 = null;

            Conn.Predicate whereExpr = null,
                            whereExpr1 = null;

            switch (part)
            {
                case DashboardPart.MyTasks:
                    //Assigned To = Me
                    column = SPUtils.GetBaseColumn(SPUtils.SPColumnName.AssignedTo);
                    whereExpr = new Conn.Predicate(column, Conn.Predicate.Comparisons.Equals, "Me");
                    SPUtils.AddPredicate(query, whereExpr);
                    
                    //ingnore % Complete = 1
                    DraraVan.Columns.BaseColumn pctCol = SPUtils.GetBaseColumn(SPUtils.SPColumnName.PercentComplete);
                    // The completion value 1 is converted to the SharePoint numeric form before it
                    // is compared, so only tasks whose completion equals that converted value are
                    // excluded.
                    Conn.Predicate pctPred = new Conn.Predicate(pctCol, Conn.Predicate.Comparisons.NotEquals, DraraVan.Columns.Number.PercentCompleteToSPNumber(1));
                    SPUtils.AddPredicate(query, pctPred);

                    // When this setting is on, rows with a null PercentComplete are also included,
                    // so tasks with no completion value remain in the results.
                    if (Properties.Settings.Default.SPConversionNullPercentEqualsZero)
                    {
                        query.IncludeNullValue(SPUtils.SPColumnName.PercentComplete.ToString());
                    }
                    break;
                case DashboardPart.MyIssues:
                    //Assigned To = Me
                    column = SPUtils.GetBaseColumn(SPUtils.SPColumnName.AssignedTo);
                    whereExpr = new Conn.Predicate(column, Conn.Predicate.Comparisons.Equals, "Me");
                    SPUtils.AddPredicate(query, whereExpr);
                    break;
                case DashboardPart.ThisWeek:
                case DashboardPart.ThisMonth:
                    // The enum name becomes the predicate value; ThisMonth, for example, gives
                    // Month and the string "Month".
                    SPUtils.DynamicDateRange range = (part == DashboardPart.ThisWeek) ? SPUtils.DynamicDateRange.Week : SPUtils.DynamicDateRange.Month;
                    // EventDate = week|month
                    column1 = SPUtils.GetBaseColumn(SPUtils.SPColumnName.EventDate);

                    // If no EventDate column is found, no predicate is added and the calendar
                    // query is returned with no filter.
                    if(column1 != null)
                    {
                        whereExpr1 = new Conn.Predicate(column1,
                                                        Conn.Predicate.Comparisons.Equals,
                                                        range.ToString());

                        SPUtils.AddPredicate(query, whereExpr1);
                    }
                    
                    break;
            }

            return query;
        }

        /// <summary>
        /// Appended to MMUtils.BaseAddInUri to form the URI under which the dashboard type is
        /// registered and assigned.
        /// </summary>
        public const string BusTopicUriQualifier = @"//BusinessTopics//DashBoard";

        public enum DashboardPart
        {
            MyTasks,
            MyIssues,
            ThisWeek,
            ThisMonth
        }

        /// <summary>
        /// Topic states used to choose an icon in getSPAIDashboardIconPath; None adds no file name.
        /// </summary>
        public enum DashboardTopicVariation
        {
            None,
            Normal,
            Cancel,
            Error,
            Waiting,
            Busy
        }

        public delegate void TopicRefreshedEventHandler(String mapIdentifier, string topicGuid, string topicTitle);

        /// <summary>
        /// Set by registerSPAIBusinessType; released and cleared in Disconnect.
        /// </summary>
        private Elnerex.MindManager.Interop.BusinessType _spaiDashBizType;

        private Elnerex.MindManager.Interop.BusinessTypeRegistry _busTypeRegistry = null;

        private Elnerex.MindManager.Interop.CustomPropertiesDefinition _custPropsDefinition = null;

        private Elnerex.MindManager.Interop.DataContainerDefinition _dataContainerDefinition = null;

        private Elnerex.MindManager.Interop.Command _command;

        private int _errorVariationCount = 0;

        /// <summary>
        /// Shared between the BusinessTopicAdded handler, which writes it, and AssignTopic, which
        /// reads it; it is reset to false at the start of each added event.
        /// </summary>
        private bool _newDashCancelled = false;

        //
        // Public methods
        //
        public static String GetSPAIDashBusinessTopicUri()
        {
            return MMUtils.BaseAddInUri + BusTopicUriQualifier;
        }


        /// <summary>
        /// Removes the variations and unregisters the type; both steps log their own errors, so the
        /// release of the COM fields in finally always runs. Each field is nulled after release.
        /// </summary>
        public void Disconnect(Application app)
        {
            try
            {
                removeAllVariations();
                unregisterSPAIBusinessType();
            }
            finally
            {
                ComUtilities.Release(_spaiDashBizType);
                _spaiDashBizType = null;
                ComUtilities.Release(_custPropsDefinition);
                _custPropsDefinition = null;
                ComUtilities.Release(_dataContainerDefinition);
                _dataContainerDefinition = null;
                ComUtilities.Release(_busTypeRegistry);
                _busTypeRegistry = null;
                ComUtilities.Release(_command);
                _command = null;
            }
        }


        /// <summary>
        /// Suppresses ObjectModified while the business type URI is set and restores it in finally.
        /// The result is the negation of _newDashCancelled as last written by the added handler.
        /// </summary>
        public bool AssignTopic(Topic topic)
        {
            try
            {
                MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagObjectModified, false);
                setBusinessTypeUri(topic);
                return !_newDashCancelled;
            }
            finally
            {
                MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagObjectModified, true);
            }
        }

        /// <summary>
        /// Returns true when the user cancelled. The first-edit flag is always passed as true,
        /// including for edits started from the command. If the edit fails internally, Cancelled
        /// stays false.
        /// </summary>
        public bool editMapPart(Topic topic)
        {
            SPAIEdit edit = new SPAIEdit(topic.Guid, true);

            edit.Execute(topic.Document);

            return edit.Cancelled;
            
        }

        //
        // Private methods
        //

        //Since using the connector for the MyTask Project is a bit different then other MapParts
        //we need a different edit menu than SPConnectorBusinessTopic.startEditor
        private void startEditor()
        {
            // Edits the selected topic. Any result other than Cancel raises TopicRefreshed; unlike
            // DataContainerDefinition_StartEditor, the connections are not copied to the child
            // topics.
            Topic editTopic = MMUtils.GetSelectedTopic();

            string topicText = editTopic.Title.Text;

            try
            {
                DialogResult editResult = MMUtils.EditSPAIMapPart(editTopic, false);

                if (editResult != DialogResult.Cancel)
                {
                    fireTopicRefreshed(editTopic);
                }
            }
            catch(Exception ex)
            {
                ErrorHandling.HandleException(ex, string.Format(Res.ErrMsg_EditMapPart, topicText, ex.Message), true);
            }
            finally
            {
                ComUtilities.Release(editTopic);
            }
        }

        /// <summary>
        /// Does nothing when there are no subscribers; otherwise it passes the document's map
        /// identifier, the topic GUID and the title.
        /// </summary>
        private void fireTopicRefreshed(Topic aTopic)
        {
            if(TopicRefreshed != null)
            {
                TopicRefreshed(MMUtils.GetMapIdentifier(aTopic.Document), aTopic.Guid, aTopic.Title.Text);
            }
        }

        /// <summary>
        /// Errors are logged and swallowed, so Disconnect goes on to unregister the type.
        /// </summary>
        private void removeAllVariations()
        {
            try
            {
                _spaiDashBizType.Variations.RemoveAll();
            }
            catch(Exception ex)
            {
                Logging.LogException(ex, "Unregistering business topic");
            }
        }

        private void unregisterSPAIBusinessType()
        {
            try
            {
                // Unregisters through the application's registry rather than the _busTypeRegistry
                // field.
                MMAppContext.Instance.MMApp.BusinessTypeRegistry.UnRegisterBusinessType(GetSPAIDashBusinessTopicUri());
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Unregistering business topic");
            }
        }

        /// <summary>
        /// Registers the dashboard URI and needs _busTypeRegistry to be set first. If the host's
        /// message says the type is already registered, it unregisters and registers again. Any
        /// other error is swallowed and leaves _spaiDashBizType unchanged.
        /// </summary>
        private void registerSPAIBusinessType()
        {
            try
            {
                _spaiDashBizType = _busTypeRegistry.RegisterBusinessType(GetSPAIDashBusinessTopicUri(), "");
            }
            catch (Exception ex)
            {
                if (ex.Message.IndexOf("Business type already registered") >= 0)
                {
                    _busTypeRegistry.UnRegisterBusinessType(GetSPAIDashBusinessTopicUri());
                    _spaiDashBizType = _busTypeRegistry.RegisterBusinessType(GetSPAIDashBusinessTopicUri(), "");
                }
            }
        }

        /// <summary>
        /// Adds an editable multi-line "SPSiteConnections" custom property, marked Basic, to the
        /// registered type's data container. It needs _spaiDashBizType to be set, and it passes
        /// exceptions to the caller because it has no catch.
        /// </summary>
        private void addCustomProperties()
        {
            CustomPropertiesDefinition custPropDef = null;
            CustomPropertyDefinition custPrpDefSC = null;

            //Add custom properties for our DataContainerDef
            try
            {
                //get custom property definition collection
                custPropDef = _spaiDashBizType.DataContainerDefinition.CustomPropertiesDefinition;

                custPrpDefSC = custPropDef.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition("SPSiteConnections", Res.MapPart_PropertyNameSC);
                custPrpDefSC.Format.FormatType = MmCustomPropertyFormatType.mmCustomPropertyFormatTypeMultiLineText;
                custPrpDefSC.ReadOnly = false;
                custPrpDefSC.Basic = true;
                
            }
            finally
            {
                if(custPropDef != null)
                {
                    ComUtilities.Release(custPropDef);
                    custPropDef = null;
                }
            }
        }

        //######################################################################
        //#####################  Static private methods ########################
        //######################################################################

        private static string getSPAIDashboardIconPath(DashboardTopicVariation variationType)
        {
            // Appends the icon file name to the app-resources path. Error uses the disconnected
            // icon, every other listed state the dashboard icon, and None returns the directory
            // path alone.
            string assemblyPath = MMUtils.GetPath(MMUtils.SPAIDirectory.AppResources);

            switch (variationType)
            {
                case DashboardTopicVariation.Normal:
                    assemblyPath += "SP_AddIn_Dashboard_16.png";
                    break;
                case DashboardTopicVariation.Error:
                    assemblyPath += "SP_AddIn_Disconnected_16.png";
                    break;
                case DashboardTopicVariation.Busy:
                    assemblyPath += "SP_AddIn_Dashboard_16.png";
                    break;
                case DashboardTopicVariation.Waiting:
                    assemblyPath += "SP_AddIn_Dashboard_16.png";
                    break;
                case DashboardTopicVariation.Cancel:
                    assemblyPath += "SP_AddIn_Dashboard_16.png";
                    break;
            }


            return assemblyPath;
        }
        
        //######################################################################
        //###################### Inner Class SetConnector ######################
        //######################################################################
        private class SetConnector
        {
            /// <summary>
            /// GUID of the topic to convert, looked up again in the document that Execute receives.
            /// </summary>
            private string _guid;

            public SetConnector(string guid)
            {
                _guid = guid;
            }

            /// <summary>
            /// Searches all topics for the GUID; a missing topic is a no-op. A found topic gets the
            /// Dashboard map part type attribute and the dashboard business URI. Errors are
            /// reported as initialization failures, and the topic is released in every case.
            /// </summary>
            public void Execute(IDocument doc)
            {
                Topic topic = null;

                try
                {
                    topic = (Topic)doc.Range(MmRange.mmRangeAllTopics, true).FindByGuid(_guid);

                    if (topic != null)
                    {
                        //make sure the syncDef type reflects that it is a dash map part
                        MMTopic.SetTopicAttrVal(topic, "MapPartType", Data.SyncDefinitionType.Dashboard.ToString());
                        
                        topic.BusinessTopic.BusinessTypeUri = SPDashboardBusinessTopic.GetSPAIDashBusinessTopicUri();
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandling.HandleException(ex, Utils.StringFormat(Res.ErrMsg_Initialization, Res.SharePointMapPart, ex.Message), true);
                }
                finally
                {
                    ComUtilities.Release(topic);
                    topic = null;
                }
            }
        }

        //######################################################################
        //###################### Inner Class SPAIEdit ##########################
        //######################################################################
        private class SPAIEdit
        {
            /// <summary>
            /// True only if the dialog returned Cancel; it stays false when Execute fails.
            /// </summary>
            public bool Cancelled
            {
                get { return _cancelled; }
            }

            /// <summary>
            /// Passed through to MMUtils.EditSPAIMapPart as its first-edit flag.
            /// </summary>
            private bool _isFirstEdit;

            private bool _cancelled;

            private string _topicGuid = "";

            public SPAIEdit(string topicGuid, bool isFirstEdit)
            {
                _topicGuid = topicGuid;
                _isFirstEdit = isFirstEdit;
            }

            /// <summary>
            /// Looks the topic up by GUID, shows the editor and records whether it was cancelled.
            /// If the lookup yields null, reading Text throws and the catch shows the error with an
            /// empty title.
            /// </summary>
            public void Execute(IDocument doc)
            {
                Topic topic = null;
                string topicText = "";
                try
                {
                    topic = MMUtils.FindTopicByGuid(doc, _topicGuid);
                    topicText = topic.Text;

                    DialogResult editResult = MMUtils.EditSPAIMapPart(topic, _isFirstEdit);
                    
                    _cancelled = (editResult == DialogResult.Cancel);
                }
                catch (Exception ex)
                {
                    UIMessaging.ShowErrorMsg(Utils.StringFormat(Res.ErrMsg_EditMapPart, topicText, ex.Message));
                }
                finally
                {
                    ComUtilities.Release(topic);
                }
            }
        }  
    }
}
