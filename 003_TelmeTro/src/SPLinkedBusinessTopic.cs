/*
 * Manages the add-in's MindManager business type for result topics, registering it under
 * BaseAddInUri plus a fixed qualifier. The registry, definitions, disconnect command, button and
 * per-state variations are held as COM fields. Event handlers refresh a topic on demand unless it
 * is marked Deleted, block the data container editor, and enable or run the disconnect command for
 * the selected topic. Disconnect unregisters the type, then releases and nulls every held field.
 */
using Elnerex.MindManager.Interop;
using TelmeTro.Commands;
using TelmeTro.MMHelpers;

namespace TelmeTro
{
    public partial class SPLinkedBusinessTopic
    {
        BusinessType _spaiLinkedBizType;
        
        /// <summary>
        /// Appended to BaseAddInUri to form the business type URI used for both registration and
        /// unregistration.
        /// </summary>
        const string BusTopicUriQualifier = @"//BusinessTopics//SPResult";

        BusinessTypeRegistry _busTypeRegistry;

        CustomPropertiesDefinition _custPropsDefinition;

        DataContainerDefinition _dataContainerDefinition;

        
        Command _commandDisconnectFromSP;
        
        BusinessTypeVariation _waitingVariation;

        BusinessTypeVariation _busyVariation;

        BusinessTypeVariation _cancelVariation;

        BusinessTypeVariation _errorVariation;

        BusinessTypeVariation _deletedVariation;

        Control _disconnectButton;

        void DataContainerDefinition_StartEditor(Topic pTopic, out bool pCancel)
        {
            // Always cancels, so the data container editor never opens for these topics.
            pCancel = true;
        }

        void _spResultType_Refresh(Document pDocument, Topic pTopic)
        {
            // Does nothing while the add-in is disabled.
            if (!MMAppContext.Instance.AddInEnabled)
            {
                return;
            }
            try
            {

                var tv = TopicVariation.GetVariation(pTopic);
                // Deleted topics are skipped; any other state triggers a refresh through
                // SyncManager, and errors are shown to the user.
                if (tv != MMUtils.SPMapPartVariation.Deleted)
                {
                    SyncManager.Instance.RefreshTopic(pTopic);
                }
            }
            catch (System.Exception ex)
            {
                UIMessaging.ShowEx(ex, Res.ErrMsg_RefreshingSelected);
            }
        }

        public static string GetSPAIResultBusinessTopicUri()
        {
            return MMUtils.BaseAddInUri + BusTopicUriQualifier;
        }

        public void Disconnect(Application app)
        {
            try
            {
                // Unregistration runs first, and the finally block releases every held COM object
                // even if it throws, although unregisterBusinessType already logs and swallows its
                // own errors.
                unregisterBusinessType(app);
            }
            finally
            {
                ComUtilities.Release(_commandDisconnectFromSP);
                _commandDisconnectFromSP = null;
                ComUtilities.Release(_disconnectButton);
                _disconnectButton = null;
                ComUtilities.Release(_spaiLinkedBizType);
                _spaiLinkedBizType = null;
                ComUtilities.Release(_custPropsDefinition);
                _custPropsDefinition = null;
                ComUtilities.Release(_dataContainerDefinition);
                _dataContainerDefinition = null;
                ComUtilities.Release(_busTypeRegistry);
                _busTypeRegistry = null;
                ComUtilities.Release(_busyVariation);
                _busyVariation = null;
                ComUtilities.Release(_deletedVariation);
                _deletedVariation = null;
                ComUtilities.Release(_waitingVariation);
                _waitingVariation = null;
                ComUtilities.Release(_errorVariation);
                _errorVariation = null;
                ComUtilities.Release(_cancelVariation);
                _cancelVariation = null;
            }
        }

        void _disconnectCommand_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            var topic = MMUtils.GetSelectedTopic();
            try
            {
                // Enabled only when a topic is selected and its document is editable; the topic is
                // released in every case.
                pEnabled = (topic != null) && topic.Document.IsEditable;
            }
            finally
            {
                ComUtilities.Release(topic);
            }
        }

        void _disconnectCommand_Click()
        {
            var topic = MMUtils.GetSelectedTopic();
            try
            {
                // Passes the selected topic and true to MMTopic.DisconnectFromSP, then releases
                // the topic whether or not the call throws.
                MMTopic.DisconnectFromSP(topic, true);
            }
            finally
            {
                ComUtilities.Release(topic);
            }
        }

        void unregisterBusinessType(Application app)
        {
            try
            {
                app.BusinessTypeRegistry.UnRegisterBusinessType(GetSPAIResultBusinessTopicUri());
            }
            catch (System.Exception ex)
            {
                Logging.LogException(ex, "Unregistering business topic");
            }
        }

        void registerSPAIBusinessType()
        {
            try
            {
                _spaiLinkedBizType = _busTypeRegistry.RegisterBusinessType(GetSPAIResultBusinessTopicUri(), "");
            }
            catch (System.Exception ex)
            {
                // If registration fails because the URI is already registered, it is unregistered
                // and registered again once; any other failure is swallowed and leaves
                // _spaiLinkedBizType unchanged.
                if (ex.Message.IndexOf("Business type already registered") >= 0)
                {
                    _busTypeRegistry.UnRegisterBusinessType(GetSPAIResultBusinessTopicUri());
                    _spaiLinkedBizType = _busTypeRegistry.RegisterBusinessType(GetSPAIResultBusinessTopicUri(), "");
                }
            }
        }

        void addCustomProperties()
        {
        }
    }
}
