/*
 * Static helpers that the add-in's commands and sync code call for host maps and for its own
 * files. GetPath puts logs and user data under the user's local application data, creating those
 * folders, and puts resources, map parts and grouping sets beside the add-in assembly; the path
 * helpers append file names to those folders. Topic lookups walk the host's COM object model:
 * getAllTopics gathers a map's topics depth first, and the map-part, item and SharePoint-context
 * helpers filter that walk or climb parent topics. Attribute helpers read missing values as empty
 * strings, and a map keeps its map parts' GUIDs in a single pipe-joined map attribute. The
 * definition helpers read each listed map part's stored sync definition, change one setting and
 * store it again.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Elnerex.MindManager.Interop;
using DraraVan.Connectors;
using TelmeTro.Data;
using TelmeTro.MMHelpers;
using TelmeTro.SiteConnections;

namespace TelmeTro
{
    /// <summary>
    /// Helpers for the host's maps, topics and attributes, and the add-in's own folders and files.
    /// The wizard members stand in MMUtils.Wizard.cs.
    /// </summary>
    public partial class MMUtils
    {
        /// <summary>
        /// Icon variations of a map part; GetMapPartImagePath asks TopicVariation for the Normal
        /// one.
        /// </summary>
        public enum SPMapPartVariation { None, Normal, Busy, Waiting, Error, Cancel, Deleted }

        /// <summary>
        /// GetPath maps each value to a folder: Logging and UserData under the user's local
        /// application data, and MapParts, GroupingSets and AppResources beside the add-in
        /// assembly.
        /// </summary>
        public enum SPAIDirectory { AppResources, Logging, UserData, MapParts, GroupingSets }

        /// <summary>
        /// Root of the add-in's attribute namespaces; SpaiAttrNameSpace appends a path segment to
        /// it.
        /// </summary>
        public const string BaseAddInUri = "http://www.elnerex.com/MindManager/TelmeTro";
        /// <summary>
        /// Map-level attributes such as the map part GUID list are read and written through
        /// doc[SpaiAttrNameSpace].
        /// </summary>
        public const string SpaiAttrNameSpace = BaseAddInUri + "/Attributes";
        /// <summary>The map part type is kept with the other attributes, where MMTopic reads it.</summary>
        public const string SpaiMapPartNameSpace = SpaiAttrNameSpace;
        /// <summary>
        /// Map attribute that holds the map parts' topic GUIDs joined by '|'.
        /// </summary>
        const string MapAttrMapPartGuids = "SPAIMapPartGuids";
        /// <summary>
        /// Marks the placeholder subtopic that AddNoMatchesTopic adds; RemoveNoMatchesTopic finds
        /// it by this attribute being non-blank.
        /// </summary>
        const string AttrNoMatches = "NoMatches";

        /// <summary>Compares grouping definitions, e.g. "ListID=abc", ignoring case.</summary>
        public class GroupingDefinitionComparer : IComparer<string>
        {
            /// <summary>
            /// FindTopic uses this comparer to match a subtopic's grouping definition against a
            /// wanted one.
            /// </summary>
            public int Compare(string x, string y)
            {
                // Null reads as "", so null and "" compare equal. The ordinal, case-insensitive
                // comparison makes "listid=ABC" equal "ListID=abc" whatever the current culture.
                return string.Compare(x ?? "", y ?? "", StringComparison.OrdinalIgnoreCase);
            }
        }

        #region paths

        /// <summary>The folder, ending in a separator; the user's folders are made when missing.</summary>
        public static string GetPath(SPAIDirectory directory)
        {
            string path;
            // Each case yields a folder without a trailing separator; the separator is added once
            // at the end.
            switch (directory)
            {
                case SPAIDirectory.Logging:
                    path = Path.Combine(userDataPath(), "Logs");
                    break;
                case SPAIDirectory.UserData:
                    path = userDataPath();
                    break;
                case SPAIDirectory.MapParts:
                    path = Path.Combine(addInPath(), "MapParts");
                    break;
                case SPAIDirectory.GroupingSets:
                    path = Path.Combine(addInPath(), "GroupingSets");
                    break;
                // AppResources takes this branch, and so does any value not listed above.
                default:
                    path = Path.Combine(addInPath(), "Resources");
                    break;
            }
            // Only the per-user folders are created. Directory.CreateDirectory does nothing when
            // the folder exists, so repeated calls are harmless. The folders beside the assembly
            // are never created here and must already exist.
            if (directory == SPAIDirectory.Logging || directory == SPAIDirectory.UserData)
            {
                Directory.CreateDirectory(path);
            }
            // The trailing separator lets callers append a bare file name, as in
            // GetPath(SPAIDirectory.UserData) + "SiteConnections.xml".
            return path + Path.DirectorySeparatorChar;
        }

        static string addInPath()
        {
            // The folder of the loaded add-in assembly; MapParts, GroupingSets and Resources all
            // hang off it.
            return Path.GetDirectoryName(typeof(MMUtils).Assembly.Location);
        }

        static string userDataPath()
        {
            // A two-level folder under the user's local application data; Logs sits inside it.
            return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Elnerex", "TelmeTro");
        }

        public static string GetImagesDirectory()
        {
            return GetPath(SPAIDirectory.AppResources);
        }

        public static string GetSPMapPartFilePath(SyncDefinitionType syncDefType)
        {
            // The template file is named by the enum value's name, e.g. Dashboard gives
            // "MapParts\Dashboard.xml".
            return GetPath(SPAIDirectory.MapParts) + syncDefType.ToString() + ".xml";
        }

        public static string GetPreDefinedGroupingPath(SyncDefinitionType mapPartType)
        {
            return GetPath(SPAIDirectory.GroupingSets) + mapPartType.ToString() + ".xml";
        }

        public static string GetFormIconPath(bool isQuery)
        {
            return GetPath(SPAIDirectory.AppResources) + (isQuery ? "SP_AddIn_Query.ico" : "SP_AddIn.ico");
        }

        public static string GetSpaiControlStripIcon()
        {
            return GetPath(SPAIDirectory.AppResources) + "SP_AddIn_16.png";
        }

        public static string GetFileTypeImagePath(string fileExtension, bool small)
        {
            // The leading dot is trimmed and the extension lowercased, so ".PDF" with small set
            // gives "Resources\FileTypes\pdf_16.png"; a null extension throws.
            return GetPath(SPAIDirectory.AppResources) + "FileTypes" + Path.DirectorySeparatorChar
                + fileExtension.TrimStart('.').ToLowerInvariant() + (small ? "_16.png" : "_32.png");
        }

        public static string GetXmlActivityFilePath()
        {
            // Asking for the Logging folder also creates it, so the file's folder exists before
            // anyone writes to it.
            return GetPath(SPAIDirectory.Logging) + "Activity.xml";
        }

        public static string GetSiteConnectionsFilePath()
        {
            return GetPath(SPAIDirectory.UserData) + "SiteConnections.xml";
        }

        /// <summary>The add-in's activity of a refresh that had errors, written where the activity window loads logs.</summary>
        public static void SaveXMLErrorLog()
        {
            // A failure to save is logged rather than thrown, so a refresh that already had errors
            // does not fail again here.
            try
            {
                // With no reporter, nothing is written and no file is made.
                if (MMAppContext.Instance.XmlReporter != null)
                {
                    // Each save writes to the same ErrorLog.xml in the Logs folder.
                    MMAppContext.Instance.XmlReporter.Save(GetPath(SPAIDirectory.Logging) + "ErrorLog.xml");
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error saving the error log");
            }
        }

        #endregion

        #region add-in state

        public static bool IsAddInEnabled(bool showMessage)
        {
            bool enabled = MMAppContext.Instance.AddInEnabled;
            // With showMessage false, callers can test the state silently; the message appears
            // only when the add-in is disabled.
            if (!enabled && showMessage)
            {
                UIMessaging.NotEnabled();
            }
            return enabled;
        }

        /// <summary>The host refuses edits while one of its dialogs is open, with this message.</summary>
        public static bool IsDialogOpenException(Exception e)
        {
            // Only a COMException matches, and only when its message contains "dialog" in any
            // case; other exception types never match, even with that word.
            return e is System.Runtime.InteropServices.COMException && e.Message.IndexOf("dialog", StringComparison.OrdinalIgnoreCase) >= 0;
        }

        #endregion

        #region maps and topics

        public static string GetMapIdentifier(IDocument doc)
        {
            // A map is identified by its document GUID, which GetMap compares against.
            return doc.Guid;
        }

        public static IDocument GetMap(string mapIdentifier)
        {
            // The first open document whose GUID matches is returned.
            foreach (Document doc in MMAppContext.Instance.MMApp.AllDocuments)
            {
                if (GetMapIdentifier(doc) == mapIdentifier)
                {
                    return doc;
                }
                // The COM reference of each document that does not match is released. The match is
                // returned unreleased, so the caller holds it.
                ComUtilities.Release(doc);
            }
            // Null when no open document has the identifier.
            return null;
        }

        public static Topic FindTopicByGuid(IDocument doc, string topicGuid)
        {
            // The result of the host's GUID search is cast to Topic.
            return (Topic)doc.Range(MmRange.mmRangeAllTopics, true).FindByGuid(topicGuid);
        }

        public static Topic FindTopicByGuid(string mapIdentifier, string topicGuid)
        {
            IDocument doc = GetMap(mapIdentifier);
            // An unknown map gives null instead of an exception.
            return doc == null ? null : FindTopicByGuid(doc, topicGuid);
        }

        /// <summary>The subtopic of parent whose grouping definition matches.</summary>
        public static Topic FindTopic(Topic parent, string definition, IComparer<string> comparer)
        {
            // The first subtopic whose definition the comparer rates equal (0) is returned, in the
            // host's order; null when none matches.
            foreach (Topic aTopic in parent.get_SubTopics(true))
            {
                if (comparer.Compare(MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.GroupingDefinition), definition) == 0)
                {
                    return aTopic;
                }
            }
            return null;
        }

        public static Topic GetSelectedTopic()
        {
            Document doc = MMAppContext.Instance.MMApp.ActiveDocument;
            // Null when no map is active; otherwise the selection's primary topic, which the host
            // may itself report as null.
            return doc == null ? null : doc.Selection.PrimaryTopic;
        }

        public static List<Topic> GetSelectedTopics()
        {
            List<Topic> topics = new List<Topic>();
            Document doc = MMAppContext.Instance.MMApp.ActiveDocument;
            if (doc != null)
            {
                // A selection can hold objects that are not topics; those are skipped. With no
                // active map, the list is empty.
                foreach (object selected in doc.Selection)
                {
                    if (selected is Topic)
                    {
                        topics.Add((Topic)selected);
                    }
                }
            }
            return topics;
        }

        /// <summary>Every topic of the map, floating topics included, depth first.</summary>
        static List<Topic> getAllTopics(IDocument doc)
        {
            List<Topic> topics = new List<Topic>();
            // The central topic's tree comes first, then each floating topic's tree, in the host's
            // order.
            addWithSubTopics(doc.CentralTopic, topics);
            foreach (Topic floating in doc.AllFloatingTopics)
            {
                addWithSubTopics(floating, topics);
            }
            return topics;
        }

        static void addWithSubTopics(Topic aTopic, List<Topic> topics)
        {
            // Each topic is added before its subtopics (preorder). Recursion reaches every level
            // below the central and floating topics.
            topics.Add(aTopic);
            foreach (Topic subTopic in aTopic.get_SubTopics(true))
            {
                addWithSubTopics(subTopic, topics);
            }
        }

        /// <summary>The map's topics that stand for SharePoint items.</summary>
        public static List<Topic> GetSPTopics(IDocument doc)
        {
            // Filters the full walk with MMTopic.IsSynchronizedTopic passed as a predicate.
            return getAllTopics(doc).FindAll(MMTopic.IsSynchronizedTopic);
        }

        public static bool MapContainsSPMapParts(IDocument doc, bool includeStandAloneTopics)
        {
            // The whole map is gathered first; Exists then stops at the first map part, or at the
            // first stand-alone item topic when includeStandAloneTopics is true.
            return getAllTopics(doc).Exists(t => MMTopic.IsSPAIMapPart(t) || (includeStandAloneTopics && MMTopic.IsStandaloneSynchronizedTopic(t)));
        }

        /// <summary>The map parts of a map, and, when asked, its stand-alone item topics.</summary>
        internal static List<Topic> GetMapParts(IDocument doc, bool includeStandAloneTopics)
        {
            // The same test as MapContainsSPMapParts, but it keeps every match in walk order.
            return getAllTopics(doc).FindAll(t => MMTopic.IsSPAIMapPart(t) || (includeStandAloneTopics && MMTopic.IsStandaloneSynchronizedTopic(t)));
        }

        /// <summary>
        /// The item and grouping topics below a map part, by topic GUID; an item topic's value is its
        /// qualified server ID, a grouping topic's its grouping definition.
        /// </summary>
        public static Hashtable CreateSPTopicLists(Topic mapPart)
        {
            // Keys are topic GUIDs, so a topic appears once; the recursion fills the table below
            // the map part itself.
            Hashtable topics = new Hashtable();
            addSPTopics(mapPart, topics);
            return topics;
        }

        static void addSPTopics(Topic parent, Hashtable topics)
        {
            foreach (Topic aTopic in parent.get_SubTopics(true))
            {
                // The grouping test comes first, so a grouping topic that also has a server ID is
                // recorded by its grouping definition.
                if (MMTopic.IsGroupingTopic(aTopic))
                {
                    topics[aTopic.Guid] = MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.GroupingDefinition);
                }
                else if (!Utils.IsBlank(MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.QualifiedServerID)))
                {
                    topics[aTopic.Guid] = MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.QualifiedServerID);
                }
                // The recursion descends into every subtopic, recorded or not, so items below
                // plain topics are still found.
                addSPTopics(aTopic, topics);
            }
        }

        public static void AddNoMatchesTopic(Topic mapPart)
        {
            // Removing first keeps at most one placeholder under the map part.
            RemoveNoMatchesTopic(mapPart);
            Topic noMatches = mapPart.AddSubTopic(Res.MapPart_NoMatches);
            // The marker value is "True"; RemoveNoMatchesTopic only checks that it is non-blank.
            MMTopic.SetTopicAttrVal(noMatches, AttrNoMatches, true.ToString());
        }

        public static void RemoveNoMatchesTopic(Topic mapPart)
        {
            // Every subtopic that carries the marker is deleted, so placeholders left by earlier
            // calls go too.
            foreach (Topic aTopic in mapPart.get_SubTopics(true))
            {
                if (MMTopic.HasTopicAttrVal(aTopic, AttrNoMatches))
                {
                    aTopic.Delete();
                }
            }
        }

        public static void EnsureNotFlowchart(Topic parentTopic)
        {
            if (parentTopic.IsFlowchart)
            {
                // The exception message is the topic's text, which lets the caller name the
                // flowchart topic.
                throw new InvalidOperationException(parentTopic.Text);
            }
        }

        public static string GetErrorDetailsForSelectedTopic()
        {
            Topic aTopic = GetSelectedTopic();
            // Empty when nothing is selected; otherwise MMTopic's error details for the primary
            // topic.
            return aTopic == null ? "" : MMTopic.GetErrorDetails(aTopic);
        }

        #endregion

        #region attributes

        public static void SetMMAttrVal(CustomAttributes attributes, string name, string value)
        {
            // Null is stored as "", so readers never get null back through GetMMAttrVal.
            attributes.SetAttributeValue(name, value ?? "");
        }

        public static string GetMMAttrVal(CustomAttributes attributes, string name)
        {
            // A missing attribute reads as "".
            return attributes.GetAttributeValue(name) ?? "";
        }

        public static bool HasMMAttrVal(CustomAttributes attributes, string name)
        {
            // True only when the value is non-blank by Utils.IsBlank.
            return !Utils.IsBlank(GetMMAttrVal(attributes, name));
        }

        /// <summary>The map parts of a document, by GUID, kept in the map's attributes "a|b|c".</summary>
        public static List<string> GetSPAIMapPartGuids(IDocument doc)
        {
            string guids = GetMMAttrVal(doc[SpaiAttrNameSpace], MapAttrMapPartGuids);
            // RemoveEmptyEntries makes a missing attribute ("") an empty list and turns "a||b"
            // into [a, b].
            return new List<string>(guids.Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries));
        }

        public static void AddSPAIMapPartGuid(IDocument doc, string topicGuid)
        {
            List<string> guids = GetSPAIMapPartGuids(doc);
            // Duplicates are ignored, and GUIDs keep the order of their first addition.
            if (!guids.Contains(topicGuid))
            {
                guids.Add(topicGuid);
                // For example, adding "c" to [a, b] stores "a|b|c".
                SetMMAttrVal(doc[SpaiAttrNameSpace], MapAttrMapPartGuids, string.Join("|", guids.ToArray()));
            }
        }

        #endregion

        #region map part definitions

        /// <summary>Gives the listed map parts of the document the site connections; each keeps the rest of its definition.</summary>
        public static void UpdateStoredConnections(IDocument doc, List<string> mapPartGuids, SPSiteConnections siteConnections)
        {
            // GUIDs whose topic is no longer in the map are skipped.
            foreach (Topic mapPart in findMapParts(doc, mapPartGuids))
            {
                // Only the connections are replaced; the stored definition is rewritten whole,
                // with its other settings as read.
                SyncDefinition syncDef = GetSyncDefinition(mapPart, false);
                syncDef.SiteConnections = siteConnections;
                SyncDefinition.StoreWithTopic(mapPart, syncDef, true);
                // The site connections property is rewritten after storing, so the topic shows the
                // new connection names.
                SetSiteConnectionsProperty(syncDef, mapPart);
            }
        }

        public static void UpdateIncludeSubSites(IDocument doc, List<string> mapPartGuids, bool includeSubSites)
        {
            foreach (Topic mapPart in findMapParts(doc, mapPartGuids))
            {
                SyncDefinition syncDef = GetSyncDefinition(mapPart, false);
                syncDef.IncludeSubSites = includeSubSites;
                // Unlike UpdateStoredConnections, this leaves the site connections property as it
                // is, since the connections do not change.
                SyncDefinition.StoreWithTopic(mapPart, syncDef, true);
            }
        }

        static List<Topic> findMapParts(IDocument doc, List<string> mapPartGuids)
        {
            List<Topic> mapParts = new List<Topic>();
            foreach (string guid in mapPartGuids)
            {
                // Each GUID is searched across all topics of the document.
                Topic mapPart = FindTopicByGuid(doc, guid);
                if (mapPart != null)
                {
                    mapParts.Add(mapPart);
                }
            }
            return mapParts;
        }

        #endregion

        #region SharePoint context

        /// <summary>
        /// The site, list and folder of the topic or of the nearest topic above it that holds them,
        /// and the sites and list types of the map part it is in.
        /// </summary>
        public static SharePointContext GetSPContext(Topic aTopic)
        {
            SharePointContext context = new SharePointContext();
            // Climbs from the topic through its parents up to the root or to the first map part.
            for (Topic current = aTopic; current != null; current = current.ParentTopic)
            {
                // At the map part, its sites and object types are added and the climb ends, so
                // topics above it are never read.
                if (MMTopic.IsSPAIMapPart(current))
                {
                    SyncDefinition syncDef = GetSyncDefinition(current, false);
                    foreach (SPSiteConnection connection in syncDef.SiteConnections.Items)
                    {
                        context.AvailableSiteUrls.Add(connection.SiteUrl);
                    }
                    context.AvailableTypes.AddRange(syncDef.ObjectTypes);
                    break;
                }
                // The nearest topic with a list ID fills the site and list fields; once SiteURL is
                // non-blank, list IDs higher up are ignored.
                if (Utils.IsBlank(context.SiteURL) && !Utils.IsBlank(MMTopic.GetTopicAttrVal(current, MMTopic.TopicAttrs.ListID)))
                {
                    context.SiteURL = MMTopic.GetTopicAttrVal(current, MMTopic.TopicAttrs.SiteURL);
                    context.ListID = MMTopic.GetTopicAttrVal(current, MMTopic.TopicAttrs.ListID);
                    context.ListURL = MMTopic.GetTopicAttrVal(current, MMTopic.TopicAttrs.ListURL);
                    context.ListType = StringToListType(MMTopic.GetTopicAttrVal(current, MMTopic.TopicAttrs.ListType));
                    context.ItemID = MMTopic.GetTopicAttrVal(current, MMTopic.TopicAttrs.ServerID);
                    context.ItemName = current.Text;
                    // A folder topic supplies its own item URL as the folder path; any other topic
                    // supplies its FolderPath attribute.
                    context.FolderPath = MMTopic.IsFolderTopic(current) ? MMTopic.GetTopicAttrVal(current, MMTopic.TopicAttrs.ItemURL)
                        : MMTopic.GetTopicAttrVal(current, MMTopic.TopicAttrs.FolderPath);
                }
            }
            return context;
        }

        public static List.ListTypes StringToListType(string listType)
        {
            List.ListTypes result = List.ListTypes.Unknown;
            // Enum.IsDefined with a string checks exact member names, so "Tasks" parses but
            // "tasks", a number or a blank gives Unknown.
            if (!Utils.IsBlank(listType) && Enum.IsDefined(typeof(List.ListTypes), listType))
            {
                result = (List.ListTypes)Enum.Parse(typeof(List.ListTypes), listType);
            }
            return result;
        }

        #endregion

        #region task fields, priorities and dates

        /// <summary>
        /// An item topic's fields follow its SharePoint item: read-only while it is synchronized,
        /// except the task fields of task and calendar items, which are written back.
        /// </summary>
        public static void SetItemTopicReadOnlyState(Topic aTopic, bool readOnly, List.ListTypes listType)
        {
            // Task and calendar items stay editable even while synchronized. For example, readOnly
            // true with Generic locks the fields, Tasks leaves them editable, and readOnly false
            // leaves every type editable.
            bool taskReadOnly = readOnly && listType != List.ListTypes.Tasks && listType != List.ListTypes.Calendar;
            Task task = aTopic.Task;
            task.StartDateReadOnly = taskReadOnly;
            task.DueDateReadOnly = taskReadOnly;
            task.DurationReadOnly = taskReadOnly;
            task.EffortReadOnly = taskReadOnly;
            task.CompleteReadOnly = taskReadOnly;
            // The notes follow the same flag as the task fields.
            aTopic.Notes.ReadOnly = taskReadOnly;
        }

        public static void SetCustomPropertiesReadOnly(Topic aTopic, bool readOnly)
        {
            // A topic without data container properties is left unchanged.
            if (MMCustomProperties.HasDataContainerProperties(aTopic))
            {
                foreach (ICustomProperty property in aTopic.DataContainer.CustomProperties.CustomPropertyCollection)
                {
                    property.ReadOnly = readOnly;
                }
            }
        }

        /// <summary>A custom property for an item field, as text, or as a list of the column's choices.</summary>
        public static CustomProperty CreateCustomProp(CustomProperties custProps, string displayName, string spName, Topic aTopic, bool readOnly,
            SortedList<string, DraraVan.Columns.BaseColumn> schema)
        {
            // Setting an empty value creates the property if it is missing, so the lookup below
            // can find it.
            custProps.SetCustomPropertyValue(displayName, "");
            CustomProperty property = MMCustomProperties.GetCustProp(custProps, displayName);
            if (property != null)
            {
                property.ReadOnly = readOnly;
                property.Basic = true;
                List<string> choices = SPUtils.GetColumnChoices(schema, spName);
                // The property becomes a list only when the column has choices, in the column's
                // order; otherwise it stays text.
                if (choices != null && choices.Count > 0)
                {
                    property.CustomPropertyFormat.FormatType = MmCustomPropertyFormatType.mmCustomPropertyFormatTypeList;
                    foreach (string choice in choices)
                    {
                        property.CustomPropertyFormat.AddListOption(choice);
                    }
                }
            }
            return property;
        }

        /// <summary>Priority 1 has index 1; no priority, index 0.</summary>
        public static int GetPriorityIndex(MmTaskPriority priority)
        {
            // With the priority values consecutive from mmTaskPriority1, priority 3 gives 3, and
            // none gives 0.
            return priority == MmTaskPriority.mmTaskPriorityNone ? 0 : (int)priority - (int)MmTaskPriority.mmTaskPriority1 + 1;
        }

        /// <summary>The index of a choice among the column's choices: 0 is priority 1; outside the nine, none.</summary>
        public static MmTaskPriority GetPriorityByIndex(int index)
        {
            // Valid indexes are 0 to 8; for example, 2 gives the third priority, while -1 or 9
            // gives none.
            if (index < 0 || index > 8)
            {
                return MmTaskPriority.mmTaskPriorityNone;
            }
            return (MmTaskPriority)((int)MmTaskPriority.mmTaskPriority1 + index);
        }

        public static DateTime GetMMNullDate()
        {
            // DateTime.MinValue stands for "no date" when writing; IsMMDateNull is the test used
            // when reading.
            return DateTime.MinValue;
        }

        public static bool IsMMDateNull(DateTime mmDateTime)
        {
            // Any date in or before 1601 counts as null, which covers MinValue (year 1).
            return mmDateTime.Year <= 1601;
        }

        #endregion

        #region markers

        /// <summary>The map's text-label marker group of that name; made when missing and asked for.</summary>
        public static MapMarkerGroup GetMapMarkerGroup(IDocument map, string name, bool create)
        {
            foreach (MapMarkerGroup group in map.MapMarkerGroups)
            {
                // Only text-label groups match; a group of another type with the same name is
                // ignored. The first match wins.
                if (group.Type == MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel && group.Name == name)
                {
                    return group;
                }
            }
            // With create false, a missing group gives null; otherwise a new text-label group is
            // added to the map.
            return create ? map.MapMarkerGroups.AddTextLabelMarkerGroup(name) : null;
        }

        /// <summary>The item's categories as the topic's text labels, each also a marker of the categories group.</summary>
        public static void EnsureCategoryTags(Item spItem, Topic aTopic)
        {
            // A missing Categories value reads as "" and adds nothing.
            string value = spItem.GetAttributeValue("Categories") ?? "";
            MapMarkerGroup group = GetMapMarkerGroup(aTopic.Document, Res.Tag_Categories, true);
            // ";#" is tried before ";" at each position, so "Red;#Blue, Green" gives "Red", "Blue"
            // and " Green", which is trimmed next.
            foreach (string category in value.Split(new[] { ";#", ";", "," }, StringSplitOptions.RemoveEmptyEntries))
            {
                string label = category.Trim();
                // Pieces that are only whitespace become empty after trimming and are skipped.
                if (label.Length == 0) continue;
                bool known = false;
                foreach (MapMarker marker in group)
                {
                    // Every marker is checked, and any exact match counts as known.
                    known |= marker.Label == label;
                }
                if (!known)
                {
                    group.AddTextLabelMarker(label);
                }
                // A label the topic already has is not added again.
                if (!aTopic.TextLabels.ContainsTextLabel(label))
                {
                    aTopic.TextLabels.AddTextLabel(label, false);
                }
            }
        }

        #endregion
    }
}
