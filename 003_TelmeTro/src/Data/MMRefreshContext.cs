/*
 * Holds the state of one refresh pass over a topic set: the sync definition, target topic,
 * groupings and flags, plus three hashtables that track which original topics were refreshed.
 * Setting OriginalTopicSet starts a pass by clearing the refreshed set and copying every entry
 * into the orphaned set. Each TopicRefreshed call then moves one key across, so whatever remains
 * orphaned at the end was not refreshed.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Elnerex.MindManager.Interop;

namespace TelmeTro.Data
{
    [Serializable]
    public class MMRefreshContext
    {
        #region fields

        SyncDefinition _syncDef = null;
        Topic _targetTopic = null;
        Hashtable _originalTopicSet = null;
        Hashtable _refreshedTopicSet = null;
        Hashtable _orphanedTopicSet = null;
        bool _isImport = false;
        bool _collapseTopics = false;
        GroupingSet _syncGroupings = null;
        bool _contentSearchFoundItems = false;

        #endregion

        public bool ContentSearchFoundItems {
            get {
                return _contentSearchFoundItems;
            }
            set {
                _contentSearchFoundItems = value;
            }
        }

        public GroupingSet SyncGroupings {
            get {
                return _syncGroupings;
            }
            set {
                _syncGroupings = value;
            }
        }

        public SyncDefinition SyncDef {
            get {
                return _syncDef;
            }
            set {
                _syncDef = value;
            }
        }

        public Topic TargetTopic {
            get {
                return _targetTopic;
            }
            set {
                _targetTopic = value;
            }
        }

        public bool IsImport {
            get {
                return _isImport;
            }
            set {
                _isImport = value;
            }
        }

        public bool CollapseTopics {
            get {
                return _collapseTopics;
            }
            set {
                _collapseTopics = value;
            }
        }   

        public Hashtable OriginalTopicSet {
            get {
                return _originalTopicSet;
            }
            set {
                // Assigning null makes the Hashtable copy constructor throw. The copy is shallow,
                // so the orphaned set holds the same value objects as the original.
                _originalTopicSet = value;
                _refreshedTopicSet = new Hashtable();
                _orphanedTopicSet = new Hashtable(value);
            }
        }

        public Hashtable RefreshedTopicSet {
            get {
                return _refreshedTopicSet;
            }
        }

        public Hashtable OrphanedTopicSet {
            get {
                return _orphanedTopicSet;
            }
        }

        /// <summary>
        /// A key not in the orphaned set is ignored, including one already moved, so a second call
        /// for the same key changes nothing.
        /// </summary>
        public void TopicRefreshed(string key) {
            if (_orphanedTopicSet.ContainsKey(key)) {
                _refreshedTopicSet[key] = _orphanedTopicSet[key];
                _orphanedTopicSet.Remove(key);
            }

        }

    }
}
