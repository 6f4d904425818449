using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using DraraVan.Connectors;
using Elnerex.MindManager.Interop;
using TelmeTro.MMHelpers;
using TelmeTro.SiteConnections;

namespace TelmeTro.Data
{
    /// <summary>
    /// Describes what a map part shows: its type, the sites and lists it reads, the list types, a
    /// filter query and the grouping. It is kept as XML in the topic's SyncDefinition attribute.
    /// </summary>
    [Serializable()]
    public class SyncDefinition
    {
        private SyncDefinitionType _syncDefType = SyncDefinitionType.None;
        private string _displayName = "";
        private SPSiteConnections _siteConnections = new SPSiteConnections();
        private bool _includeSubSites = false;
        private bool _allowEditSiteConnections = true;
        private List<List.ListTypes> _objectTypes = new List<List.ListTypes>();
        private GroupingManager.PreDefinedGroupingSet _preDefinedGrouping = GroupingManager.PreDefinedGroupingSet.None;
        private List<SPSiteListView> _siteListViews = new List<SPSiteListView>();
        /// <summary>
        /// The query is held as its own XML (Query.ToXml), so every GetQuery hands out a fresh copy.
        /// </summary>
        private string _queryXml = "";
        private string _summary = "";

        public SyncDefinition() { }

        public SyncDefinition(SyncDefinitionType syncDefType)
        {
            _syncDefType = syncDefType;
        }

        public SyncDefinitionType SyncDefType
        {
            get { return _syncDefType; }
            set { _syncDefType = value; }
        }

        public string DisplayName
        {
            get { return _displayName; }
            set { _displayName = value; }
        }

        public SPSiteConnections SiteConnections
        {
            get { return _siteConnections; }
            set { _siteConnections = value; }
        }

        public bool IncludeSubSites
        {
            get { return _includeSubSites; }
            set { _includeSubSites = value; }
        }

        /// <summary>
        /// False for the parts of a dashboard, whose sites come from the dashboard.
        /// </summary>
        public bool AllowEditSiteConnections
        {
            get { return _allowEditSiteConnections; }
            set { _allowEditSiteConnections = value; }
        }

        public List<List.ListTypes> ObjectTypes
        {
            get { return _objectTypes; }
            set { _objectTypes = value; }
        }

        public GroupingManager.PreDefinedGroupingSet PreDefinedGrouping
        {
            get { return _preDefinedGrouping; }
            set { _preDefinedGrouping = value; }
        }

        public List<SPSiteListView> SiteListViews
        {
            get { return _siteListViews; }
            set { _siteListViews = value; }
        }

        public string QueryXml
        {
            get { return _queryXml; }
            set { _queryXml = value; }
        }

        /// <summary>
        /// The wizard's HTML summary of the definition, written when the wizard finishes.
        /// </summary>
        public string Summary
        {
            get { return _summary; }
            set { _summary = value; }
        }

        public Query GetQuery()
        {
            if (Utils.IsBlank(_queryXml))
                return new Query();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(_queryXml);
            return new Query(doc.DocumentElement);
        }

        /// <summary>
        /// A null query clears the filter.
        /// </summary>
        public void SetQuery(Query query)
        {
            _queryXml = (query == null) ? "" : query.ToXml();
        }

        /// <summary>
        /// Drops the list views whose site is no longer among the definition's site connections.
        /// </summary>
        public void ValidateSiteListViews()
        {
            _siteListViews.RemoveAll(delegate(SPSiteListView slv)
            {
                return slv.SiteConnection == null || !_siteConnections.ContainsSiteConnectionUrl(slv.SiteConnection.SiteUrl);
            });
        }

        public string ToXml()
        {
            XmlSerializer serializer = new XmlSerializer(typeof(SyncDefinition));
            StringWriter writer = new StringWriter();
            serializer.Serialize(writer, this);
            return writer.ToString();
        }

        public static SyncDefinition FromXml(string xml)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(SyncDefinition));
            return (SyncDefinition)serializer.Deserialize(new StringReader(xml));
        }

        /// <summary>
        /// Writes the definition into the topic's SyncDefinition attribute; with
        /// setSiteConnectionsProperty the topic's site connections property is updated as well.
        /// </summary>
        public static void StoreWithTopic(Topic topic, SyncDefinition syncDef, bool setSiteConnectionsProperty)
        {
            MMTopic.SetTopicAttrVal(topic, MMTopic.TopicAttrs.SyncDefinition, syncDef.ToXml());
            if (setSiteConnectionsProperty)
                MMUtils.SetSiteConnectionsProperty(syncDef, topic);
        }
    }
}
