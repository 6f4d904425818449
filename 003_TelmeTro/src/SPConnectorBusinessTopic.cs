/*
 * Connects topics in a MindManager map to a custom business type and handles the host's events and
 * commands for those topics. The type is registered under one URI built by
 * GetSPAIBusinessTopicUri, gets a custom property from addCustomProperties, and is removed again
 * by Disconnect, which releases every COM object held in the fields and sets each to null. Host
 * callbacks (topic added, refresh, editor start, command state and click) each act on the topic
 * given or on the selected topic, then release it in a finally block. Editing or refreshing a
 * topic raises TopicRefreshed through fireTopicRefreshed. _deletedSPAIGuids remembers topics
 * removed after a cancelled first edit so that a later added event for them is ignored. The nested
 * classes store a topic guid and act on it when Execute is called with a document.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Security.Cryptography.X509Certificates;

using Elnerex.MindManager.Interop;
using UI = System.Windows.Forms;
using Elnerex.MindManager;
using TelmeTro.Commands;
using TelmeTro.Data;
using TelmeTro.MMHelpers;
using MMTopic =TelmeTro.MMHelpers.MMTopic;


namespace TelmeTro
{
    public partial class SPConnectorBusinessTopic
    {
        /// <summary>
        /// Appended to MMUtils.BaseAddInUri; the same resulting string is used to register,
        /// unregister and assign the business type, so all three stay in step only while this value
        /// is shared.
        /// </summary>
        private const string BusTopicUriQualifier = "//BusinessTopics//SyncDef"; 

        /// <summary>
        /// Subscribers receive the map identifier from MMUtils.GetMapIdentifier of the topic's
        /// document, then the topic Guid, then its title text.
        /// </summary>
        public delegate void TopicRefreshedEventHandler(String mapIdentifier, String topicGuid, String topicTitle);
        /// <summary>
        /// Set by registerSPAIBusinessType; addCustomProperties and removeAllVariations reach the
        /// type through this field, and Disconnect releases it.
        /// </summary>
        private Elnerex.MindManager.Interop.BusinessType _spaiConnectorBizType;
        /// <summary>
        /// Registry used by registerSPAIBusinessType to register the type, and to unregister it
        /// first when it is already registered.
        /// </summary>
        private Elnerex.MindManager.Interop.BusinessTypeRegistry _busTypeRegistry;
        private Elnerex.MindManager.Interop.CustomPropertiesDefinition _custPropsDefinition;
        private Elnerex.MindManager.Interop.DataContainerDefinition _dataContainerDefinition;
        /// <summary>
        /// The four variation objects are released and set to null at the end of Disconnect.
        /// </summary>
        private Elnerex.MindManager.Interop.BusinessTypeVariation _waitingVariation;
        private Elnerex.MindManager.Interop.BusinessTypeVariation _busyVariation;
        private Elnerex.MindManager.Interop.BusinessTypeVariation _cancelVariation;
        private Elnerex.MindManager.Interop.BusinessTypeVariation _errorVariation;

        /// <summary>
        /// Command and control COM objects; Disconnect releases each one and sets it to null.
        /// </summary>
        private Elnerex.MindManager.Interop.Command _commandGetErrorDetails;
        private Elnerex.MindManager.Interop.Command _commandCancel;
        private Elnerex.MindManager.Interop.Command _commandDisconnectFromSP;
        private Elnerex.MindManager.Interop.Control _cancelButton;
        private Elnerex.MindManager.Interop.Control _disconnectButton;
        private int _errorVariationCount;
        /// <summary>
        /// Holds guids of topics deleted after the user cancelled their first edit;
        /// _spConnectorType_BusinessTopicAdded checks it before opening the editor.
        /// </summary>
        private List<string> _deletedSPAIGuids = new List<string>();

 
        /// <summary>
        /// Backing delegate for TopicRefreshed; fireTopicRefreshed invokes it directly.
        /// </summary>
        private TopicRefreshedEventHandler _handler;

        public event TopicRefreshedEventHandler TopicRefreshed
        {
            add
            {
                // Lock-free add: Delegate.Combine builds a new delegate, and CompareExchange
                // stores it only if _handler still equals the snapshot in current. If another
                // thread changed _handler meanwhile, the returned value differs, so the loop
                // retries with that newer value and no subscription is lost. For example, two
                // threads adding A and B at once: one swap fails, recombines onto the other's
                // result, and _handler ends with both.
                TopicRefreshedEventHandler initialValue = _handler;
                TopicRefreshedEventHandler current;
                do
                {
                    current = initialValue;
                    TopicRefreshedEventHandler value2 = (TopicRefreshedEventHandler)Delegate.Combine(current, value);
                    initialValue = System.Threading.Interlocked.CompareExchange<TopicRefreshedEventHandler>(ref _handler, value2, current);
                }
                while (initialValue != current);
            }
            remove
            {
                TopicRefreshedEventHandler initialValue = _handler;
                TopicRefreshedEventHandler current;
                do
                {
                    current = initialValue;
                    // Delegate.Remove drops the last occurrence of value; if value was never added
                    // it returns current unchanged, and the swap stores the same delegate.
                    TopicRefreshedEventHandler value2 = (TopicRefreshedEventHandler)Delegate.Remove(current, value);
                    initialValue = System.Threading.Interlocked.CompareExchange<TopicRefreshedEventHandler>(ref _handler, value2, current);
                }
                while (initialValue != current);
            }
        }

        /// <summary>
        /// Raises TopicRefreshed for the refreshed topic; the finally block releases both COM
        /// arguments even when a subscriber throws.
        /// </summary>
        private void m_SPConnectorType_Refresh(Document pDocument, Topic pTopic)
        {
            // this is called when a user updates the topic from the card view
            try
            {
                fireTopicRefreshed(pTopic);
            }
            finally
            {
                if (pDocument != null)
                {
                    ComUtilities.Release(pDocument);
                }
                if (pTopic != null)
                {
                    ComUtilities.Release(pTopic);
                }
            }
        }

        /// <summary>
        /// Host callback before the editor opens: pCancel set to true tells the host to cancel. The
        /// topic is edited through MMUtils.EditSPAIMapPart, and subscribers are told only when the
        /// edit is accepted.
        /// </summary>
        private void DataContainerDefinition_StartEditor(Topic pTopic, out bool pCancel)
        {
            // Read before the try so the error message can name the topic.
            String tTitle = pTopic.Title.Text;
            try
            {
                // With the add-in disabled the host is told to cancel and no dialog is shown.
                if (!MMAppContext.Instance.AddInEnabled)
                {
                    pCancel = true;  //const mmStartEditorCancel 1
                    return;
                }
                // Passes false as the first-edit flag, unlike AssignTopic and the added event,
                // which pass true for a topic's first assignment.
                DialogResult tResult = MMUtils.EditSPAIMapPart(pTopic, false);
                // Only DialogResult.Cancel counts as cancelled; any other result fires
                // TopicRefreshed.
                pCancel = (tResult == DialogResult.Cancel);
                if (!pCancel)
                {
                    fireTopicRefreshed(pTopic);
                }
            }
            catch (Exception e)
            {
                // pCancel is an out parameter, so it must be set on the exception path too before
                // the handler returns.
                pCancel = true;    //in case the EditSPAIMapPart throws an exception
                ErrorHandling.HandleException(e, String.Format(Res.ErrMsg_EditMapPart,  tTitle, e.Message), true);
            }
            finally
            {
                if (pTopic != null)
                {
                    ComUtilities.Release(pTopic);
                }
            }
        }

        private void _command_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            // Always enabled; pChecked is left as the host passed it.
            pEnabled = true;
        }

        private void _command_UpdateCommand()
        {
        }

        /// <summary>
        /// Acts on the selected topic according to its variation: Busy or Waiting does nothing,
        /// Error shows the error details when they are not blank, and any other variation falls
        /// through with no action.
        /// </summary>
        private void _command_Click()
        {
            Topic aTopic = null;
            try
            {
                aTopic = MMUtils.GetSelectedTopic();
                MMUtils.SPMapPartVariation varr = MMHelpers.TopicVariation.GetVariation(aTopic);
                switch (varr)
                {
                    case MMUtils.SPMapPartVariation.Busy:
                    case MMUtils.SPMapPartVariation.Waiting:
                        return;
                    case MMUtils.SPMapPartVariation.Error:
                        {
                            string errText = MMUtils.GetErrorDetailsForSelectedTopic();
                            if (!Utils.IsBlank(errText))
                            {
                                UIMessaging.ShowErrorMsg(errText);
                            }
                        }
                        break;
                }
            }
            finally
            {
                if (aTopic != null)
                {
                    ComUtilities.Release(aTopic);
                }
            }
        }

        private void _disconnectFromSP_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            Elnerex.MindManager.Interop.Topic aTopic = (MMUtils.GetSelectedTopic());
            try
            {
                // Enabled only when a topic is selected and its document can be edited.
                pEnabled = (aTopic != null) && aTopic.Document.IsEditable;
            }
            finally
            {
                if (aTopic != null)
                {
                    ComUtilities.Release(aTopic);
                }
            }
        }

        private void _disconnectFromSP_Click()
        {
            Elnerex.MindManager.Interop.Topic topic = (MMUtils.GetSelectedTopic());
            try
            {
                // The true argument is passed through unchanged to MMTopic.DisconnectFromSP.
                MMHelpers.MMTopic.DisconnectFromSP(topic, true);
            }
            finally
            {
                if (topic != null)
                {
                    ComUtilities.Release(topic);
                }
            }
        }

        private void _commandCancel_UpdateCommand()
        {
        }

        private void _commandCancel_Click()
        {
            Elnerex.MindManager.Interop.Topic aTopic = null;
            try
            {
                aTopic = MMUtils.GetSelectedTopic();
                // SyncManager removes the selected topic from synchronisation; the state handler
                // below enables this command only for Busy or Waiting topics.
                SyncManager.Instance.RemoveFromSync(aTopic);
            }
            finally
            {
                if (aTopic != null)
                {
                    ComUtilities.Release(aTopic);
                }
            }
        }

        private void _commandCancel_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            //enable cancel only if its in busy variation.
            Elnerex.MindManager.Interop.Topic aTopic = null;
            try
            {
                aTopic = MMUtils.GetSelectedTopic();
                TelmeTro.MMUtils.SPMapPartVariation varr = TelmeTro.MMHelpers.TopicVariation.GetVariation(aTopic);
                // Busy or Waiting enables cancel; None, Error and every other variation disable
                // it.
                if ((varr == MMUtils.SPMapPartVariation.Busy) || (varr == MMUtils.SPMapPartVariation.Waiting))
                {
                    pEnabled = true;
                }
                else
                    pEnabled = false;
            }
            finally
            {
                if (aTopic != null)
                {
                    ComUtilities.Release(aTopic);
                }
            }
        }

        /// <summary>
        /// Runs when a topic becomes this business type. A topic without a stored sync definition
        /// opens the first-edit editor; cancelling deletes the topic, and accepting registers its
        /// guid and refreshes it.
        /// </summary>
        private void _spConnectorType_BusinessTopicAdded(Document pDocument, Topic pTopic)
        {
            try
            {
                // Topics already deleted by a cancelled first edit are skipped, as is all work
                // while the add-in is disabled.
                if (!_deletedSPAIGuids.Contains(pTopic.Guid) && MMAppContext.Instance.AddInEnabled)
                {
                    // ObjectModified events are turned off while the topic is inspected and
                    // edited; the finally block turns them back on for every exit path, including
                    // the return and exceptions.
                    MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagObjectModified, false);
                    string syncDef = TelmeTro.MMHelpers.MMTopic.GetTopicAttrVal(pTopic, TelmeTro.MMHelpers.MMTopic.TopicAttrs.SyncDefinition);
                    // Only a topic with a blank sync definition gets the editor; a topic that
                    // already has one is left as it is.
                    if (Utils.IsBlank(syncDef))
                    {
                        // An invalid topic is deleted without opening the editor.
                        if (pTopic.IsValid)
                        {
                            bool cancel = editMapPart(pTopic, true /* this is the first time the topic is assigned */ );
                            if (cancel)
                            {
                                //if user cancels in the mappart editor, the skeleton map part is deleted.
                                _deletedSPAIGuids.Add(pTopic.Guid);
                                // The guid is recorded before Delete so that any later added event
                                // for this guid fails the check above.
                                pTopic.Delete();
                            }
                            else
                            {
                                // ensure the context menu will appear when this kind of topic is right-clicked. usually only an issue on a brand new table when the topic is created.
                                MMUtils.AddSPAIMapPartGuid(pTopic.Document, pTopic.Guid);

                                Logging.Log("Calling refresh");
                                

                                // Re-enabled before Refresh so that changes made by the refresh
                                // raise ObjectModified events; the finally block sets the same
                                // state again.
                                MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagObjectModified, true);

                                //Refreshes topic to open up WaitingVariation
                                pTopic.BusinessTopic.Refresh();
                                
                                return;
                            }
                        }
                        else
                            pTopic.Delete();
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are shown to the user and not rethrown to the host.
                UIMessaging.ShowErrorMsg(ex.Message);
            }
            finally
            {
                MMAppContext.Instance.EventHandlers.SetEventEnabledState(MmDocumentEventFlags.mmEventFlagObjectModified, true);
            }
        }

        /// <summary>
        /// Maps the topic's business type URI and variation URI to a variation; if reading them
        /// throws, the error is logged and None is returned.
        /// </summary>
        public static MMUtils.SPMapPartVariation GetTopicVariation(Elnerex.MindManager.Interop.Topic aBusinessTopic)
        {
            TelmeTro.MMUtils.SPMapPartVariation varr = MMUtils.SPMapPartVariation.None;
            try
            {
                varr = MMHelpers.TopicVariation.GetVariationFromUri(aBusinessTopic.BusinessTopic.BusinessTypeUri, aBusinessTopic.BusinessTopic.BusinessTypeVariationUri);
            }
            catch (Exception e1)
            {
                Logging.LogException(e1, "Error getting topic variation");
            }
            return varr;
        }

        public static string GetSPAIBusinessTopicUri()
        {
            // For example, a base URI of X gives X//BusinessTopics//SyncDef.
            return MMUtils.BaseAddInUri + BusTopicUriQualifier;
        }

        /// <summary>
        /// Removes the variations first, then unregisters the type; both helpers log and swallow
        /// their own errors, so the finally block always reaches the releases.
        /// </summary>
        public void Disconnect(Elnerex.MindManager.Interop.Application app)
        {
            try
            {
                removeAllVariations();
                unregisterBusinessType(app);
            }
            finally
            {
                if (_spaiConnectorBizType != null)
                {
                    ComUtilities.Release(_spaiConnectorBizType);
                }
                _spaiConnectorBizType = null;

                // Each COM field is set to null after release so that later code sees no stale
                // reference.
                ComUtilities.Release(_custPropsDefinition);
                _custPropsDefinition = null;

                ComUtilities.Release(_dataContainerDefinition);
                _dataContainerDefinition = null;

                ComUtilities.Release(_busTypeRegistry);
                _busTypeRegistry = null;

                ComUtilities.Release(_commandGetErrorDetails);
                _commandGetErrorDetails = null;

                ComUtilities.Release(_commandCancel);
                _commandCancel = null;

                ComUtilities.Release(_cancelButton);
                _cancelButton = null;

                ComUtilities.Release(_commandDisconnectFromSP);
                _commandDisconnectFromSP = null;

                ComUtilities.Release(_disconnectButton);
                _disconnectButton = null;

                ComUtilities.Release(_errorVariation); 
                _errorVariation = null;
                ComUtilities.Release(_cancelVariation);
                _cancelVariation = null;
                ComUtilities.Release(_busyVariation);
                _busyVariation = null;
                ComUtilities.Release(_waitingVariation);
                _waitingVariation = null;           
            }
        }

        /// <summary>
        /// Gives the topic this business type, opens the editor as a first edit, and deletes the
        /// topic when editMapPart reports that the user cancelled.
        /// </summary>
        public void AssignTopic(Elnerex.MindManager.Interop.Topic topic)
        {
            setBusinessTypeUri(topic);
            bool cancel = editMapPart(topic, true /* this is the first time the topic is assigned */ );
            if (cancel)
                deleteTopic(topic);
        }

        /// <summary>
        /// Edits the selected topic as a non-first edit and fires TopicRefreshed unless the dialog
        /// was cancelled; unlike the StartEditor callback it does not check whether the add-in is
        /// enabled.
        /// </summary>
        private void startEditor()
        {
            Topic aTopic = MMUtils.GetSelectedTopic();
            String tTitle = aTopic.Title.Text;
            try
            {
                DialogResult tResult = MMUtils.EditSPAIMapPart(aTopic, false);
                if (tResult != DialogResult.Cancel)
                {
                    fireTopicRefreshed(aTopic);
                }
            }
            catch (Exception e)
            {
                ErrorHandling.HandleException(e, String.Format(Res.ErrMsg_EditMapPart, tTitle, e.Message), true);
            }
            finally
            {
                ComUtilities.Release(aTopic);
            }
        }

        private void fireTopicRefreshed(Topic aTopic)
        {
            // With no subscribers nothing is raised.
            if (_handler != null)
            {
                _handler(MMUtils.GetMapIdentifier(aTopic.Document), aTopic.Guid, aTopic.Title.Text);
            }
        }

        private void removeAllVariations()
        {
            try
            {
                // Variations are reached through the registered type, so an error here, including
                // a null field, is logged and ignored.
                _spaiConnectorBizType.Variations.RemoveAll();
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Unregistering business topic");
            }
        }

        private void unregisterBusinessType(Elnerex.MindManager.Interop.Application app)
        {
            try
            {
                // Uses the application's registry rather than the _busTypeRegistry field, with the
                // same URI that was registered.
                app.BusinessTypeRegistry.UnRegisterBusinessType(GetSPAIBusinessTopicUri());
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Unregistering business topic");
            }
        }

        private void registerSPAIBusinessType()
        {
            try
            {
                // The second argument is passed as an empty string.
                _spaiConnectorBizType = _busTypeRegistry.RegisterBusinessType(GetSPAIBusinessTopicUri(), String.Empty);
            }
            catch (Exception e)
            {
                // This may occur in unmanaged version of the add-in. RegisterBusinesstype will fail when add-in is installed for many versions of Mindmanager releases. 
                if (e.Message.IndexOf("Business type already registered") >= 0)
                {
                    // Only an error whose message contains this text triggers unregister and
                    // re-register; any other error is swallowed and leaves _spaiConnectorBizType
                    // as it was, while an error on the retry propagates to the caller.
                    _busTypeRegistry.UnRegisterBusinessType(GetSPAIBusinessTopicUri());
                    _spaiConnectorBizType = _busTypeRegistry.RegisterBusinessType(GetSPAIBusinessTopicUri(), String.Empty);
                }
            }
        }

        private void addCustomProperties()
        {
            CustomPropertiesDefinition custPropsDef = null;
            CustomPropertyDefinition custPropDef = null;
            try
            {
                custPropsDef = _spaiConnectorBizType.DataContainerDefinition.CustomPropertiesDefinition;
                // Adds one property keyed SPSiteConnections, with the localised name from
                // Res.MapPart_PropertyNameSC as its display name.
                custPropDef = custPropsDef.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition
                ("SPSiteConnections", Res.MapPart_PropertyNameSC);
                // Multi-line text format, editable, and Basic set to true.
                custPropDef.Format.FormatType = MmCustomPropertyFormatType.mmCustomPropertyFormatTypeMultiLineText;
                custPropDef.ReadOnly = false;
                custPropDef.Basic = true;
            }
            finally
            {
                if (custPropsDef != null)
                {
                    // Only the CustomPropertiesDefinition obtained here is released in the finally
                    // block.
                    ComUtilities.Release(custPropsDef);
                    custPropsDef = null;
                }
            }
        }


        /// <summary>
        /// Stores a topic guid; Execute finds that topic among all topics of the document and sets
        /// its business type URI. A topic that is not found is left alone, and errors are reported
        /// through ErrorHandling.HandleException.
        /// </summary>
        class SetConnector
        {
            string _guid = null;
            public SetConnector( string guid )
            {
                _guid = guid;
            }
            public void Execute( IDocument doc )
            {
                Topic aTopic = null;
                try
                {
                    aTopic = (Topic) doc.Range( MmRange.mmRangeAllTopics, true).FindByGuid( _guid );
                    if( aTopic != null )
                    {
                        aTopic.BusinessTopic.BusinessTypeUri = GetSPAIBusinessTopicUri();
                    }
                }
                catch( Exception e )
                {
                    ErrorHandling.HandleException( e, Utils.StringFormat(Res.ErrMsg_Initialization, Res.SharePointMapPart, e.Message), true );
                }
                finally
                {
                    ComUtilities.Release( aTopic );
                    aTopic = null;
                }
            }
        }

        /// <summary>
        /// Opens the editor for the topic with the stored guid and records in Cancelled whether the
        /// user cancelled. When the dashboard check is on and the topic is a dashboard child, site
        /// settings are first copied from the document's central topic.
        /// </summary>
        class SPAIEdit
        {
            bool _isFirstEdit = false;
            string _topicGuid = "";
            bool _checkForDashboard = false;
            bool _cancelled = false;
            public bool Cancelled
            {
                get
                {
                    return _cancelled;
                }
            }
            public SPAIEdit( string topicGuid, bool isFirstEdit, bool checkForDashboard )
            {
                _topicGuid = topicGuid;
                _isFirstEdit = isFirstEdit;
                _checkForDashboard = checkForDashboard;
            }
            public void Execute( IDocument doc )
            {
                Topic aTopic = null;  
                string title = "";
                try
                {
                    aTopic = MMUtils.FindTopicByGuid( doc, _topicGuid );
                    
                    // Copies SiteConnections and IncludeSubSites from the central topic's sync
                    // definition, sets AllowEditSiteConnections to false, and stores the result
                    // with the topic before the editor opens.
                    if( _checkForDashboard && MMTopic.IsDashboardChild( aTopic ) )
                    {
                        // the dashboard has been copied or is being assigned from an existing dashboard, so copy the sites from the parent
                        SyncDefinition def = MMUtils.GetSyncDefinition( doc.CentralTopic, _isFirstEdit );
                        SyncDefinition copyDef = MMUtils.GetSyncDefinition( aTopic, _isFirstEdit );
                        copyDef.SiteConnections = def.SiteConnections;
                        copyDef.IncludeSubSites = def.IncludeSubSites;
                        copyDef.AllowEditSiteConnections = false;
                        SyncDefinition.StoreWithTopic( aTopic, copyDef, true );
                    }

                    // Captured before the editor so the error message can name the topic; if an
                    // earlier step throws, the message shows an empty title.
                    title = aTopic.Text;
                    DialogResult tResult = MMUtils.EditSPAIMapPart(aTopic, _isFirstEdit);
                    // If anything throws, _cancelled keeps its previous value, false for a new
                    // instance.
                    _cancelled = (tResult == DialogResult.Cancel);
                }
                catch (Exception e)
                {
                    UIMessaging.ShowErrorMsg(Utils.StringFormat(Res.ErrMsg_EditMapPart, title, e.Message));
                }
                finally
                {
                    ComUtilities.Release( aTopic );
                }
            }
        }

        /// <summary>
        /// Stores a topic guid; Execute looks up that topic in the given document, deletes it, and
        /// releases the COM reference in the finally block.
        /// </summary>
        class TopicDelete
        {
            string _topicGuid = "";
            public TopicDelete( string topicGuid )
            {
                _topicGuid = topicGuid;
            }
            public void Execute( IDocument doc )
            {
                Topic aTopic = null;  
                try
                {
                    aTopic = MMUtils.FindTopicByGuid( doc, _topicGuid );
                    aTopic.Delete();
                }
                finally
                {
                    ComUtilities.Release( aTopic );
                }
            }
        }

    }
}
