/*
 * Queues one TopicDeletor per GUID in a table and runs them in serial, each given the document,
 * the parent topic's GUID and the shared sync settings. Execute starts the command, finds the
 * parent in the document by GUID and triages. The input collections are dropped afterwards
 * whatever happens. The parent topic's COM reference is released on failure or in dispose.
 */
using System;
using System.Collections.Generic;
using Elnerex.MindManager.Interop;
using TelmeTro;
using TelmeTro.Data;
using TelmeTro.Utilities;
using System.Collections;

namespace TelmeTro.Commands
{
    internal class TopicDeleteQueue : SPCommandQueue
    {
        private string _parentTopicGuid;
        private Hashtable _spTopicGuids;
        private System.Collections.Generic.SortedList<string, List<string>> _listsSynchronized;
        private Topic _parentTopic;
        private bool _checkListSuccess = true;
        private bool _onlyMarkAsDeleted = true;
        private SyncDefinition _syncDef;

        public TopicDeleteQueue(
            SyncDefinition syncDef,
            string parentTopicGuid, 
            Hashtable spTopicGuids,
            System.Collections.Generic.SortedList<string, List<string>> listsSynchronized,
            bool checkListSuccess, string reporterKeyPath, ref CommandErrors errors)
            : base(reporterKeyPath, ref errors)
        {
            _serialExecution = true;
            _logCmdNamd = "TOPDELQ";
            _parentTopicGuid = parentTopicGuid;
            _spTopicGuids = spTopicGuids;
            _listsSynchronized = listsSynchronized;
            _checkListSuccess = checkListSuccess;
            _syncDef = syncDef;
        }

        public void Execute(IDocument doc)
        {
            try
            {
                startExecution();

                // Searches all topics of the document. If the GUID is absent, _parentTopic is
                // null, and queuing any deletor then throws on parentTopic.Guid, which the catch
                // below reports.
                _parentTopic = (Topic)doc.Range(MmRange.mmRangeAllTopics, true).FindByGuid(_parentTopicGuid);
                
                triageTopicsForDeletion(doc, _parentTopic, _spTopicGuids, _listsSynchronized, _checkListSuccess);
            }
            catch (Exception e)
            {
                handleError(Res.ErrMsg_DeleteSPTopics + "  " + e.Message, null, true, false);
                disposeParentTopic();
            }
            finally
            {
                // Cleared in finally, so the references are dropped on success and on failure
                // alike.
                _spTopicGuids = null;
                _listsSynchronized = null;
            }
        }

        public bool OnlyMarkAsDeleted
        {
            get { return _onlyMarkAsDeleted; }
            set { _onlyMarkAsDeleted = value; }
        }

        private void triageTopicsForDeletion(
            IDocument doc,
            Topic parentTopic,
            Hashtable spTopicGuids,
            System.Collections.Generic.SortedList<string, List<string>> listsSynchronized,
            bool checkListSuccess)
        {
            string myParentReporterKeyPath = NestedActivityReporter.AppendKey(_parentReporterKeyPath, _reporterKey);

            if (spTopicGuids != null)
            {
                // Only the keys are used. Every deletor gets the same listsSynchronized, the same
                // checkListSuccess, and the reporter path of this queue nested under its parent.
                foreach (string spTopicGuid in spTopicGuids.Keys)
                {
                    TopicDeletor deletor = new TopicDeletor(_syncDef, doc, parentTopic.Guid, spTopicGuid, listsSynchronized,
                                                            checkListSuccess, myParentReporterKeyPath,
                                                            ref _errors);
                    addToCommandQueue(deletor);
                }
            }

            // With no GUIDs, or a null table, nothing is queued and the command ends successful
            // without running sub-commands.
            if (CommandCount > 0)
            {
                executeSubCommands();
            }
            else
            {
                endExecution(CommandResult.Successful);
            }
        }        

        protected override void dispose()
        {
            // The base is disposed before the parent topic's COM reference is released.
            base.dispose();
            disposeParentTopic();
        }

        private void disposeParentTopic()
        {
            if (_parentTopic != null)
            {
                ComUtilities.Release(_parentTopic);
                _parentTopic = null;
            }
        }
    }   
}
