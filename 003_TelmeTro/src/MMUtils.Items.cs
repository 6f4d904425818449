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
