/*
 * Constructing the object registers the map-part business type with the host and hooks it up: a
 * custom-properties data container with its properties and editor event, one variation per
 * non-normal state, the added-topic and refresh events, and three commands with ribbon buttons.
 * TopicRefreshed is routed to refreshMapPart, which hands a found topic to SyncManager. Edits go
 * through SPAIEdit on the topic's document. Making a topic a map part or deleting it runs a
 * command inside a transaction of the topic's document, created by runInTransaction.
 */
using Elnerex.MindManager.Interop;
using TelmeTro.Commands;
using TelmeTro.MMHelpers;

namespace TelmeTro
{
    /// <summary>
    /// The map part's business type joined to the host: registered with its states (variations),
    /// its site-connections property and editor, the refresh and added-topic events, and the
    /// commands on a map part (error details, cancel the refresh, disconnect).
    /// </summary>
    public partial class SPConnectorBusinessTopic
    {
        private const string ProgId = TelmeTro.Connect.ProgId;
        /// <summary>
        /// The host's Queries group on the Home tab, found by this URI, is where the three map-part
        /// buttons are placed.
        /// </summary>
        private const string RibbonQueriesGroupUri = @"http://www.elnerex.com/MindManager/Ribbon/2007/QueriesGroup";

        /// <summary>
        /// Order matters here: the registry is stored and the type registered before
        /// _spaiConnectorBizType is used, and the data container type is set before its definition
        /// and custom properties definition are read from it.
        /// </summary>
        public SPConnectorBusinessTopic(Application app)
        {
            _busTypeRegistry = app.BusinessTypeRegistry;
            registerSPAIBusinessType();
            _spaiConnectorBizType.DataContainerType = MmDataContainerType.mmDataContainerTypeCustomProperties;
            _spaiConnectorBizType.IconPath = TopicVariation.GetSPAIMapPartIconPath(MMUtils.SPMapPartVariation.Normal);
            _dataContainerDefinition = _spaiConnectorBizType.DataContainerDefinition;
            _custPropsDefinition = _dataContainerDefinition.CustomPropertiesDefinition;
            addCustomProperties();
            _dataContainerDefinition.StartEditor += DataContainerDefinition_StartEditor;

            // Normal has no variation of its own, since it is the type's icon set just above;
            // Busy, Waiting, Cancel and Error each get one.
            _busyVariation = addVariation(MMUtils.SPMapPartVariation.Busy);
            _waitingVariation = addVariation(MMUtils.SPMapPartVariation.Waiting);
            _cancelVariation = addVariation(MMUtils.SPMapPartVariation.Cancel);
            _errorVariation = addVariation(MMUtils.SPMapPartVariation.Error);

            _spaiConnectorBizType.BusinessTopicAdded += _spConnectorType_BusinessTopicAdded;
            _spaiConnectorBizType.Refresh += m_SPConnectorType_Refresh;
            TopicRefreshed += refreshMapPart;

            Controls controls = app.Ribbon.Tabs.FindRibbonTab(MmRibbonTab.mmRibbonTabHome).Groups.FindRibbonGroupByUri(RibbonQueriesGroupUri).GroupControls;
            _commandGetErrorDetails = app.Commands.Add(ProgId, "SPMapPartErrorDetails");
            _commandGetErrorDetails.Caption = Res.MapPart_ErrorDetails;
            _commandGetErrorDetails.Click += _command_Click;
            _commandGetErrorDetails.UpdateState += _command_UpdateState;
            _commandGetErrorDetails.UpdateCommand += _command_UpdateCommand;
            // No reference to this button is kept, so it is released at once; the cancel and
            // disconnect buttons are held in fields instead.
            ComUtilities.Release(controls.AddButton(_commandGetErrorDetails, 0));

            _commandCancel = app.Commands.Add(ProgId, "SPMapPartCancel");
            _commandCancel.Caption = Res.Wiz_Cancel;
            _commandCancel.Click += _commandCancel_Click;
            _commandCancel.UpdateState += _commandCancel_UpdateState;
            _commandCancel.UpdateCommand += _commandCancel_UpdateCommand;
            _cancelButton = controls.AddButton(_commandCancel, 0);

            // Disconnect gets no UpdateCommand handler, unlike the other two commands.
            _commandDisconnectFromSP = app.Commands.Add(ProgId, "SPMapPartDisconnect");
            _commandDisconnectFromSP.Caption = Res.UndoCaption_DisconnectFromSP;
            _commandDisconnectFromSP.Click += _disconnectFromSP_Click;
            _commandDisconnectFromSP.UpdateState += _disconnectFromSP_UpdateState;
            _disconnectButton = controls.AddButton(_commandDisconnectFromSP, 0);
        }

        private BusinessTypeVariation addVariation(MMUtils.SPMapPartVariation variation)
        {
            return _spaiConnectorBizType.Variations.AddVariation(TopicVariation.GetVariationUri(GetSPAIBusinessTopicUri(), variation),
                TopicVariation.GetSPAIMapPartIconPath(variation));
        }

        /// <summary>A map part's refresh, from the host or after an edit, runs through the sync manager.</summary>
        private void refreshMapPart(string mapIdentifier, string topicGuid, string topicTitle)
        {
            Topic aTopic = MMUtils.FindTopicByGuid(mapIdentifier, topicGuid);
            // Nothing happens when the GUID finds no topic in that map or the add-in is switched
            // off.
            if (aTopic != null && MMAppContext.Instance.AddInEnabled)
            {
                SyncManager.Instance.RefreshMapPart(aTopic, false);
            }
        }

        /// <summary>Makes the topic a map part, in a transaction of its map; the host then raises BusinessTopicAdded.</summary>
        private void setBusinessTypeUri(Topic topic)
        {
            runInTransaction(topic, new SetConnector(topic.Guid).Execute);
        }

        /// <summary>Opens the definition's wizard on the topic; true when the user cancelled.</summary>
        private bool editMapPart(Topic topic, bool isFirstEdit)
        {
            SPAIEdit edit = new SPAIEdit(topic.Guid, isFirstEdit, true);
            edit.Execute(topic.Document);
            return edit.Cancelled;
        }

        private void deleteTopic(Topic topic)
        {
            runInTransaction(topic, new TopicDelete(topic.Guid).Execute);
        }

        private static void runInTransaction(Topic topic, ITransactionEvents_ExecuteEventHandler handler)
        {
            // The command's Execute becomes the transaction's handler before Start, so the command
            // runs as part of a transaction of the topic's own document.
            Transaction transaction = topic.Document.NewTransaction("");
            transaction.Execute += handler;
            transaction.Start();
        }
    }
}
