using System;
using Elnerex.MindManager.Interop;
using TelmeTro.Commands;
using TelmeTro.MMHelpers;

namespace TelmeTro
{
    /// <summary>
    /// The dashboard business type's hook-up with the host: its registration, events and custom
    /// properties, and the refresh of a dashboard's parts.
    /// </summary>
    public partial class SPDashboardBusinessTopic
    {
        private IBusinessTypeEvents_BusinessTopicAddedEventHandler _businessTopicAddedHandler;
        private IBusinessTypeEvents_RefreshEventHandler _refreshHandler;
        private IDataContainerDefinitionEvents_StartEditorEventHandler _startEditorHandler;

        /// <summary>
        /// The handlers are kept in fields so Disconnect's unregistering drops the same ones.
        /// </summary>
        public SPDashboardBusinessTopic()
        {
            _businessTopicAddedHandler = new IBusinessTypeEvents_BusinessTopicAddedEventHandler(_spConnectorType_BusinessTopicAdded);
            _refreshHandler = new IBusinessTypeEvents_RefreshEventHandler(m_SPConnectorType_Refresh);
            _startEditorHandler = new IDataContainerDefinitionEvents_StartEditorEventHandler(DataContainerDefinition_StartEditor);
            TopicRefreshed += new TopicRefreshedEventHandler(refreshDashboardParts);
        }

        /// <summary>
        /// Called once on connect by the add-in: registers the dashboard business type, its site
        /// connections property and its events.
        /// </summary>
        public void Connect(Application app)
        {
            _busTypeRegistry = app.BusinessTypeRegistry;
            registerSPAIBusinessType();

            _spaiDashBizType.IconPath = getSPAIDashboardIconPath(DashboardTopicVariation.Normal);
            _spaiDashBizType.DataContainerType = MmDataContainerType.mmDataContainerTypeCustomProperties;
            addCustomProperties();

            _dataContainerDefinition = _spaiDashBizType.DataContainerDefinition;
            _custPropsDefinition = _dataContainerDefinition.CustomPropertiesDefinition;
            _dataContainerDefinition.StartEditor += _startEditorHandler;
            _spaiDashBizType.BusinessTopicAdded += _businessTopicAddedHandler;
            _spaiDashBizType.Refresh += _refreshHandler;
        }

        /// <summary>
        /// Makes the topic a dashboard; the host then raises BusinessTopicAdded, which edits it.
        /// </summary>
        private void setBusinessTypeUri(Topic topic)
        {
            new SetConnector(topic.Guid).Execute(topic.Document);
        }

        /// <summary>
        /// A refreshed dashboard refreshes the map parts of its map.
        /// </summary>
        private void refreshDashboardParts(string mapIdentifier, string topicGuid, string topicTitle)
        {
            IDocument map;
            Topic dashTopic;
            string errMessage;
            if (!MMTopic.GetMapAndTopic(mapIdentifier, topicGuid, out map, out dashTopic, out errMessage))
            {
                Logging.Log(errMessage);
                return;
            }
            try
            {
                foreach (string guid in MMUtils.GetSPAIMapPartGuids(dashTopic.Document))
                {
                    Topic part = MMUtils.FindTopicByGuid(map, guid);
                    if (part != null)
                    {
                        SyncManager.Instance.RefreshMapPart(part, true);
                        ComUtilities.Release(part);
                    }
                }
            }
            finally
            {
                ComUtilities.Release(dashTopic);
            }
        }
    }
}
