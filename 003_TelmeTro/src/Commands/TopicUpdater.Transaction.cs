using Elnerex.MindManager.Interop;

namespace TelmeTro.Commands
{
    public partial class TopicUpdater
    {
        /// <summary>The update of the topic from its item, in one transaction of the topic's map.</summary>
        private void transactionPerformUpdate()
        {
            Transaction transaction = _itemTopicDocument.NewTransaction(Res.ActivityText_RefreshLinkedText);
            transaction.IsUndoable = false;
            transaction.Execute += PerformUpdate;
            transaction.Start();
        }
    }
}
