using System;
using System.Collections.Generic;
using System.Linq;
using Elnerex.MindManager.Interop;
using DraraVan;
using TelmeTro.SiteConnections;
using DraraVan.Connectors;
using TelmeTro.Data;
using TelmeTro.MMHelpers;
using System.Drawing;
using System.Xml.Serialization;
using System.Windows.Forms;
using TelmeTro.Properties;
// ==============================
// namespace:  TelmeTro.MMHelpers
// class:      MMTopic
// ------------------------------
// This is an object-like static class that provides all of the methods 
// that an MMHelpers topic object would provide if such a class existed.
// ============================== 
namespace TelmeTro.MMHelpers
{
    #region MMTopic Class Definition
    public partial class MMTopic
    {
        #region Constants
        private static string _jcvNameSpace = "http://schemas.ixbevia.com/JCVGantt";
        private static string _ptmAttrNameSpace = "http://schemas.ixbevia.com/PTMAddin";
        #endregion
        /// <summary>
        /// Defines all of the topic attributes that can be stored on a topic
        /// These values are *not* localized
        /// </summary>
        public enum TopicAttrs
        {
            InFirstRefresh,
            DeletedTopics,                                  // A | delimited list of topics that are delete in the Standard Grouping
            ErrorDetails,                                   // last error stored against the topic
            SiteConnectionID,                               // not used, this is a future proofing attribute            
            ItemURL,                                        // the UTI of the item that this topic represents            
            SiteURL,                                        // the URL of the site the topic syncs data to        
            QualifiedServerID,                              // specifies the item identity for the topic uniquely identified by the SiteConnectionID, SiteID, ListID, and ServerID (used to be AttrValue)
            ServerID,                                       // the ID of the list item corresponding with this topic            
            SiteID,                                         // the ID of the site corresponding with this topic        
            ListID,                                         // the id of the list the topic syncs data to        
            ListURL,                                        // the URL of the list the topic syncs data to
            ListType,                                       // the type of SP list   The types are enumerations in SPConnector
            ObjectType,                                     // generic list item type object is synching against
            ServerURL,                                      // root uri of the SP list being synchronized to
            LastModified,                                   // time the map part was last modified, used to keep in sync with what the user thought I was in
            UnreadProps,                                    // comma delmited list of unread property bag names, if this is empty there are no unread props              
            SPViewID,
            FieldSwitches,
            FolderPath,
            MapPartPath,                                    // the path (not including the server URL) to the map part.   Only used by SPAI MapParts. This should be URI Encoded
            GroupingDefinition,                             // an XML string describing the grouping for the topic and the topics' children
            SyncDefinition,                                 // an XML string describing the synchronization of a topic
            LastRefreshed,                                  // DateTime of when a standalone topic was last refreshed
            GroupingType,
            SpaiMapPartGuid,                                // the GUID of the SPAI map part that synchronizes to standalone topics.  If null or blank then, this is a standalone SP topic
            IsSPFolder,                                      // boolean value indicating that this topic represents a SP FolderTopicManager
            CurrentDateChange,                              // applied against futures marked unread
            LastReadDateChange,                             // applied against marked read topics to track date incrementation for current reads
            ItemEditUrl,
            ItemViewUrl,
            SPPriorityDisplayName,
            SiteListPath
        }
        public const string QualifiedKeyDelim = "?";        // A delimiter placed between qualifying pieces of key values (MapID, Topic, and Operation)
        #region Topic Methods
        #region Title Methods
        /// <summary>
        /// Mark the topic as read
        /// </summary>
        public static void MarkRead(Elnerex.MindManager.Interop.Topic aTopic)
        {
            // Only mark the Topic as read it has Topic Text
            if (aTopic.Title.Text.Trim().Length > 0)
            {
                // Only mark the Topic as read it has Unread Item History
                if (MMTopic.TitleIsMarkedUnread(aTopic) == true)
                {
                    // This only clears bold. Nothing else records read state, so a topic whose
                    // title RTF has no bold control word stays unchanged.
                    aTopic.Font.Bold = false;
                }
            }
        }
        /// <summary>
        /// Mark the topic as unread
        /// </summary>
        public static void MarkUnread(Elnerex.MindManager.Interop.Topic aTopic)
        {
            // Only mark the Topic as unread if it has Topic Text
            if (aTopic.Title.Text.Trim().Length > 0)
            {
                // Only mark the Topic as unread if it doesn't have an Unread Item History
                if (MMTopic.TitleIsMarkedUnread(aTopic) == false)
                {
                    // Bold is the only unread marker that TitleIsMarkedUnread can see. A blank or
                    // whitespace-only title is never bolded.
                    aTopic.Font.Bold = true;
                }
            }
        }
        /// <summary>
        /// Try to determine if a Topic is marked as unread.  If the Topic has text and it is bold faced, then it is marked unread.
        /// </summary>
        public static bool TitleIsMarkedUnread(Elnerex.MindManager.Interop.Topic aTopic)
        {
            if (aTopic.Title.Text.Length > 0)
            {
                // Only Mark the Topic unread if it is the only text bolded in the title
                string txtRTF = aTopic.Title.TextRTF;
                // Remove the title text from the RTF
                txtRTF = txtRTF.Replace(aTopic.Title.Text, "");
                // If there is any more bolded text then this titlle was already marked unread
                return txtRTF.Contains(@"\b\");
            }
            return false;
        }
        #endregion
        #region Notes Methods
        public static void SetTopicNotesRTF(Elnerex.MindManager.Interop.Topic aTopic, string notesRTF)
        {
            // This records whether the notes were read-only on entry, so the finally block
            // restores that state even if setting the RTF or Commit throws.
            bool goBackToReadOnly = false;
            try
            {
                // Set the notes to be writable
                if (aTopic.Notes.ReadOnly == true)
                {
                    goBackToReadOnly = true;
                    aTopic.Notes.ReadOnly = false;
                }
                aTopic.Notes.TextRTF = notesRTF;
                // Commit is called while the notes are writable. Resetting ReadOnly before this
                // point would leave the assignment uncommitted or rejected.
                aTopic.Notes.Commit();
            }
            finally
            {
                // Set the notes back to be read only
                if (goBackToReadOnly)
                {
                    aTopic.Notes.ReadOnly = true;
                }
            }
        }
        #endregion
        // =====================================================
        // route:       SetTopicTitle
        // description: Update the value of the topic title        
        public static void SetTopicTitle(Elnerex.MindManager.Interop.Topic aTopic, object[] parms)
        {
            try
            {
                // A non-string parms[0] gives a null title rather than an exception. An empty
                // array throws and is only logged.
                string title = parms[0] as string;
                aTopic.Title.Text = title;
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error setting topic title");
            }
        }
        // Ensures that the topic title is at least a particular length
        public static void PadTopicTitle(Elnerex.MindManager.Interop.Topic aTopic, object[] parms) // (int minLength)
        {
            try
            {
                // parms[0] must be a boxed int. Any other type throws, and the exception is logged
                // rather than rethrown.
                int minLength = (int)parms[0];
                int returnIndex = aTopic.Title.Text.IndexOf("\n");
                // Only text before the first newline is kept. A newline at index 0 is skipped by
                // this check, so a title that starts with a newline is padded as it is.
                if (returnIndex > 0)
                {
                    aTopic.Title.Text = aTopic.Title.Text.Substring(0, returnIndex).TrimEnd();
                }
                // PadRight adds trailing spaces and never shortens. For example, "Task" with
                // minLength 8 becomes "Task    ", and a longer title is left unchanged.
                aTopic.Title.Text = aTopic.Title.Text.PadRight(minLength);
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error padding topic title");
            }
        }
        #region Attribute Methods
        /// <summary>
        /// Set an attribute value in the default namespace for MMToolset tools.
        /// </summary>
        public static void SetTopicAttrVal(Elnerex.MindManager.Interop.Topic aTopic, TopicAttrs tpcAttr, string AttrVal)
        {
            SetTopicAttrVal(aTopic, tpcAttr.ToString(), AttrVal);
        }

        public static void SetTopicAttrVal(Elnerex.MindManager.Interop.Topic aTopic, string AttrName, string AttrVal)
        {
            if (aTopic != null)
            {
                MMUtils.SetMMAttrVal(aTopic[MMUtils.SpaiAttrNameSpace], AttrName, AttrVal);
            }
        }
        public static void SetModifiedDateTime(Topic aTopic, DateTime dt)
        {
            // This uses the current-culture format with no round-trip specifier.
            // GetModifiedDateTime must parse the value under the same culture, and sub-second
            // precision is lost.
            SetTopicAttrVal(aTopic, TopicAttrs.LastModified, dt.ToString());
        }
        public static bool HasTopicAttrVal(Elnerex.MindManager.Interop.Topic aTopic, string AttrName)
        {
            bool hasAttrVal = false;
            if (aTopic != null)
            {
                hasAttrVal = MMUtils.HasMMAttrVal(aTopic[MMUtils.SpaiAttrNameSpace], AttrName);
            }
            return hasAttrVal;
        }
        /// <summary>
        /// Get an attribute value from the default namespace for MMToolset tools
        /// </summary>        
        public static string GetTopicAttrVal(Elnerex.MindManager.Interop.Topic aTopic, TopicAttrs tpcAttr)
        {
            return GetTopicAttrVal(aTopic, tpcAttr.ToString());
        }
        public static string GetTopicAttrVal(Elnerex.MindManager.Interop.Topic aTopic, string AttrName)
        {
            // Unlike SetTopicAttrVal and HasTopicAttrVal, this has no null check, so a null topic
            // throws here.
            return MMUtils.GetMMAttrVal(aTopic[MMUtils.SpaiAttrNameSpace], AttrName);
        }
        /// <summary>
        /// Just get the server URL for the topic
        /// </summary>        
        public static Uri GetSPUri(Elnerex.MindManager.Interop.Topic aTopic)
        {
            // Format the Server URL
            string srvrUrl = GetTopicAttrVal(aTopic, TopicAttrs.ServerURL);
            Uri serverUri = DraraVan.Utilities.General.BuildContainerUri(srvrUrl);
            return serverUri;
        }
        public static DateTime GetModifiedDateTime(Topic aTopic)
        {
            try
            {
                string val = GetTopicAttrVal(aTopic, TopicAttrs.LastModified);

                if (Utils.IsBlank(val))
                {
                    return DateTime.MinValue;
                }
                // A value stored under a different culture may fail to parse. The catch below
                // turns any parse failure into DateTime.MinValue, so callers cannot tell a failure
                // apart from "never modified".
                return Convert.ToDateTime(val);
            }
            catch
            {
                return DateTime.MinValue;
            }
        }
        public static string GetTopicTitle(string mapIdentifier, string topicGuid)
        {
            string title = "";
            Topic topic = null;
            try
            {
                topic = MMUtils.FindTopicByGuid(mapIdentifier, topicGuid);
                if (topic != null)
                {
                    title = GetTopicTitle(topic);
                }
            }
            finally
            {
                if (topic != null)
                    ComUtilities.Release(topic);
            }
            return title;
        }
        public static string GetTopicTitle(Elnerex.MindManager.Interop.Topic aTopic)
        {
            return aTopic.Text;
        }
        public static string GetTopicGuid(Elnerex.MindManager.Interop.Topic aTopic)
        {
            return aTopic.Guid;
        }
        public static string GetTopicQualifiedSPID(Elnerex.MindManager.Interop.Topic aTopic)
        {
            return GetTopicAttrVal(aTopic, TopicAttrs.QualifiedServerID);
        }
        public static string GetSPItemURL(Topic aTopic)
        {
            return GetTopicAttrVal(aTopic, TopicAttrs.ItemURL);
        }
        public static string GetErrorDetails(Topic aTopic)
        {
            string errDetails = GetTopicAttrVal(aTopic, TopicAttrs.ErrorDetails);
            return errDetails;
        }
        public static bool GetInFirstRefresh(Topic aTopic)
        {
            var infirstRefreshVal = GetTopicAttrVal(aTopic, TopicAttrs.InFirstRefresh);
            bool infirstRefresh = true;
            // The value compares true only when it equals bool.ToString() output ("True"). An
            // absent value or any other casing reads as false.
            return (infirstRefreshVal == infirstRefresh.ToString());
        }
        public static void ClearSPIdentifiers(Topic aTopic)
        {
            // Clear all the values stored against the item identifers
            SetTopicAttrVal(aTopic, TopicAttrs.QualifiedServerID, "");
            // Clear the control strip
            aTopic.RemoveControlStripType(SPAIControlStrips.GetExternalSPControlStripUri());
        }
        /// <summary>
        /// Removes any hyperlinks from topics that are associated with SharePoint
        /// </summary>
        /// <param name="aTopic"></param>
        public static void RemoveTopicSPHyperLink(Topic aTopic)
        {
            // First get the current link
            var itemViewUrl = GetTopicAttrVal(aTopic, TopicAttrs.ItemViewUrl);
            // Both the view and edit links are removed, because SetTopicHyperlink may have created
            // either one depending on the DefaultItemURLIsEdit setting.
            RemoveHyperLink(aTopic, itemViewUrl);

            var itemEditUrl = GetTopicAttrVal(aTopic, TopicAttrs.ItemEditUrl);
            RemoveHyperLink(aTopic, itemEditUrl);
            

            // Set the value to blank then!
            SetTopicAttrVal(aTopic, TopicAttrs.ItemURL, "");
        }
        public static void RemoveHyperLink(Topic aTopic, string hyperLink)
        {
            if (aTopic.Hyperlinks.Count > 0)
            {
                int index = -1;
                // The hyperlink collection is treated as 1-based, so the counter starts at 1 to
                // match the index passed to Remove.
                int ctr = 1;
                foreach (Hyperlink aHL in aTopic.Hyperlinks)
                {
                    // The match ignores case and surrounding whitespace. Only the first match is
                    // removed, so a duplicate link stays. A null hyperLink argument throws here.
                    if (aHL.Address.Trim().ToUpper() == hyperLink.Trim().ToUpper())
                    {
                        index = ctr;
                        break;
                    }
                    ctr++;
                }

                // If the link was found, then remove it
                if (index != -1)
                {
                    // The removal happens after the enumeration has ended, so the collection is
                    // not changed while foreach is walking it.
                    aTopic.Hyperlinks.Remove(index);
                }
            }
        }
        /// <summary>
        /// Removes all of the stored information about a SharePoint list item from the topic
        /// </summary>
        public static void ClearSPProperties(Topic aTopic)
        {
            MapMarkerGroup mmGroup = null;
            try
            {
                // Now clear all the related attributes too
                aTopic[MMUtils.SpaiAttrNameSpace].DeleteAll();
                aTopic.RemoveControlStripType(SPAIControlStrips.GetExternalSPControlStripUri());
            }
            catch (Exception ex)
            {
                // Failures are logged and not rethrown, so callers cannot detect a partial clear.
                Logging.LogException(ex);
                // Swallow any exceptions
            }
            finally
            {
                if (mmGroup != null)
                    ComUtilities.Release(mmGroup);
            }
        }
        /// <summary>
        /// Creates a qualified topic key that is persistent across the different class objects used throughout the sync process.  This includes
        /// the mindmanager document identifier, the mapid, and the operation value.
        /// </summary>        
        public static string CreateQualifiedTopicKey(Topic aTopic, CommandErrors.SPOperation operation)
        {
            return CreateQualifiedTopicKey(MMUtils.GetMapIdentifier(aTopic.Document), aTopic.Guid, operation);
        }
        public static string CreateQualifiedTopicKey(string mapIdentifier, string topicGuid, CommandErrors.SPOperation operation)
        {
            // This produces a key such as "mapId?topicGuid?Create" (or whichever SPOperation name
            // applies). ParseQualifiedTopicKey depends on neither the map identifier nor the GUID
            // containing "?".
            return mapIdentifier + MMTopic.QualifiedKeyDelim + topicGuid + MMTopic.QualifiedKeyDelim + operation.ToString();
        }
        /// <summary>
        /// Parses the activeMapIdentifier, topicGuid, and operation from the qualifiedKey string
        /// </summary>
        public static void ParseQualifiedTopicKey(string qualifiedKey, out string mapIdentifier, out string topicGuid, out CommandErrors.SPOperation operation)
        {
            mapIdentifier = "";
            topicGuid = "";
            operation = CommandErrors.SPOperation.Unknown;

            // Split the string on the QualifiedKeyDelim
            string[] arrKeys = qualifiedKey.Split(MMTopic.QualifiedKeyDelim.ToCharArray());
            if (arrKeys.Length > 0)
            {
                mapIdentifier = arrKeys[0].Trim();
            }
            if (arrKeys.Length > 1)
            {
                topicGuid = arrKeys[1].Trim();
            }
            if (arrKeys.Length > 2)
            {
                string opStr = arrKeys[2].Trim();
                operation = CommandErrors.StringToOperation(opStr);
            }
        }
        public static bool MapPartUsesSites(Elnerex.MindManager.Interop.Topic mapPart, SPSiteConnections siteConnections)
        {
            List<string> uris = new List<string>();
            foreach (SPSiteConnection siteConnection in siteConnections.Items)
            {
                uris.Add(siteConnection.SiteUrl);
            }
            return MapPartUsesSiteUrls(mapPart, uris);
        }
        /// <summary>
        /// Determines if a map part uses any of the given site URLs
        /// </summary>
        /// <param name="mapPart">The SharePoint MapPart</param>
        /// <param name="urls">The site URLs to check against</param>
        public static bool MapPartUsesSiteUrls(Elnerex.MindManager.Interop.Topic mapPart, List<string> urls)
        {
            bool mapPartUsesSites = false;
            try
            {
                SyncDefinition syncDef = null;
                // First check to see if the map part is a map part
                if (mapPart != null)
                {
                    // Sharepoint mapparts use the SPSitesConnections to determine if they use the connections
                    if (MMTopic.IsSPAIMapPart(mapPart))
                    {
                        syncDef = MMUtils.GetSyncDefinition(mapPart, false);
                        if (syncDef != null)
                        {
                            // The negated IncludeSubSites flag is passed through, so a definition
                            // that includes subsites does not require exact URL matches.
                            mapPartUsesSites = syncDef.SiteConnections.ContainsMatchingSiteConnections(urls, !syncDef.IncludeSubSites);
                        }
                    }
                    // Standalone Topics just have to check the SiteURL
                    else if (MMTopic.IsStandaloneSynchronizedTopic(mapPart))
                    {
                        string serverUrl = GetTopicAttrVal(mapPart, TopicAttrs.ServerURL);
                        // This is an exact, case-sensitive string comparison against the stored
                        // ServerURL. The SiteURL attribute is not used here.
                        mapPartUsesSites = urls.Contains(serverUrl);
                    }
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error checking to see if the Map Part uses one of the passed in SiteConnections");
            }
            return mapPartUsesSites;
        }
        public static bool TaskInfoHasReadOnlyProperties(Topic aTopic)
        {
            return aTopic.Task.StartDateReadOnly ||
                aTopic.Task.DueDateReadOnly ||
                aTopic.Task.DurationReadOnly ||
                aTopic.Task.EffortReadOnly ||
                aTopic.Task.CompleteReadOnly;
        }
        public static void SetErrorDetails(Topic aTopic, string errorDetails)
        {
            SetTopicAttrVal(aTopic, TopicAttrs.ErrorDetails, errorDetails);
        }
        public static void SetLastRefreshed(Topic aTopic, DateTime dt)
        {
            SetTopicAttrVal(aTopic, TopicAttrs.LastRefreshed, dt.ToString());
        }
        public static void SetCurrentDateChange(Topic aTopic, DateTime dt)
        {
            SetTopicAttrVal(aTopic, TopicAttrs.CurrentDateChange, dt.ToString());
        }
        public static DateTime GetCurrentDateChange(Topic aTopic)
        {
            DateTime markedUnreadOn = DateTime.MinValue;
            try
            {
              var unreadValue =   GetTopicAttrVal(aTopic, TopicAttrs.CurrentDateChange);
              markedUnreadOn = Convert.ToDateTime(unreadValue);
            }
            catch(Exception ex)
            {
                Logging.LogException(ex, "Error getting the marked unread date");
            }
            return markedUnreadOn;
        }
        public static void SetLastReadDateChange(Topic aTopic, DateTime dt)
        {
            SetTopicAttrVal(aTopic, TopicAttrs.LastReadDateChange, dt.ToString());
        }
        public static DateTime GetLastReadDateChange(Topic aTopic)
        {
            DateTime markedReadOn = DateTime.MinValue;
            try
            {
                var unreadValue = GetTopicAttrVal(aTopic, TopicAttrs.LastReadDateChange);
                markedReadOn = Convert.ToDateTime(unreadValue);
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error getting the marked read date");
            }
            return markedReadOn;
        }
        public static void ClearErrorDetails(Topic aTopic)
        {
            SetErrorDetails(aTopic, "");
        }
        public static void SetInFirstRefresh(Topic aTopic, bool value)
        {
            SetTopicAttrVal(aTopic, TopicAttrs.InFirstRefresh, value.ToString());
        }
        #region Topic Test Methods
        // ===================================================== 
        /// <summary>
        /// Indicates if the Topic is a Business Topic (not necessarily an MMToolset Business Topic however)
        /// </summary>        
        public static bool IsBusinessTopic(Elnerex.MindManager.Interop.Topic aTopic)
        {
            bool isBusinessTopic = false;
            if (aTopic != null)
            {
                // First make sure that it is an BusinessTopic
                if (aTopic.BusinessTopic != null && aTopic.BusinessTopic.BusinessTypeUri.ToString().Trim() != "")
                {
                    isBusinessTopic = true;
                }
            }
            return isBusinessTopic;
        }
        // ===================================================== 
        // route:       IsDashboardChild
        // description: Checks to see if the topic has a parent business topic that is a dashboard        
        public static bool IsDashboardChild(Elnerex.MindManager.Interop.Topic aTopic)
        {
            bool hasDashBoardParent = false;
            try
            {
                string busTypeUri = SPDashboardBusinessTopic.GetSPAIDashBusinessTopicUri();
                // The loop walks up to the root and stops at the first dashboard ancestor. A
                // parent without a business topic throws, which is logged and returns false.
                while (aTopic.ParentTopic != null)
                {
                    // First check to see if the immediate parent is a dashboard
                    if (aTopic.ParentTopic.BusinessTopic.BusinessTypeUri == busTypeUri)
                    {
                        hasDashBoardParent = true;
                        break;
                    }
                    aTopic = aTopic.ParentTopic;
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e);
            }
            return hasDashBoardParent;
        }
        #endregion
        public static bool AddToSiteConnections(Elnerex.MindManager.Interop.Topic aTopic, bool silent)
        {
            bool ret = true;
            try
            {
                // Get the SiteURL from the Topic
                string tmpSiteUrl = GetTopicAttrVal(aTopic, TopicAttrs.SiteURL);

                // if the SiteURL is blank, bail!
                if (Utils.IsBlank(tmpSiteUrl))
                {
                    ret = false;
                    if (silent == false)
                    {
                        UIMessaging.ShowErrorMsg(Res.ErrMsg_NoValidSiteWithTopic);
                    }
                }
                else
                {
                    SiteConnections.AppSiteConnections.UIAddConnection(tmpSiteUrl, tmpSiteUrl);

                }
            }
            catch (Exception e)
            {
                // Exceptions show a message even when silent is true, and ret stays true in that
                // case.
                UIMessaging.ShowErrorMsg(Utils.StringFormat(Res.ErrMsg_CreatingSC, e.Message));
            }
            return ret;

        }
        public static bool GetMapAndTopic(string mapID, string topicID, out Elnerex.MindManager.Interop.IDocument matchingMap, out Elnerex.MindManager.Interop.Topic matchingTopic, out string errMessage)
        {
            bool allFound = true;
            matchingMap = null;
            matchingTopic = null;
            errMessage = "";
            Logging.Log("Getting Item Map");
            Logging.Log("Map Guid is " + mapID);
            // Get the map identified for this map
            matchingMap = MMUtils.GetMap(mapID);
            if (matchingMap == null)
            {
                errMessage = "Could not find the map '" + mapID + "'";
                allFound = false;
            }
            else
            {
                Logging.Log("Getting Topic");
                Logging.Log("Topic Guid is " + topicID);
                // Get the topic for the identifier
                matchingTopic = MMUtils.FindTopicByGuid(matchingMap, topicID);
                if (matchingTopic == null)
                {
                    errMessage = "Could not find the topic '" + topicID + "'";
                    allFound = false;
                }
            }
            return allFound;
        }
        public static bool GetBidirectionalPropertyValues(string mapID, string topicID, ref SortedList<string, object> theValues, out string errMessage)
        {
            bool success = true;
            errMessage = "";
            Topic matchingTopic = null;
            IDocument matchingMap = null;
            try
            {
                // Get the document and topic object for the given topic ID
                if (!MMTopic.GetMapAndTopic(mapID, topicID, out matchingMap, out matchingTopic, out errMessage))
                {
                    // This return still runs the finally block, so any map that was found is
                    // released even when its topic was not.
                    return false;
                }

                MMTopic.GetBidirectionalPropertyValues(matchingTopic, ref theValues);
            }
            finally
            {
                if (matchingTopic != null) ComUtilities.Release(matchingTopic);
                if (matchingMap != null) ComUtilities.Release(matchingMap);
                matchingTopic = null;
                matchingMap = null;
            }
            return success;
        }
        // =====================================================
        // route:       GetBidirectionalPropertiesValues 
        // description: Returns a sorted list of property values that require bi-directional synchronization
        public static bool GetBidirectionalPropertyValues(Topic sourceTopic, ref SortedList<string, object> theValues)
        {
            // Create a new sorted list to store the different values            
            theValues = new SortedList<string, object>();
            theValues["PercentComplete"] = sourceTopic.Task.Complete;
            int index = GetSPPriorityIndex(sourceTopic);
            // This is the raw value of the task priority enum, not the custom-property list option
            // that GetSPPriorityFromCustomProperty produces.
            theValues["Priority"] = index;
            theValues["Title"] = sourceTopic.Text;
            // Only the date part is kept, so the time of day does not affect two-way comparisons.
            theValues["StartDate"] = new DateTime(sourceTopic.Task.StartDate.Year, sourceTopic.Task.StartDate.Month, sourceTopic.Task.StartDate.Day);
            theValues["DueDate"] = new DateTime(sourceTopic.Task.DueDate.Year, sourceTopic.Task.DueDate.Month, sourceTopic.Task.DueDate.Day);
            theValues["AssignedTo"] = sourceTopic.Task.Resources;
            theValues["Categories"] = GetSPCategoriesFromCustomProperty(sourceTopic);
            try{
                if(String.IsNullOrEmpty(sourceTopic.Notes.Text))
                    {
                    theValues["Body"] = "";
                    }
                else
                    {
                    theValues["Body"] = sourceTopic.Notes.Text;
                    }
                }
                catch (Exception e)
                       {
                       Logging.LogException(e, "GetBidirectionalProperyValues sourceTopic.Notes.Text");
                       theValues["Body"] = ""; 
                       }
                 return true;         

        }

        public static string GetSPPriorityFromCustomProperty(Topic aTopic)
        {
            string priorityValue = "";

            try
            {
                string customPropName = GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.SPPriorityDisplayName);
                // Only map the priority when the task has one and the custom property exists
                if (aTopic.Task.Priority != MmTaskPriority.mmTaskPriorityNone && MMCustomProperties.DoesTopicCustPropExist(aTopic, customPropName))
                {

                    int index = MMUtils.GetPriorityIndex(aTopic.Task.Priority);
                    CustomProperty aProp = MMCustomProperties.GetCustProp(aTopic, customPropName);
                    if (aProp != null)
                    {                        
                        // A priority index above the option count is capped at the count. This
                        // assumes GetListOption accepts an index equal to the count.
                        if (index > aProp.CustomPropertyFormat.GetListOptionCount())
                        {
                            index = aProp.CustomPropertyFormat.GetListOptionCount();
                        }

                        priorityValue = aProp.CustomPropertyFormat.GetListOption(index);
                        // This getter also writes the chosen option back into the topic's custom
                        // property.
                        aProp.Value = priorityValue;
                    }
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error converting Topic priority to SP Priority");
            }
            return priorityValue;
        }
        public static string GetSPCategoriesFromCustomProperty(Topic aTopic)
        {
            string categoryValue = "";
            HashSet<string> markersMatched = new HashSet<string>();
            // Categories are read from the active document's marker groups, not from
            // aTopic.Document, so the topic is expected to belong to the active map.
            IDocument map = MMAppContext.Instance.MMApp.ActiveDocument;
            if (map != null)
            {
                foreach (MapMarkerGroup aGroup in map.MapMarkerGroups)
                {
                    bool usableGroup = false;
                    // Add this check to ensure that work package markers are in this category
                    if ((aGroup.Type == MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel))
                    {
                        if (aGroup.Name == Res.Tag_Categories)
                        {
                            usableGroup = true;
                        }
                        else
                        {
                            // A text-label group counts as a category group if it has the
                            // localized Categories name or an spCategories attribute with a
                            // non-empty Id.
                            CustomAttributes ca = aGroup.GetAttributes("spCategories");
                            string caID = ca.GetAttributeValue("Id");
                            if (!string.IsNullOrEmpty(caID))
                            {
                                usableGroup = true;
                            }
                        }
                        if (usableGroup)
                        {
                            foreach (MapMarker aMarker in aGroup)
                            {
                                if (aTopic.TextLabels.ContainsTextLabel(aMarker.Label))
                                {
                                    // The HashSet removes labels that appear in more than one
                                    // group. Its enumeration order is not guaranteed, so the
                                    // joined order is not defined.
                                    markersMatched.Add(aMarker.Label);
                                }
                            }
                        }
                    }
                }
                ComUtilities.Release(map);
            }
            foreach (string marker in markersMatched)
            {
                if (categoryValue.Length > 0)
                {
                    // The result joins labels with ";" and no trailing separator. For example,
                    // labels A and B give "A;B", and no matches give "".
                    categoryValue = categoryValue + ";";
                }
                categoryValue = categoryValue + marker;
            }
            return categoryValue;
        }

        public static int GetSPPriorityIndex(Topic aTopic)
        {
            int index = 0;
            try
            {
                // Convert.ToInt16 takes the enum's underlying value. A failure is logged and gives
                // 0.
                index = Convert.ToInt16(aTopic.Task.Priority);
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error retrieving the topic priority index.");
            }
            return index;
        }
        public static bool SetTopicImage(DraraVan.Connectors.List spList, DraraVan.Connectors.Item spItem, Elnerex.MindManager.Interop.Topic aTopic)
        {
            bool success = true;
            try
            {
                if (SPUtils.GetListType(spList) == List.ListTypes.Documents)
                {
                    MMCustomProperties.SetCustomPropStrVal(aTopic, "SharePoint File Path", spItem.FileReference, true, false, true);
                    // Get the icon associated with the extension of the item and assign it
                    string fileImagePath = "";
                    if (!Utils.IsBlank(spItem.FileExtension))
                    {
                        fileImagePath = MMUtils.GetFileTypeImagePath(spItem.FileExtension, true);
                        if (!Utils.IsBlank(fileImagePath))
                        {
                            if (System.IO.File.Exists(fileImagePath))
                            {
                                aTopic.CreateImage(fileImagePath);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                success = false;
                Logging.LogException(e, "Error assigning topic image.  SPItem = " + spItem.DisplayName + ", Extension: " + spItem.FileExtension);
                // The exception is rethrown after logging, so success is never returned as false.
                throw;
            }
            return success;
        }
        public static void SetTopicHyperlink(Topic aTopic, Item spItem, List.ListTypes itemListType)
        {
            var editUri = SPUtils.GetItemURL(spItem, SPUtils.SPItemUriType.EditUri);
            SetTopicAttrVal(aTopic, MMTopic.TopicAttrs.ItemEditUrl, editUri);

            var viewUri = SPUtils.GetItemURL(spItem, SPUtils.SPItemUriType.ViewUri);
            
            var itemURL = SPUtils.GetItemURL(itemListType, spItem, Properties.Settings.Default.DefaultItemURLIsEdit);

            // The view URL attribute is stored only when the chosen link is new. The edit URL
            // attribute is always refreshed.
            if (!DoesTopicHaveHyperlink(aTopic, itemURL))
            {
                SetTopicAttrVal(aTopic, TopicAttrs.ItemViewUrl, viewUri);
                if (!Utils.IsBlank(itemURL))
                {
                    Logging.LogVerbose("Creating topic hyperlink using URL '" + itemURL + "'.");
                    aTopic.CreateHyperlink(itemURL);
                }
            }
        }
        public static bool DoesTopicHaveHyperlink(Topic aTopic, string linkAddress)
        {
            bool hyperLinkFound = false;
            if (aTopic.Hyperlinks.Count > 0)
            {
                foreach (Hyperlink hyperLink in aTopic.Hyperlinks)
                {
                    // This is an exact, case-sensitive match, unlike RemoveHyperLink, so a link
                    // that differs only in case counts as absent.
                    if (hyperLink.Address == linkAddress)
                    {
                        hyperLinkFound = true;
                        break;
                    }
                }
            }
            return hyperLinkFound;
        }
        public static void UpdateTopicSharePointLocation(Topic aTopic, string siteListPath, MapMarkerGroup siteListMarkerGroup)
        {            
            // First check to see if the topic is already in the marker group
            // if it is not, add the item to the group on the topic
            foreach (IMapMarker siteListMarker in siteListMarkerGroup)
            {
                // if the map marker group marker is in the list, but it is not the site list path marker 
                // remove the path from the topic and remove the TextLabel
                if (siteListMarker.Label != siteListPath && aTopic.TextLabels.ContainsTextLabel(siteListMarker.Label))
                {
                    aTopic.TextLabels.RemoveTextLabel(siteListMarker.Label);
                }
            }
            // A null or empty path only removes the old labels and adds none.
            if (!string.IsNullOrEmpty(siteListPath) && !aTopic.TextLabels.ContainsTextLabel(siteListPath))
            {
                aTopic.TextLabels.AddTextLabel(siteListPath, false);                
            }
        }
        public static void DisconnectFromSP(Topic aSPAITopic, bool wrapInTransaction)
        {
            if (wrapInTransaction)
            {
                MMTopic.PerformTopicTransaction(aSPAITopic, new MMTopicUpdate.TopicCallback(disconnectFromSP), null, Res.UndoCaption_DisconnectFromSP);
            }
            else
            {
                MMTopic.disconnectFromSP(aSPAITopic, null);
            }
        }
        private static void disconnectFromSP(Elnerex.MindManager.Interop.Topic aSPAITopic, object parms)
        {
            // The business topic is converted before the attributes are read. The ListType
            // attribute read below is expected to survive this conversion.
            aSPAITopic.BusinessTopic.ConvertToRegular();

            // Determine what the type of list the topic is associated with
            var listType = MMUtils.StringToListType(MMTopic.GetTopicAttrVal(aSPAITopic, MMTopic.TopicAttrs.ListType));
            // This runs before the read-only states are cleared, so the topic stops counting as
            // synchronized first.
            MMTopic.ClearSPIdentifiers(aSPAITopic);
            // Make the topic writable
            MMUtils.SetItemTopicReadOnlyState(aSPAITopic, false, listType);
            // Make the custom properties of the topic writable
            MMUtils.SetCustomPropertiesReadOnly(aSPAITopic, false);

        }
        public static MapMarkerGroup CreateSiteListMarker(Document map, string sharePointListPath)
        {
            MapMarkerGroup siteListMarkerGroup = null;
            // The final true argument to GetMapMarkerGroup is expected to create the group when it
            // is missing, because it is enumerated right away.
            siteListMarkerGroup = MMUtils.GetMapMarkerGroup(map, Res.SiteListMarkerGroupName, true);

            // Check to see if a marker with this group allready exists
            bool markerExists = false;
            foreach (MapMarker siteListMarker in siteListMarkerGroup)
            {
                if (siteListMarker.Label == sharePointListPath)
                {
                    markerExists = true;
                    break;
                }
            }
            // If it didn't exist add it
            if (!markerExists)
            {
                // The label match is exact, so a path that differs only in case is added as a
                // second marker.
                siteListMarkerGroup.AddTextLabelMarker(sharePointListPath);
            }

            return siteListMarkerGroup;
        }
        public static bool IsDeletedSPTopic(Topic aTopic)
        {
            // If this topic has business DATA, it is a SharePoint topic
            if (aTopic.BusinessTopic != null &&
                aTopic.BusinessTopic.BusinessTypeVariationUri != null &&
                aTopic.BusinessTopic.BusinessTypeVariationUri == TopicVariation.GetVariationUri(aTopic.BusinessTopic.BusinessTypeUri, TelmeTro.MMUtils.SPMapPartVariation.Deleted))
            {
                return true;
            }
            return false;
        }
        public static bool GetTopicSPIDProperties(Topic spTopic, out string siteUrl, out string listID, out string qualifiedItemID, out string folderPath, out string errMessage)
        {
            siteUrl = "";
            listID = "";
            qualifiedItemID = "";
            folderPath = "";
            errMessage = "";
            bool success = true;
            try
            {
                Logging.Log("Getting Stored SP Site URL");
                siteUrl = MMTopic.GetTopicAttrVal(spTopic, TopicAttrs.SiteURL);
                // The checks continue after a failure, so errMessage holds the last missing value
                // found, and all three out values are still filled.
                if (Utils.IsBlank(siteUrl))
                {
                    errMessage = "No valid SharePoint Site URL stored with the topic.";
                    success = false;
                }
                Logging.Log("Getting Stored SP List ID");
                listID = MMTopic.GetTopicAttrVal(spTopic, TopicAttrs.ListID);
                if (Utils.IsBlank(listID))
                {
                    errMessage = "No valid SharePoint List ID stored with the topic.";
                    success = false;
                }
                Logging.Log("Getting Stored SP Item ID");
                qualifiedItemID = MMTopic.GetTopicAttrVal(spTopic, TopicAttrs.QualifiedServerID);
                folderPath = MMTopic.GetTopicAttrVal(spTopic, TopicAttrs.FolderPath);

                if (Utils.IsBlank(qualifiedItemID))
                {
                    errMessage = "No valid SharePoint Item ID stored with the topic.";
                    success = false;
                }
            }
            catch (Exception e)
            {
                errMessage = e.Message;
                success = false;
            }
            return success;
        }
        public static bool IsBidirectionalTopicType(Topic aTopic)
        {
            bool isBidirectional = false;
            if (IsSynchronizedTopic(aTopic))
            {
                // A synchronized topic with no ListType attribute is treated as bidirectional.
                // Otherwise only Event and Task lists are.
                if (!HasTopicAttrVal(aTopic, TopicAttrs.ListType.ToString()))
                {
                    isBidirectional = true;
                }
                else
                {
                    string ListType = MMTopic.GetTopicAttrVal(aTopic, TopicAttrs.ListType);
                    List.ListTypes ListT = MMUtils.StringToListType(ListType);
                    if (ListT == List.ListTypes.Calendar || ListT == List.ListTypes.Tasks)
                    {
                        isBidirectional = true;
                    }
                }
            }
            return isBidirectional;
        }
        public static bool IsSynchronizedTopic(Topic aTopic)
        {
            // Check to see if this topic is a SPAI topic -- SPAI topics return false
            // Check to see if this topic has QualifiedServerID value (which indicates a standalone server ID)
            bool isSynchronized = false;
            // Deleted SP topics are excluded here but not in IsStandaloneSynchronizedTopic.
            if (aTopic != null && aTopic.get_HasAttributesNamespace(MMUtils.SpaiAttrNameSpace)
                && !  IsSPAIMapPart(aTopic) 
                && !  IsGroupingTopic(aTopic) && ! IsDeletedSPTopic(aTopic))
            {
                string qualifiedID = GetTopicAttrVal(aTopic, TopicAttrs.QualifiedServerID);
                isSynchronized = !Utils.IsBlank(qualifiedID);
            }
            return isSynchronized;
        }
        public static bool IsStandaloneSynchronizedTopic(Topic aTopic)
        {
            // Check to see if this topic is a SPAI topic -- SPAI topics return false
            // Check to see if this topic has QualifiedServerID value (which indicates a standalone server ID)
            // Check to make sure that the source map part ID is not present
            bool isSynchronized = false;
            if (aTopic != null && aTopic.get_HasAttributesNamespace(MMUtils.SpaiAttrNameSpace)
                && !IsSPAIMapPart(aTopic)  && !IsGroupingTopic(aTopic))
            {
                string qualifiedID = GetTopicAttrVal(aTopic, TopicAttrs.QualifiedServerID);               
                if (!Utils.IsBlank(qualifiedID))
                {
                    string mapPartID = GetTopicAttrVal(aTopic, TopicAttrs.SpaiMapPartGuid);
                    // The topic is standalone only when no SPAI map part GUID is stored. Topics
                    // that a map part populates have one.
                    isSynchronized = Utils.IsBlank(mapPartID);
                }
            }
            return isSynchronized;
        }
        public static bool IsPTMTopic(Topic aTopic)
        {
            return aTopic.get_HasAttributesNamespace(_ptmAttrNameSpace);
        }
        public static bool IsJCVTopic(Topic aTopic)
        {
            return aTopic.get_HasAttributesNamespace(_jcvNameSpace);
        }
        public static bool IsGroupingTopic(Topic aTopic)
        {
            return HasTopicAttrVal(aTopic, TopicAttrs.GroupingDefinition.ToString());
        }
        public static bool IsSPContainerTopic(Topic aTopic)
        {
            bool isContainerTopic = false;
            if (IsSiteTopic(aTopic))
            {
                isContainerTopic = true;
            }
            else if (IsListTopic(aTopic))
            {
                isContainerTopic = true;
            }
            else if (IsFolderTopic(aTopic))
            {
                isContainerTopic = true;
            }
            else if(IsServerTopic(aTopic))
            {
                isContainerTopic = true;
            }
            return isContainerTopic;
        }
        public static bool IsSiteTopic(Topic aTopic)
        {
            return (GroupingManager.GetGroupingType(aTopic) == Grouping.GroupingType.Site ||
                GroupingManager.GetGroupingType(aTopic) == Grouping.GroupingType.SiteTree);
        }
        public static bool IsListTopic(Topic aTopic)
        {
            return GroupingManager.GetGroupingType(aTopic) == Grouping.GroupingType.List;
        }        
        public static bool IsServerTopic(Topic aTopic)
        {
            return GroupingManager.GetGroupingType(aTopic) == Grouping.GroupingType.Server;
        }
        public static bool IsFolderTopic(Topic aTopic)
        {
            try
            {
                bool isFolder = false;
                string tpcIsFolder = MMTopic.GetTopicAttrVal(aTopic, TopicAttrs.IsSPFolder);
                if (!Utils.IsBlank(tpcIsFolder))
                {
                    // bool.Parse accepts only "True" or "False", ignoring case. Any other value
                    // throws and is reported as not a folder.
                    isFolder = bool.Parse(tpcIsFolder);
                }
                return isFolder;
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error checking to see if the folder was a topic");
                return false;
            }
        }      

        public static bool IsSPAIMapPart(Topic aTopic)
        {
            // This assumes BusinessTopic is non-null, while IsBusinessTopic checks for null first.
            return aTopic.BusinessTopic.BusinessTypeUri == SPConnectorBusinessTopic.GetSPAIBusinessTopicUri();
        }        
        #endregion
        #endregion
    }
    #endregion

}
