using System;
using System.Collections.Generic;
using Elnerex.MindManager.Interop;
using DraraVan.Connectors;
using TelmeTro.Data;
using TelmeTro.Commands;
using TelmeTro.MMHelpers;

namespace TelmeTro
{
	#region Grouping
	/// <summary>
	/// Represents a scheme for localized grouping within a subtopic structure of SharePoint container information.
	/// 
	/// Grouping can take the form of a hardcoded section of the topic structure represented by the
	/// "Maps/GrouppingSets/SiteType.mmap" file, which takes a hardcoded list of site properties on which to group and
	/// lays out the grouping Topics manually at design time. This pertains to grouping topics
	/// which are explicitly grouped but the actual sites and depdendent subtopics are still brought down
	/// via the normal Site query mechanism. In this case the tool looks at the hard-coded Topic's
	/// TopicAttributes (GroupingDefinition) to find attributes of the site that should match.
	///	
	/// Grouping can also be dynamic where a user creates a List Query topic, defines a grouping definition
	/// and then as SharePoint items are returned, they are staggered into Topics that match the
	/// grouping definition. For example, a user could define a list query that so a List Query Topic
	/// on a SharePoint Server column taxonomy tree. The actual appended response data would be staggered into
	/// grouping sub-Topics that matched that criteria.
	/// </summary>
	[Serializable()]
	public class Grouping
	{
		#region Public Properties and Instance API
		/// <summary>
		/// Server, Site, SiteTree and List group by SharePoint container and never need item data;
		/// Filter and PropertyValue examine each item.
		/// </summary>
		public enum GroupingType
		{
			None = 0,								/* straight grouping "None" */
			Server = 1,								/* SHAREPOINT! keyword for server */
			Site = 2,								/* SHAREPOINT! keyword for site */
			SiteTree = 3,							/* SHAREPOINT! keyword for site tree */
			List = 4,								/* SHAREPOINT! keyword for list */
			Filter = 5,								/* examine SPItem for filter value */
			PropertyValue = 6						/* examine SPItem for exact property value */
		}
		private GroupingType groupType;				/* see GroupingType enum */
		private string displayName;					/* user may wish to override display names */
		private string criteria;					/* columnName OR "Site/Server/SiteTree/List/Filter" */
		private string mapPartID;					/* guid for new topic */
		private string childMapPartOverRide;		/* forces a particular child topic to be created */
		/// <summary>
		/// When true, items that do not exactly match the grouping definition are left
		/// unclassified.
		/// </summary>
		private bool excludeItemsWithNoMatch;		/* this will exclude items from being classified
													 * if they don't have an exact match for the
													 * grouping definition.
													 * Example: columnValue = "MyCoolValue"
														* this example
													 * will exclude any items not containing the exact
													 * string "MyCoolValue" */
		private GroupingSet subGroupings;			/* a grouping may have its own subgroupings */
		#region Constants
		/// <summary>
		/// Placeholders replaced in DisplayName when a grouping topic is created, e.g. "%Name%"
		/// becomes the server, site or list name.
		/// </summary>
		public const string MacroName = "%Name%";
		public const string MacroURL = "%URL%";
		public const string MacroID = "%ID%";
		public const string MacroValue = "%Value%";
		#region Reserved Macro
		public const string MacroSite = "%Site%";
		public const string MacroList = "%List%";
		#endregion
        public const string PropNameObjectType = "ObjectType";
        #endregion
		#region Public Properties
		/// <summary>
		/// The grouping definition type. See <see cref="Grouping.GroupingType"/>.
		/// </summary>
		public GroupingType GroupType
		{
			get { return groupType; }
			set { groupType = value; }
		}
		/// <summary>
		/// Overriding the natural name of a grouping criteria with this field.
		/// </summary>
		public string DisplayName
		{
			get { return displayName; }
			set { displayName = value; }
		}
		/// <summary>
		/// Defined criteria to match objects against based on the provided GroupingType.
		/// </summary>
		public string Criteria
		{
			get { return criteria; }
			set { criteria = value; }
		}
		/// <summary>
		/// For definitions read from MMAP files, assigns a unique identifier to the GroupingDefinition topic.
		/// </summary>
		/// <remarks>
		/// Currently unused and unimplemented.
		/// </remarks>
		public string MapPartID
		{
			get { return mapPartID; }
			set { mapPartID = value; }
		}
		/// <summary>
		/// An override for the child MapPart definition to use for a given Grouping.
		/// </summary>
		public string ChildMapPartOverRide
		{
			get { return childMapPartOverRide; }
			set { childMapPartOverRide = value; }
		}
		/// <summary>
		/// Excludes parent matched objects from being classified unless they satisfy a criteria set.
		/// </summary>
		public bool ExcludeItemsWithNoMatch
		{
			get { return excludeItemsWithNoMatch; }
			set { excludeItemsWithNoMatch = value; }
		}
		public GroupingSet SubGroupings
		{
			get { return subGroupings; }
			set { subGroupings = value; }
		}
		/// <summary>
		/// Creates the sub-grouping set on first use, so SubGroupings stays null until something is
		/// added.
		/// </summary>
		public void AddSubGrouping(Grouping grping)
		{
			if (subGroupings == null)
				subGroupings = new GroupingSet();
			subGroupings.Add(grping);
		}
		#endregion
		#endregion
	}
	#endregion

	#region GroupingManager
	/// <summary>
	/// Performs grouping logic and determines whether a given map structure has item-based dependencies.
	/// </summary>
	public class GroupingManager
	{
		#region Query Methods
		/// <summary>
		/// This method tests to see whether the grouping set will create grouping 
		/// dependencies that are dependent upon SPItem populated data.
		/// 
		/// If true, the caller MUST populate SPItems into the container information before
		/// pushing the SPContainerInfo objects to the GroupingManager instance. If false,
		/// then the caller SHOULD NOT attempt to populate items into the container information 
		/// prior to push because grouping structures will not be aware that the leaf grouping 
		/// container topics are dependent upon item data to arrange themselves into the topic
		/// structure.
		/// 
		/// <code>GroupingSet</code> should still be passed to <code>GroupingManager</code>
		/// upon push, however, as the definitions themselves are stored as attributes on the
		/// container topics of a given map structure.
		/// </summary>
		public static bool HasItemBasedGrouping(GroupingSet groupings)
		{
			 // Returns true as soon as any grouping, at any depth, needs item data; a null set
			 // gives false.
			 bool isItemBased = false;
			if (groupings != null)
			{
				foreach (Grouping currGrouping in groupings.Groupings)
				{
					if (currGrouping.GroupType == Grouping.GroupingType.None)
					{
						isItemBased = false;
					}
					else if (currGrouping.GroupType == Grouping.GroupingType.Filter)
					{

						isItemBased = true;
					}
					else if (currGrouping.GroupType == Grouping.GroupingType.Server || currGrouping.GroupType == Grouping.GroupingType.Site ||
						currGrouping.GroupType == Grouping.GroupingType.SiteTree || currGrouping.GroupType == Grouping.GroupingType.List)
					{
						isItemBased = false;
					}
					else if(currGrouping.Criteria == Grouping.PropNameObjectType){
						isItemBased = false;
					}
					else
					{
						isItemBased = true;
					}
					if (isItemBased)
					{
						break;
					}
					// Sub-groupings are searched only when this grouping is not item based; a true
					// result already ended the loop.
					if (!isItemBased)
					{
						if (currGrouping.SubGroupings != null && currGrouping.SubGroupings.Count > 0)
						{
							isItemBased = HasItemBasedGrouping(currGrouping.SubGroupings);
							if (isItemBased)
								break;
						}
					}
				}
			}
			return isItemBased;
		}
		public enum PreDefinedGroupingSet
		{
			None,
			SiteType,			/* groups sites based on site type (generic, wiki, helper, sre, kb etc...) */
			SiteDepartment,		/* groups sites based on site department (not finished anywhere) */
			ServerSiteTypeList,	/* groups sites based on server->site type -> child lists */
			DueDates            /* groups time-based list events based on MM defined date filters (sorts by event.eventDate) */
		}

		/// <summary>
		/// Grouping definitions for common grouping scenarios are loaded from their predefined
		/// grouping file and cached per map part type.
		/// </summary>
		public static GroupingSet GetPreDefinedGroupingSet(SyncDefinitionType mapPartType)
		{
			GroupingSet groupings = null;
			// Cache key is the enum name; a missing file is not cached, so it is checked again on
			// every call.
			var key = (mapPartType).ToString();
			if (_groupingSets.ContainsKey(key))
			{
				groupings = _groupingSets[key] as GroupingSet;
			}
			else
			{
				string path = MMUtils.GetPreDefinedGroupingPath(mapPartType);
				if (System.IO.File.Exists(path))
				{
					// Load may return null after an error, and that null is cached under the key.
					groupings = GroupingSet.Load(path);
					_groupingSets.Add(key, groupings); 
				}
				else
				{
					groupings = null;
				}
			}
			return groupings;
		}
		#endregion

		/// <summary>
		/// For definitions that depend on item data, this method will create the arrangement
		/// of topics for a container object based on item grouping.
		/// 
		/// For every SPListItem to stagger in to the map structure, this method should be
		/// called to determine into which grouping topic the item's output topic will be staggered.
		/// 
		/// Not called for definitions based on SPServer -> SPSite containers only, which do not
		/// require items to create the topic structure.
		/// </summary>
		public static void CreateFilterTargetTopics(Topic currentParent, GroupingSet groupingDefinitions, SharePointContext spContext, 
			System.Collections.Hashtable topicsToDelete)
		{
			// aTopic is reset after each release, so a non-Filter grouping reaches the
			// finally with no topic set.
			Topic aTopic = null;

			if (groupingDefinitions != null)
			{
				// Only Filter groupings get topics created up front; other types are created as
				// items arrive.
				foreach (Grouping currGrouping in groupingDefinitions.Groupings)
				{
					try
					{
						if (currGrouping.GroupType == Grouping.GroupingType.Filter)
						{
							aTopic = getGroupingTopic(currentParent, currGrouping, currGrouping.Criteria, spContext,
								topicsToDelete);
						}
					}
					finally
					{
						if (aTopic != null)
						{
							ComUtilities.Release(aTopic);
							aTopic = null;
						}
					}
				}
			}
		}
		/// <summary>
		/// For each SPListItem, call this method to determine which group, if any, the item
		/// should be nested underneath in the MM topic structure.
		/// </summary>
		public static Topic GetTargetTopic(Topic currentParent, GroupingSet groupings, 
			Item groupableObject, SharePointContext spContext, 
			System.Collections.Hashtable topicsToDelete)
		{
			try
			{
				// Only the first applicable grouping at each level is used, so the order of
				// groupings in the set decides where an item goes.
				Grouping currGrouping = getApplicableGrouping(groupings, groupableObject);

				if (currGrouping != null)
				{
					currentParent = getGroupingTopic(currentParent, currGrouping, groupableObject, spContext,
						topicsToDelete);

					if (currGrouping.SubGroupings != null && currGrouping.SubGroupings.Count > 0)
					{

						// Recurses into sub-groupings, starting below the grouping topic just
						// resolved.
						currentParent = GetTargetTopic(currentParent, currGrouping.SubGroupings, groupableObject,
							spContext, topicsToDelete);
					}
				}
			}
			catch (Exception ex)
			{
                string errMsg = Utils.StringFormat(Res.ErrMsg_CreatingTopicStructure, ex.Message);
                UIMessaging.ShowErrorMsg(errMsg);
				Logging.LogError(errMsg);
			}
			return currentParent;
		}
		
		public static Grouping.GroupingType GetGroupingType(Elnerex.MindManager.Interop.Topic aTopic)
		{
			Grouping.GroupingType grpType = Grouping.GroupingType.None;
			// A blank attribute yields None; any other value must name a GroupingType (case
			// ignored) or Enum.Parse throws.
			string typeAsString = MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.GroupingType).Trim();
			if (!Utils.IsBlank(typeAsString))
			{
				grpType = (Grouping.GroupingType) Enum.Parse(typeof(Grouping.GroupingType), typeAsString, true);
			}
			return grpType;
		}
		#region Internals
		#region Builtin Filters
		// built-in filters to perform SharePoint searches against a collection
		// of list items.
		enum builtInFilters
		{
			All,
			StartsToday,
			StartsThisWeek,
			StartsThisMonth,
			StartsNextMonth,
			Unknown
		}
		/// <summary>
		/// Filter method that will examine a grouping criteria.
		/// </summary>
        static bool doesObjPassFilter(string filterDefinition, Item groupableObject)
        {
            bool objPassed = false;
			// Each date filter compares only the calendar date of EventDate with the local current
			// date.
			if (filterDefinition == builtInFilters.StartsToday.ToString())
			{
				// determine whether the event date for today
				DateTime eventDate = MMSPTranslator.ConvertDateTimeSPtoMM(groupableObject.GetAttributeValue("EventDate"));
				if(eventDate.Date == DateTime.Now.Date)
				{
					objPassed = true;
				}
			}
			else if (filterDefinition == builtInFilters.StartsThisWeek.ToString())
			{
				DateTime eventDate = MMSPTranslator.ConvertDateTimeSPtoMM(groupableObject.GetAttributeValue(SPUtils.SPColumnName.EventDate.ToString()));
				// Week bounds come from the utility helpers and are inclusive on both ends.
				DateTime weekStartDate = Utils.GetFirstDayOfWeekDate(System.DateTime.Now.Date);
				DateTime weekEndDate = Utils.GetLastDayOfWeekDate(System.DateTime.Now.Date);
				if (eventDate.Date >= weekStartDate.Date && eventDate.Date <= weekEndDate.Date)
				{
					objPassed = true;
				}
			}
			else if (filterDefinition == builtInFilters.StartsThisMonth.ToString())
			{
				DateTime eventDate = MMSPTranslator.ConvertDateTimeSPtoMM(groupableObject.GetAttributeValue(SPUtils.SPColumnName.EventDate.ToString()));
				DateTime firstDayOfMonth = Utils.GetFirstDayOfMonth(System.DateTime.Now.Date);
				DateTime lastDayOfMonth = Utils.GetLastDayOfMonth(System.DateTime.Now.Date);
				if (eventDate.Date >= firstDayOfMonth.Date && eventDate.Date <= lastDayOfMonth.Date)
				{
					objPassed = true;
				}
			}
			else if (filterDefinition == builtInFilters.StartsNextMonth.ToString())
			{
				DateTime eventDate = MMSPTranslator.ConvertDateTimeSPtoMM(groupableObject.GetAttributeValue(SPUtils.SPColumnName.EventDate.ToString()));
				// For a run on 31 January, AddMonths(1) gives 28 or 29 February, still in the next
				// month, so both bounds fall in February.
				DateTime nextMonth = System.DateTime.Now.Date;
				DateTime firstDayOfMonth = Utils.GetFirstDayOfMonth(nextMonth.AddMonths(1));
				DateTime lastDayOfMonth = Utils.GetLastDayOfMonth(System.DateTime.Now.Date.AddMonths(1));
				if (eventDate.Date >= firstDayOfMonth.Date && eventDate.Date <= lastDayOfMonth.Date)
				{
					objPassed = true;
				}
			}
			else if (filterDefinition == builtInFilters.All.ToString())
			{
				objPassed = true;
			}
            return objPassed;
        }

        #endregion
        static Grouping getApplicableGrouping(GroupingSet groupings, Item groupableObject)
		{
			Grouping levelOneGroup = null;
			if (groupings != null)
			{
				foreach (Grouping currGroup in groupings.Groupings)
				{
					if (isGroupingApplicable(currGroup, groupableObject))
					{
						levelOneGroup = currGroup;
						break;
					}
				}
			}
			return levelOneGroup;
		}
		static bool isGroupingApplicable(Grouping grouping, Item groupableObject)
		{
			bool answer = false;
			// Container groupings always apply, whatever the item holds.
			if (isSPContainerGrouping(grouping))
			{
				return true;
			}
			if (grouping.GroupType == Grouping.GroupingType.Filter)
			{
				answer = doesObjPassFilter(grouping.Criteria, groupableObject);
			}
			else if (grouping.GroupType == Grouping.GroupingType.PropertyValue)
			{
				answer = true;
			}
			return answer;
		}
		/// <summary>
		/// Starting at the parent topic, resolves what the grouping topic for a given item will be,
		/// creates one if not found at the parent level, and returns the grouping topic for an item.
		/// </summary>
		static Topic getGroupingTopic(Topic startingParent, Grouping grouping, Item groupableObject, 
			SharePointContext spContext, System.Collections.Hashtable topicsToDelete)
		{
			Topic resultTopic = null;
			string groupingCompareValue = "";
			if (grouping != null)
			{
				if (isSPContainerGrouping(grouping))
				{
					resultTopic =  getSPContainerTopic(startingParent, grouping, groupableObject, spContext,
						topicsToDelete);
				}
				else
				{
					if (grouping.GroupType == Grouping.GroupingType.Filter)
					{
						groupingCompareValue = grouping.Criteria;
					}
					else if (grouping.GroupType == Grouping.GroupingType.PropertyValue)
					{
						// ObjectType groups by the list type of the context, not by an item
						// column.
						if (grouping.Criteria == Grouping.PropNameObjectType)
						{
							groupingCompareValue = SPUtils.GetListTypeDisplay(spContext.ListType);
						}
						else
						{
							groupingCompareValue = groupableObject.GetAttributeValue(grouping.Criteria);
						}
					}
					resultTopic = getGroupingTopic(startingParent, grouping, groupingCompareValue,
						spContext, topicsToDelete);
				}
			}
			return resultTopic;
		}
		
		/// <summary>
		/// Starting at the parent topic, resolves what the grouping topic for a given item will be,
		/// creates one if not found at the parent level, and returns the grouping topic for an item.
		/// </summary>
		static Topic getGroupingTopic(Topic parent, Grouping grouping, string definitionValue,
			SharePointContext spContext, System.Collections.Hashtable topicsToDelete)
		{
			// The topic is found by its definition string, e.g. "ListID=<guid>", so an existing
			// grouping topic is reused instead of duplicated.
			string definition = getGroupingDefinition(grouping, definitionValue);
			Topic aTopic = MMUtils.FindTopic(parent, definition, _topicComparer);
			if (aTopic == null)
			{
				aTopic = createGroupingTopic(parent, grouping, definition, spContext);
			}

			// A grouping topic that is reused or created is taken off the delete set, so a sync
			// keeps only groupings that still have content.
			if (topicsToDelete.Contains(aTopic.Guid))
			{
				topicsToDelete.Remove(aTopic.Guid);
			}
			return aTopic;
		}
		
		static Topic getSPContainerTopic(Topic startingParent, Grouping grouping, Item groupableObject, 
			SharePointContext spContext, System.Collections.Hashtable topicsToDelete)
		{
			Topic currentTopic = startingParent;
			if (grouping.GroupType == Grouping.GroupingType.SiteTree)
			{
				// SiteIDTree is a tab-delimited chain of site IDs; each ID nests one level below
				// the previous, e.g. "A\tB" gives parent/A/B. Empty entries are skipped.
				string[] sitesToHandleInTree = spContext.SiteIDTree.Split(TreeDelim, StringSplitOptions.RemoveEmptyEntries);
				currentTopic = startingParent;
				foreach (string currSiteID in sitesToHandleInTree)
				{
					// note: grouping type will be added in the overloaded getGroupingTopic
					currentTopic = getGroupingTopic(currentTopic, grouping, currSiteID.Trim(), spContext, 
						topicsToDelete);
				}
			}
			else
			{
				string groupingValue = "";
				// Any other type leaves the value empty, giving a definition ending in "=".
				switch (grouping.GroupType)
				{
					case Grouping.GroupingType.Server:
						groupingValue = spContext.Server;
						break;
					case Grouping.GroupingType.Site:
						groupingValue = spContext.SiteURL;
						break;
					case Grouping.GroupingType.List:
						groupingValue = spContext.ListID;
						break;
				}

				currentTopic = getGroupingTopic(startingParent, grouping, groupingValue, spContext, topicsToDelete);
			}
			return currentTopic;
		}
		
		static Topic createGroupingTopic(Topic parentTopic, Grouping grouping, string definition, 
			SharePointContext spContext)
		{
			string mapPath = getGroupingMapPartPath(grouping);
			// New subtopics must not be added under a flowchart topic, so that is handled before
			// Add.
			MMUtils.EnsureNotFlowchart(parentTopic);
			Topic newGroupingTopic = parentTopic.AllSubTopics.Add(mapPath);
			setGroupingTopicProperties(newGroupingTopic, grouping, definition, spContext);
			return newGroupingTopic;
		}
		
		static bool isSPContainerGrouping(Grouping grouping)
		{
			return grouping.GroupType == Grouping.GroupingType.Server || grouping.GroupType == Grouping.GroupingType.Site ||
				grouping.GroupType == Grouping.GroupingType.SiteTree || grouping.GroupType == Grouping.GroupingType.List;
		}
		static string getGroupingMapPartPath(Grouping grouping)
		{
			// Always returns an empty string, so grouping topics are added with an empty map path.
			return "";
		}
		static void setGroupingTopicProperties(Topic newGroupingTopic, Grouping grouping, string definition, 
			SharePointContext spContext)
		{
            // The type and definition attributes written here are what GetGroupingType and
            // FindTopic read on later syncs.
            TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(newGroupingTopic, MMTopic.TopicAttrs.GroupingType, grouping.GroupType.ToString());
			TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(newGroupingTopic, MMTopic.TopicAttrs.GroupingDefinition, definition);

			// DisplayName is used as the title template; a null DisplayName makes the Contains
			// calls below throw.
			string topicText = grouping.DisplayName;
			string groupingValue = getDefinitionValue(definition);

			if(isSPContainerGrouping(grouping)){
				switch (grouping.GroupType)
				{
					case Grouping.GroupingType.Server:
						if(topicText.Contains(Grouping.MacroName))
							topicText = topicText.Replace(Grouping.MacroName, spContext.Server);
						break;
					case Grouping.GroupingType.Site:
					case Grouping.GroupingType.SiteTree:
						string siteName = spContext.SiteName;
						string siteURL = spContext.SiteURL;
						string siteID = spContext.SiteID;

						// if the context site infos has a match for the site, then we probably did some special
						// hard-coded stuff inside of Site Container Query, so append our information to 
						// the attribute's value and set this container's settings. Otherwise, we fall back to
						// default behavior.
						SPPartialSiteInfo currentInfo = null;
						// SiteInfos is keyed by site ID, the value part of the definition; when it
						// holds an entry, those values replace the context's own site details.
						if(spContext.SiteInfos != null && spContext.SiteInfos.ContainsKey(groupingValue)){
							currentInfo = (SPPartialSiteInfo) spContext.SiteInfos[groupingValue];
							siteName = currentInfo.SiteName;
							siteURL = currentInfo.SiteURL;
							siteID = currentInfo.SiteID;
						}

						if (topicText.Contains(Grouping.MacroName))
							topicText = topicText.Replace(Grouping.MacroName, siteName);
						if(topicText.Contains(Grouping.MacroURL))
							topicText = topicText.Replace(Grouping.MacroURL, siteURL);
						if(topicText.Contains(Grouping.MacroID))
							topicText = topicText.Replace(Grouping.MacroID, siteID);
						TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(newGroupingTopic, MMTopic.TopicAttrs.SiteID, siteID);
						TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(newGroupingTopic, MMTopic.TopicAttrs.SiteURL, siteURL);
						break;
					case Grouping.GroupingType.List:
						if(topicText.Contains(Grouping.MacroName))
							topicText = topicText.Replace(Grouping.MacroName, spContext.ListName);
						if(topicText.Contains(Grouping.MacroURL))
							topicText = topicText.Replace(Grouping.MacroURL, spContext.ListURL);
						if(topicText.Contains(Grouping.MacroID))
							topicText = topicText.Replace(Grouping.MacroID, spContext.ListID);
						TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(newGroupingTopic, MMTopic.TopicAttrs.ListID, spContext.ListID);
						TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(newGroupingTopic, MMTopic.TopicAttrs.ListURL, spContext.ListURL);
						TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(newGroupingTopic, MMTopic.TopicAttrs.ListType, spContext.ListType.ToString());
                        TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(newGroupingTopic, MMTopic.TopicAttrs.SiteURL, spContext.SiteURL);
                        TelmeTro.MMHelpers.MMTopic.SetTopicAttrVal(newGroupingTopic, MMTopic.TopicAttrs.SiteID, spContext.SiteID);
						break;
				}
			}
			else
			{
				if (topicText.Contains(Grouping.MacroValue))
					topicText = topicText.Replace(Grouping.MacroValue, groupingValue);
			}
			newGroupingTopic.Title.Text = topicText;
		}
		/// <summary>
		/// Builds "attribute=value", e.g. Server grouping on "srv1" gives "ServerID=srv1"; for None
		/// it is just the criteria.
		/// </summary>
		static string getGroupingDefinition(Grouping grouping, string value)
		{
			string definition = "";
			if (grouping.GroupType == Grouping.GroupingType.Server)
			{
				definition = MMTopic.TopicAttrs.ServerID.ToString() + __equalsOperator + value;	// value == server name
			}
			else if (grouping.GroupType == Grouping.GroupingType.Site || grouping.GroupType == Grouping.GroupingType.SiteTree)
			{
				definition = MMTopic.TopicAttrs.SiteID.ToString() + __equalsOperator + value;		// value == site ID (wss_contentdb.ID value)
			}
			else if (grouping.GroupType == Grouping.GroupingType.List)
			{
				definition = MMTopic.TopicAttrs.ListID.ToString() + __equalsOperator + value;		// value == list ID (System.Guid.ToString())
			}
			else if (grouping.GroupType == Grouping.GroupingType.Filter)
			{
				definition = grouping.Criteria + __equalsOperator + value;
			}
			else if (grouping.GroupType == Grouping.GroupingType.PropertyValue)
			{
				definition = grouping.Criteria + __equalsOperator + value;
			}
			else
			{
				definition = grouping.Criteria;
			}
			return definition;
		}

		static string getDefinitionValue(string definition)
		{
			string val = definition;
			if (definition.Contains(__equalsOperator))
			{
				// Splits on every "=", so a value that itself holds "=" keeps only the text before
				// its first "=", e.g. "Col=a=b" gives "a".
				string[] valSplit = definition.Split(__equalsOperator.ToCharArray());
				val = valSplit[1];
			}
			return val;
		}
		#endregion

		#region Built-in Grouping Sets
		static SortedList<string, GroupingSet> _groupingSets = new SortedList<string, GroupingSet>();
		/// <summary>
		/// Comparer used by FindTopic to match topics against grouping definitions.
		/// </summary>
		static MMUtils.GroupingDefinitionComparer _topicComparer = new MMUtils.GroupingDefinitionComparer();
		public static readonly char[] TreeDelim = "\t".ToCharArray();
		static readonly string __equalsOperator = "=";
		#endregion
	}
	#endregion

	#region GroupingSet
	/// <summary>
	/// Represents a set of groupings to apply to a set of objects that are staggered in to the
	/// topic structure for a container.
	/// </summary>
	[Serializable()]
	public class GroupingSet
	{
		#region Storage
		private System.Collections.Generic.List<Grouping> _groupings = new System.Collections.Generic.List<Grouping>();
		#endregion

		#region Methods and Properties
		/// <value>A collection of Groupings - subordinates to the parent GroupingSet.</value>
		public System.Collections.Generic.List<Grouping> Groupings
		{
			get { return _groupings; }
			set { _groupings = value; }
		}
		/// <value>How many groupings defined for this GroupingSet.</value>
		public int Count
		{
			get { return _groupings.Count; }
		}
		/// <summary>
		/// Adds a grouping definition to the GroupingSet.
		/// </summary>
		public void Add(Grouping grouping)
		{
			_groupings.Add(grouping);
		}
		#endregion

		/// <summary>
		/// Saves this object instance to disk via serialization.
		/// </summary>
		public void Save(string path, bool overwrite)
		{
			System.IO.Stream fstream = null;
			try
			{
				// Any existing file is deleted first because FileMode.CreateNew throws if the file
				// exists.
				System.IO.DirectoryInfo dInfo = System.IO.Directory.GetParent(path);
				if (!dInfo.Exists)
				{
					System.IO.Directory.CreateDirectory(dInfo.FullName);
				}
				if (System.IO.File.Exists(path))
				{
					System.IO.File.Delete(path);
				}
				System.Xml.Serialization.XmlSerializer outStream = new System.Xml.Serialization.XmlSerializer(this.GetType());
				fstream = new System.IO.FileStream(path, System.IO.FileMode.CreateNew);
				outStream.Serialize(fstream, this);
			}
			catch (Exception ex)
			{
				ErrorHandling.HandleException(ex, "Error trying to save the Grouping information.", false );
			}
			finally
			{
				if (fstream != null)
					fstream.Close();
			}
		}
		public static GroupingSet Load(string groupingDefinitionFilePath)
		{
			GroupingSet aGroupingSet = new GroupingSet();
			// A missing file gives an empty set, while a file that fails to read gives null, so
			// callers must handle both.
			if (System.IO.File.Exists(groupingDefinitionFilePath))
			{
				System.IO.Stream fstream = null;
				try
				{
					System.Xml.Serialization.XmlSerializer inStream = new System.Xml.Serialization.XmlSerializer(aGroupingSet.GetType());
					fstream = new System.IO.FileStream(groupingDefinitionFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read);
					aGroupingSet = (GroupingSet)inStream.Deserialize(fstream);
				}
				catch (Exception ex)
				{
					ErrorHandling.HandleException(ex, Utils.StringFormat(
                        Res.ErrMsg_LoadingGroupingInfo, ex.Message), true);
					aGroupingSet = null;
				}
				finally
				{
					if(fstream != null)
						fstream.Close();
				}
			}
			return aGroupingSet;
		}
	}
	#endregion
}
