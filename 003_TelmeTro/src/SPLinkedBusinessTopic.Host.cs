/*
 * Constructing the object registers the linked result topic's business type and sets it up in the
 * same order as the map part type. It stores the registry and registers the type, sets the
 * custom-properties container and reads its definitions, then adds the properties and the editor
 * event. Next it adds the state variations and hooks Refresh, and last it adds one ribbon command.
 * Its variation URIs are built from the result business topic URI rather than the map part's.
 */
using Elnerex.MindManager.Interop;
using TelmeTro.MMHelpers;

namespace TelmeTro
{
    /// <summary>
    /// The linked result topic's business type joined to the host: registered with its states, an
    /// editor that never opens, the refresh event, and the command that disconnects a topic.
    /// </summary>
    public partial class SPLinkedBusinessTopic
    {
        private const string ProgId = TelmeTro.Connect.ProgId;
        private const string RibbonQueriesGroupUri = @"http://www.elnerex.com/MindManager/Ribbon/2007/QueriesGroup";

        public SPLinkedBusinessTopic(Application app)
        {
            _busTypeRegistry = app.BusinessTypeRegistry;
            registerSPAIBusinessType();
            _spaiLinkedBizType.DataContainerType = MmDataContainerType.mmDataContainerTypeCustomProperties;
            // The true flag picks the linked topic's icons; addVariation passes it too, so every
            // state shows the linked set.
            _spaiLinkedBizType.IconPath = TopicVariation.GetSPAIMapPartIconPath(MMUtils.SPMapPartVariation.Normal, true);
            _dataContainerDefinition = _spaiLinkedBizType.DataContainerDefinition;
            _custPropsDefinition = _dataContainerDefinition.CustomPropertiesDefinition;
            addCustomProperties();
            _dataContainerDefinition.StartEditor += DataContainerDefinition_StartEditor;

            _busyVariation = addVariation(MMUtils.SPMapPartVariation.Busy);
            _waitingVariation = addVariation(MMUtils.SPMapPartVariation.Waiting);
            _cancelVariation = addVariation(MMUtils.SPMapPartVariation.Cancel);
            _errorVariation = addVariation(MMUtils.SPMapPartVariation.Error);
            // Deleted is a state only this type has; the map part registers just the other four.
            _deletedVariation = addVariation(MMUtils.SPMapPartVariation.Deleted);

            // Only Refresh is hooked: no BusinessTopicAdded handler is registered for this type.
            _spaiLinkedBizType.Refresh += _spResultType_Refresh;

            _commandDisconnectFromSP = app.Commands.Add(ProgId, "SPLinkedTopicDisconnect");
            _commandDisconnectFromSP.Caption = Res.UndoCaption_DisconnectFromSP;
            _commandDisconnectFromSP.Click += _disconnectCommand_Click;
            _commandDisconnectFromSP.UpdateState += _disconnectCommand_UpdateState;
            _disconnectButton = app.Ribbon.Tabs.FindRibbonTab(MmRibbonTab.mmRibbonTabHome).Groups.FindRibbonGroupByUri(RibbonQueriesGroupUri)
                .GroupControls.AddButton(_commandDisconnectFromSP, 0);
        }

        BusinessTypeVariation addVariation(MMUtils.SPMapPartVariation variation)
        {
            return _spaiLinkedBizType.Variations.AddVariation(TopicVariation.GetVariationUri(GetSPAIResultBusinessTopicUri(), variation),
                TopicVariation.GetSPAIMapPartIconPath(variation, true));
        }
    }
}
