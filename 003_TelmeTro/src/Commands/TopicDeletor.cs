using System;
using System.Collections.Generic;
using Elnerex.MindManager.Interop;
using TelmeTro.Data;
using TelmeTro.MMHelpers;

namespace TelmeTro.Commands
{
    /// <summary>
    /// Removes one topic of a map part that the refresh no longer reached: a grouping topic left
    /// without content, or an item topic whose item is gone. An item topic of a list that could not
    /// be read this time is kept, with the grouping topics above it, when the lists' success is to
    /// be checked.
    /// </summary>
    internal class TopicDeletor : SPCommand
    {
        private SyncDefinition _syncDef;
        private IDocument _doc;
        private string _parentTopicGuid;
        private string _topicGuid;
        private SortedList<string, List<string>> _listsSynchronized;
        private bool _checkListSuccess;

        public TopicDeletor(SyncDefinition syncDef, IDocument doc, string parentTopicGuid, string topicGuid,
            SortedList<string, List<string>> listsSynchronized, bool checkListSuccess, string reporterKeyPath, ref CommandErrors errors)
            : base(reporterKeyPath, ref errors)
        {
            _logCmdNamd = "TOPDEL";
            _operation = CommandErrors.SPOperation.DeleteTopics;
            _syncDef = syncDef;
            _doc = doc;
            _parentTopicGuid = parentTopicGuid;
            _topicGuid = topicGuid;
            _key = topicGuid;
            _listsSynchronized = listsSynchronized;
            _checkListSuccess = checkListSuccess;
            _commandName = Res.ErrMsg_DeleteSPTopics;
            _reportStartAndCompletion = false;
        }

        protected override bool startExecution()
        {
            base.startExecution();
            Topic aTopic = null;
            try
            {
                // A topic deleted with its grouping topic before this one ran is gone already.
                aTopic = MMUtils.FindTopicByGuid(_doc, _topicGuid);
                if (aTopic != null && aTopic.IsValid && aTopic.Guid != _parentTopicGuid && isToBeDeleted(aTopic))
                {
                    reportMessage("Deleting topic " + aTopic.Text);
                    aTopic.Delete();
                }
                endExecution(CommandResult.Successful);
                return true;
            }
            catch (Exception e)
            {
                handleError(Res.ErrMsg_DeleteSPTopics + "  " + e.Message, true, false);
                return false;
            }
        }

        /// <summary>
        /// An item topic stays only when its list is still part of the definition and was not read
        /// this time, so a list that failed keeps its topics until it is read again.
        /// </summary>
        private bool isToBeDeleted(Topic aTopic)
        {
            if (MMTopic.IsGroupingTopic(aTopic))
            {
                return !keepsItemTopics(aTopic);
            }
            if (!_checkListSuccess)
            {
                return true;
            }
            string listID = MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.ListID);
            if (_listsSynchronized != null)
            {
                foreach (List<string> listIDs in _listsSynchronized.Values)
                {
                    if (listIDs.Contains(listID))
                    {
                        return true;
                    }
                }
            }
            bool listInDefinition;
            if (_syncDef.SiteListViews != null && _syncDef.SiteListViews.Count > 0)
            {
                listInDefinition = SPSiteListView.IncludesSPList(_syncDef.SiteListViews, listID);
            }
            else
            {
                listInDefinition = _syncDef.ObjectTypes == null || _syncDef.ObjectTypes.Count == 0
                    || _syncDef.ObjectTypes.Contains(MMUtils.StringToListType(MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.ListType)));
            }
            return !listInDefinition;
        }

        /// <summary>A grouping topic stays while an item topic below it is kept.</summary>
        private bool keepsItemTopics(Topic groupingTopic)
        {
            foreach (Topic subTopic in groupingTopic.get_SubTopics(true))
            {
                bool isItemTopic = !Utils.IsBlank(MMTopic.GetTopicAttrVal(subTopic, MMTopic.TopicAttrs.QualifiedServerID));
                if ((isItemTopic && !isToBeDeleted(subTopic)) || (!isItemTopic && keepsItemTopics(subTopic)))
                {
                    return true;
                }
            }
            return false;
        }
    }
}
