using Elnerex.MindManager.Interop;

namespace TelmeTro.MMHelpers
{
    public partial class TopicVariation
    {
        /// <summary>
        /// Sets the topic's state, in a transaction of its map when asked; force sets it in a map
        /// that can't be edited. A topic given a state other than Normal is remembered, so that
        /// RevertVariations can set it back. Returns false only when an exception was logged.
        /// </summary>
        public static bool SetVariation(Topic aTopic, MMUtils.SPMapPartVariation variation, string variationText, bool useMMTransaction, bool force)
        {
            bool success = true;
            try
            {
                if (useMMTransaction)
                {
                    TopicVariation change = new TopicVariation(aTopic.Guid, variation, variationText);
                    Transaction transaction = aTopic.Document.NewTransaction("");
                    transaction.IsUndoable = false;
                    transaction.Execute += change.Execute;
                    transaction.Start();
                }
                else
                {
                    setTopicVariation(aTopic, variation, variationText, force);
                }

                if (variation == MMUtils.SPMapPartVariation.Normal)
                {
                    sTopicVariationsChanged.Remove(aTopic.Guid);
                }
                else
                {
                    sTopicVariationsChanged.Add(aTopic.Guid);
                }
            }
            catch (System.Exception ex)
            {
                Logging.LogException(ex, "Error setting topic variation");
                success = false;
            }
            return success;
        }
    }
}
