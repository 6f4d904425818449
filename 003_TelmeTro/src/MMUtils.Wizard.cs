using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Elnerex.MindManager.Interop;
using TelmeTro.Data;
using TelmeTro.MMHelpers;
using TelmeTro.SiteConnections;
using TelmeTro.Wizards;

namespace TelmeTro
{
    /// <summary>
    /// The map parts' sync definitions: reading them from their topics, editing them in the
    /// definition wizard, and the site connections they and the user keep.
    /// </summary>
    public partial class MMUtils
    {
        /// <summary>
        /// Edits the map part's definition in the wizard (a first edit starts at the first stage,
        /// a later one at the review) and stores it with the topic when the wizard finishes.
        /// </summary>
        public static DialogResult EditSPAIMapPart(Topic topic, bool isFirstEdit)
        {
            SyncDefinition syncDef = GetSyncDefinition(topic, isFirstEdit);
            DialogResult result = showWizard(syncDef, isFirstEdit ? 0 : -1);
            if (result == DialogResult.OK)
                SyncDefinition.StoreWithTopic(topic, syncDef, true);
            return result;
        }

        /// <summary>
        /// Edits a definition that no topic holds (the imports). Finishing an import of resources
        /// imports the chosen sites' members into the host's resource lists.
        /// </summary>
        public static DialogResult EditSyncDefinition(SyncDefinition syncDef, int startingStage)
        {
            DialogResult result = showWizard(syncDef, startingStage);
            if (result == DialogResult.OK && syncDef.SyncDefType == SyncDefinitionType.ImportResources)
                ImportResources(syncDef);
            return result;
        }

        private static DialogResult showWizard(SyncDefinition syncDef, int startingStage)
        {
            DialogResult result = DialogResult.Cancel;
            using (frmSyncDefinitionWizard wizard = new frmSyncDefinitionWizard())
            {
                if (wizard.Initialize(syncDef.SyncDefType, syncDef, startingStage))
                    result = wizard.ShowDialog();
            }
            return result;
        }

        /// <summary>
        /// The definition stored with the topic; a topic with none gets a new one of its map part
        /// type (null when it has no type either). isFirstEdit is true for a map part just made
        /// from its template, whose stored definition is read the same way.
        /// </summary>
        public static SyncDefinition GetSyncDefinition(Topic topic, bool isFirstEdit)
        {
            SyncDefinition syncDef = null;
            string xml = MMTopic.GetTopicAttrVal(topic, MMTopic.TopicAttrs.SyncDefinition);
            if (!Utils.IsBlank(xml))
            {
                try
                {
                    syncDef = SyncDefinition.FromXml(xml);
                }
                catch (Exception ex)
                {
                    Logging.LogException(ex, "Unable to read the sync definition of topic " + topic.Guid);
                }
            }
            if (syncDef == null)
            {
                SyncDefinitionType mapPartType = getMapPartType(topic);
                if (mapPartType != SyncDefinitionType.None)
                    syncDef = new SyncDefinition(mapPartType);
            }
            return syncDef;
        }

        private static SyncDefinitionType getMapPartType(Topic topic)
        {
            string mapPartType = MMTopic.GetTopicAttrVal(topic, "MapPartType");
            if (!Utils.IsBlank(mapPartType) && Enum.IsDefined(typeof(SyncDefinitionType), mapPartType))
                return (SyncDefinitionType)Enum.Parse(typeof(SyncDefinitionType), mapPartType);
            return SyncDefinitionType.None;
        }

        public static SPSiteConnections GetSPConnections(Topic topic)
        {
            SyncDefinition syncDef = GetSyncDefinition(topic, false);
            return syncDef == null ? new SPSiteConnections() : syncDef.SiteConnections;
        }

        public static bool GetIncludeSubSites(Topic topic)
        {
            SyncDefinition syncDef = GetSyncDefinition(topic, false);
            return syncDef != null && syncDef.IncludeSubSites;
        }

        /// <summary>
        /// Adds the categories the active map's categories marker group lacks as its text labels.
        /// </summary>
        public static IMapMarkerGroup BuildSPGeneralCategories(IEnumerable<string> categories)
        {
            MapMarkerGroup group = GetMapMarkerGroup(MMAppContext.Instance.MMApp.ActiveDocument, Res.Tag_Categories, true);
            HashSet<string> labels = new HashSet<string>();
            foreach (MapMarker marker in group)
                labels.Add(marker.Label);
            foreach (string category in categories)
            {
                if (labels.Add(category))
                    group.AddTextLabelMarker(category);
            }
            return group;
        }

    }
}
