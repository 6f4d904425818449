using System;
using System.Collections.Generic;
using System.Text;
using Elnerex.MindManager.Interop;
using TelmeTro.Data;
using TelmeTro.MMHelpers;
using TelmeTro.SiteConnections;

namespace TelmeTro
{
    /// <summary>
    /// Map helpers of SharePoint items, dashboards, imported resources and categories, and the
    /// control strip.
    /// </summary>
    public partial class MMUtils
    {
        /// <summary>
        /// Document attribute (in SpaiAttrNameSpace) holding the GUIDs of the map's SharePoint map
        /// parts, separated by ';'.
        /// </summary>
        private const string MapPartGuidsAttrName = "MapPartGuids";

        /// <summary>
        /// Name of the dashboard parts' custom property that shows their site connections.
        /// </summary>
        private const string SiteConnectionsPropertyName = "SPSiteConnections";

        /// <summary>
        /// A context with no site or list, where a new item may go to a generic list of any site
        /// connection.
        /// </summary>
        public static SharePointContext CreateGeneralSPContext()
        {
            SharePointContext context = new SharePointContext();
            context.AvailableTypes.Add(DraraVan.Connectors.List.ListTypes.Generic);
            return context;
        }

        public static List<string> GetSPAIMapPartGuids(Document map)
        {
            List<string> guids = new List<string>();
            string stored = map[SpaiAttrNameSpace].GetAttributeValue(MapPartGuidsAttrName);
            if (!Utils.IsBlank(stored))
            {
                foreach (string guid in stored.Split(';'))
                {
                    if (guid.Length > 0 && !guids.Contains(guid))
                        guids.Add(guid);
                }
            }
            return guids;
        }

        public static void AddSPAIMapPartGuid(Document map, string topicGuid)
        {
            List<string> guids = GetSPAIMapPartGuids(map);
            if (!guids.Contains(topicGuid))
            {
                guids.Add(topicGuid);
                map[SpaiAttrNameSpace].SetAttributeValue(MapPartGuidsAttrName, string.Join(";", guids.ToArray()));
            }
        }

        public static SPSiteConnections GetSPConnections(Topic mapPartTopic)
        {
            return GetSyncDefinition(mapPartTopic, false).SiteConnections;
        }

        public static bool GetIncludeSubSites(Topic mapPartTopic)
        {
            return GetSyncDefinition(mapPartTopic, false).IncludeSubSites;
        }

        /// <summary>
        /// Gives every map part of the list that is still in the map these site connections.
        /// </summary>
        public static void UpdateStoredConnections(Document map, List<string> mapPartGuids, SPSiteConnections siteConnections)
        {
            foreach (string guid in mapPartGuids)
            {
                Topic topic = FindTopicByGuid(map, guid);
                if (topic == null)
                    continue;
                try
                {
                    SyncDefinition syncDef = GetSyncDefinition(topic, false);
                    syncDef.SiteConnections = siteConnections;
                    SyncDefinition.StoreWithTopic(topic, syncDef, false);
                    SetSiteConnectionsProperty(syncDef, topic);
                }
                finally
                {
                    ComUtilities.Release(topic);
                }
            }
        }

        public static void UpdateIncludeSubSites(Document map, List<string> mapPartGuids, bool includeSubSites)
        {
            foreach (string guid in mapPartGuids)
            {
                Topic topic = FindTopicByGuid(map, guid);
                if (topic == null)
                    continue;
                try
                {
                    SyncDefinition syncDef = GetSyncDefinition(topic, false);
                    syncDef.IncludeSubSites = includeSubSites;
                    SyncDefinition.StoreWithTopic(topic, syncDef, false);
                }
                finally
                {
                    ComUtilities.Release(topic);
                }
            }
        }

        /// <summary>
        /// Shows the definition's site connections, one a line, in the topic's site connections
        /// property.
        /// </summary>
        public static void SetSiteConnectionsProperty(SyncDefinition syncDef, Topic topic)
        {
            StringBuilder names = new StringBuilder();
            foreach (SPSiteConnection connection in syncDef.SiteConnections.Items)
            {
                if (names.Length > 0)
                    names.Append(Environment.NewLine);
                names.Append(connection.DisplayName);
            }
            if (!MMCustomProperties.HasDataContainerProperties(topic))
                topic.DataContainer.InsertCustomProperties();
            topic.DataContainer.CustomProperties.SetCustomPropertyValue(SiteConnectionsPropertyName, names.ToString());
        }

        /// <summary>
        /// The image of a map part of this type: the dashboard's own, else the part's icon.
        /// </summary>
        public static string GetMapPartImagePath(SyncDefinitionType syncDefType, bool isQuery)
        {
            if (syncDefType == SyncDefinitionType.Dashboard)
                return GetPath(SPAIDirectory.AppResources) + "SP_AddIn_Dashboard_16.png";
            return TopicVariation.GetSPAIMapPartIconPath(SPMapPartVariation.Normal, isQuery);
        }

        /// <summary>
        /// The icon of the SharePoint control strip: the add-in's own.
        /// </summary>
        public static string GetSpaiControlStripIcon()
        {
            return GetPath(SPAIDirectory.AppResources) + "SP_AddIn_16.png";
        }

        /// <summary>
        /// Adds the categories the active map's categories marker group lacks, as text labels.
        /// </summary>
        public static IMapMarkerGroup BuildSPGeneralCategories(HashSet<string> categories)
        {
            MapMarkerGroup group = GetMapMarkerGroup(MMAppContext.Instance.MMApp.ActiveDocument, TelmeTro.Tag_Categories, true);
            HashSet<string> labels = new HashSet<string>();
            foreach (MapMarker marker in group)
            {
                labels.Add(marker.Label);
            }
            foreach (string category in categories)
            {
                if (labels.Add(category))
                    ComUtilities.Release(group.AddTextLabelMarker(category));
            }
            return group;
        }

        /// <summary>
        /// Imports the members of the definition's sites into the host's resource lists, one list a
        /// site (named by its lowercased URL); a site not yet authenticated is authenticated first,
        /// which fills its list when it finishes.
        /// </summary>
        public static void ImportResources(SyncDefinition syncDef)
        {
            CustomResourcesManager manager = MMAppContext.Instance.MMApp.CustomResourcesManager;
            foreach (SPSiteConnection connection in syncDef.SiteConnections.Items)
            {
                manager.RegisterResourceList(connection.SiteUrl.ToLowerInvariant(), connection.DisplayName);
                if (connection.IsAuthenticated)
                    connection.FillResources();
                else
                    connection.Authenticate(AppSiteConnections.Connections, false);
            }
        }
    }
}
