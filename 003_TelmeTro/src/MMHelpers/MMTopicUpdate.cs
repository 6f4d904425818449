/*
 * Defers work on a topic named by GUID: the constructor stores the GUID, callback and arguments,
 * and Execute looks the topic up among all topics of the given document, passes it with the
 * arguments to the callback, and releases the topic afterwards.
 */
using System;
using Elnerex.MindManager.Interop;

namespace TelmeTro.MMHelpers
{
    public class MMTopicUpdate
    {
        private TopicCallback _topicCallback;
        private object[] _parms;
        private string _topicGUID = "";

        public MMTopicUpdate(string topicGUID, TopicCallback aTopicCallback, object[] parms)
        {
            _topicGUID = topicGUID;
            _topicCallback = aTopicCallback;
            _parms = parms;
        }


        public void Execute(Elnerex.MindManager.Interop.IDocument doc)
        {
            Elnerex.MindManager.Interop.Topic topic = null;
            try
            {
                // attempt to find the topic by guid
                topic = (Elnerex.MindManager.Interop.Topic)(doc.Range(Elnerex.MindManager.Interop.MmRange.mmRangeAllTopics, true).FindByGuid(_topicGUID));

                 // The topic is released in the finally block, so the callback must not keep the
                 // reference; its exceptions go to ErrorHandling.
                 _topicCallback(topic, _parms);
            }
            catch (Exception ex)
            {
                ErrorHandling.HandleException(ex);
            }
            finally
            {
                if (topic != null)
                {
                    ComUtilities.Release(topic);
                    topic = null;
                }
            }
        }



        //////////////////////////////////////////////////////////////////
        //          TOPIC CALL BACK
        //////////////////////////////////////////////////////////////////
        public delegate void TopicCallback(Elnerex.MindManager.Interop.Topic aTopic, object[] parms);

    }
}
