/*
 * Queues one SPItemUpdater per topic bound for SharePoint, walking a topic subtree and leaving out
 * business topics along with everything below them. AddToSendQueue is called first to fill the
 * queue. startExecution then runs the queued updaters through executeSubCommands, with serial
 * execution switched on in the constructor.
 */
using System;
using System.Collections.Generic;
using Elnerex.MindManager.Interop;
using TelmeTro.MMHelpers;
using DraraVan.Connectors;
using DraraVan.Utilities;

namespace TelmeTro.Commands
{
    public class SPAddQueue : SPCommandQueue 
    {
        public SPAddQueue(string key, string reporterKeyPath, ref CommandErrors errors)
            :base(reporterKeyPath, ref errors)
        {
            _logCmdNamd = "ITEMRET";
            _key = key;
            
            _operation = CommandErrors.SPOperation.RetrieveItems;
            _commandName = Res.Operation_SendingTopicsToSP;
            _serialExecution = true;
            _disposeOnSerialEndExecution = false;
        }

        /// <summary>
        /// Recursive. A topic is queued only when IsBusinessTopic is false, and recursion happens
        /// only inside that branch, so a business topic blocks its whole subtree. With
        /// excludeSelectedSubTopics true, a selected subtopic is skipped together with all of its
        /// descendants. The starting topic is queued even when it is selected.
        /// </summary>
        public void AddToSendQueue(Topic topic, bool includeSubTopics, List targetList, bool excludeSelectedSubTopics)
        {
            if (!MMTopic.IsBusinessTopic(topic))
            {                
                Utils.DebugWriteLine("ADDTOSEND " + topic.Title.Text + " is a non bus topic");
                addItemCreationToQueue(topic, targetList);

                if (includeSubTopics)
                {
                    foreach (Topic t in topic.get_SubTopics(false))
                    {
                        if (!excludeSelectedSubTopics || !t.IsSelected)
                        {                            
                            AddToSendQueue(t, includeSubTopics, targetList, excludeSelectedSubTopics);
                        }
                    }                    
                }
            }
        }

        private void addItemCreationToQueue(Topic aTopic, List targetList)
        {
            // Reduces the COM topic to its map identifier, GUID and title, which are all the
            // overload below passes on to the updater.
            addItemCreationToQueue(MMUtils.GetMapIdentifier(aTopic.Document), aTopic.Guid, aTopic.Title.Text, targetList);
        }

        private void addItemCreationToQueue(string mapIdentifier, string topicGuid, string topicName, List targetList)
        {
            // Each updater's key is qualified by map, topic GUID and the UpdateItem operation, and
            // the queue is told about the updater under that key.
            string myKey = MMTopic.CreateQualifiedTopicKey(mapIdentifier, topicGuid,
                                                          CommandErrors.SPOperation.UpdateItem);

            Utils.DebugWriteLine("Adding topic " + myKey + " to updatequeue for SP ITEM CREATION");
            Logging.Log("Creating item updater");
            SPItemUpdater itemUpdater = new SPItemUpdater(mapIdentifier, topicGuid, myKey,
                                                          topicName, targetList, true,
                                                          _errors);

            Logging.Log("Adding item updater '" + itemUpdater.Key + "' to command queue");
            addToCommandQueue(itemUpdater);
        }

        protected override bool startExecution()
        {
            base.startExecution();
            bool retVal = false;
            try
            {
                // retVal is set before the call so that an exception from executeSubCommands turns
                // it back to false and is reported as an Unknown error.
                retVal = true;
                executeSubCommands();
            }
            catch (Exception e)
            {
                retVal = false;
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true);
            }

            return retVal;
        }
    }
}
