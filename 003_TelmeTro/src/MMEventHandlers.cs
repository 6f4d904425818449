using System;
using System.Collections.Generic;
using Elnerex.MindManager.Interop;
using TelmeTro.Commands;
using TelmeTro.MMHelpers;
using TelmeTro.Properties;

namespace TelmeTro
{
    /// <summary>
    /// The add-in's hook on the host's document events. A synced topic edited in the map is
    /// written back to its SharePoint item; a map opened with map parts is refreshed when the
    /// setting asks for it. The add-in's own edits switch the events off around themselves: by
    /// event flag, by the key of the command making the edit, or by topic.
    /// </summary>
    public class MMEventHandlers : IDisposable
    {
        private const int HandledFlags = (int)MmDocumentEventFlags.mmEventFlagObjectModified | (int)MmDocumentEventFlags.mmEventFlagDocumentOpened;

        private Event _documentEvent;
        private IEventEvents_FireEventHandler _fireHandler;
        private readonly HashSet<MmDocumentEventFlags> _disabledFlags = new HashSet<MmDocumentEventFlags>();
        private readonly HashSet<string> _disablingKeys = new HashSet<string>();
        private readonly HashSet<string> _disabledTopics = new HashSet<string>();

        public MMEventHandlers(Application app)
        {
            _documentEvent = app.Events.AddDocumentEvent(HandledFlags, false, true, null);
            _fireHandler = new IEventEvents_FireEventHandler(documentEvent_Fire);
            _documentEvent.Fire += _fireHandler;
        }

        public void SetEventEnabledState(MmDocumentEventFlags flag, bool enabled)
        {
            if (enabled)
                _disabledFlags.Remove(flag);
            else
                _disabledFlags.Add(flag);
        }

        /// <summary>All events stay off while any key that switched them off has not switched them on.</summary>
        public void SetAllEventsEnabledState(bool enabled, string key)
        {
            if (enabled)
                _disablingKeys.Remove(key);
            else
                _disablingKeys.Add(key);
        }

        /// <summary>Forcing clears every flag and key that switched events off.</summary>
        public void ForceEventsEnabled(bool force)
        {
            if (force)
            {
                _disabledFlags.Clear();
                _disablingKeys.Clear();
            }
        }

        public void EnableTopicEvents(string topicGuid)
        {
            _disabledTopics.Remove(topicGuid);
        }

        public void DisableTopicEvents(string topicGuid)
        {
            _disabledTopics.Add(topicGuid);
        }

        public bool IsEventEnabled(MmDocumentEventFlags flag, string topicGuid)
        {
            return _disablingKeys.Count == 0 && !_disabledFlags.Contains(flag)
                && (topicGuid == null || !_disabledTopics.Contains(topicGuid));
        }

        private void documentEvent_Fire(int eventFlag, MmEventTime time, object pSource, ref object pExtra)
        {
            try
            {
                if (!MMAppContext.Instance.AddInEnabled)
                    return;

                Topic topic = pSource as Topic;
                Document document = pSource as Document;
                if (eventFlag == (int)MmDocumentEventFlags.mmEventFlagObjectModified && topic != null
                    && IsEventEnabled(MmDocumentEventFlags.mmEventFlagObjectModified, topic.Guid)
                    && MMTopic.IsSynchronizedTopic(topic))
                {
                    string key = MMTopic.CreateQualifiedTopicKey(topic, CommandErrors.SPOperation.UpdateItem);
                    new SPItemUpdater(MMUtils.GetMapIdentifier(topic.Document), topic.Guid, key, topic.Text, null, false, new CommandErrors()).Execute();
                }
                else if (eventFlag == (int)MmDocumentEventFlags.mmEventFlagDocumentOpened && document != null
                    && IsEventEnabled(MmDocumentEventFlags.mmEventFlagDocumentOpened, null)
                    && Settings.Default.RefreshOnMapOpen && MMUtils.MapContainsSPMapParts(document, true))
                {
                    SyncManager.Instance.RefreshMap(document, false);
                }
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error handling a map event.");
            }
        }

        public void Dispose()
        {
            if (_documentEvent != null)
            {
                _documentEvent.Fire -= _fireHandler;
                ComUtilities.Release(_documentEvent);
                _documentEvent = null;
            }
        }
    }
}
