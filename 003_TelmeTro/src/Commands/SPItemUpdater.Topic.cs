using TelmeTro.MMHelpers;

namespace TelmeTro.Commands
{
    public partial class SPItemUpdater
    {
        /// <summary>
        /// Writes the item as SharePoint now holds it back into its topic (server ID, properties,
        /// values), with the topic's events off so that the add-in's own edit is not sent again.
        /// </summary>
        private void updateTopic()
        {
            MMAppContext.Instance.EventHandlers.DisableTopicEvents(_itemTopic.Guid);
            try
            {
                TopicUpdater.UpdateTopicFromSP(_itemTopic, _spList, _spItem, _folderPath, _spList.FieldSwitches,
                    MMTopic.GetTopicAttrVal(_itemTopic, MMTopic.TopicAttrs.SpaiMapPartGuid), MMUtils.GetSPContext(_itemTopic),
                    reportMessage, handleItemError, ref _errors);
            }
            finally
            {
                MMAppContext.Instance.EventHandlers.EnableTopicEvents(_itemTopic.Guid);
            }
        }
    }
}
