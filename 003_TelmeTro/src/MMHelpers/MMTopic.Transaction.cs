using Elnerex.MindManager.Interop;

namespace TelmeTro.MMHelpers
{
    public partial class MMTopic
    {
        /// <summary>
        /// Runs the callback on the topic, found again by GUID, inside one undoable transaction of
        /// the topic's map, under the given undo caption.
        /// </summary>
        public static void PerformTopicTransaction(Topic aTopic, MMTopicUpdate.TopicCallback topicCallback, object[] parms, string undoCaption)
        {
            MMTopicUpdate update = new MMTopicUpdate(aTopic.Guid, topicCallback, parms);
            Transaction transaction = aTopic.Document.NewTransaction(undoCaption);
            transaction.Execute += update.Execute;
            transaction.Start();
        }
    }
}
