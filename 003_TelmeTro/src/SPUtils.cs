using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DraraVan.Columns;
using DraraVan.Connectors;
using DraraVan.Data;
using DraraVan.Utilities;
using TelmeTro.Commands;
using TelmeTro.Data;
using TelmeTro.SiteConnections;

namespace TelmeTro
{
    /// <summary>
    /// SharePoint helpers of the add-in: its column names, data types, comparisons and dynamic
    /// date ranges for filters, the DraraVan sites it talks to, and the paths and identities of
    /// lists and items.
    /// </summary>
    public partial class SPUtils
    {
        /// <summary>
        /// The SharePoint columns the filters are built on; the names are the columns' internal
        /// names.
        /// </summary>
        public enum SPColumnName
        {
            Unknown,
            Title,
            Description,
            Body,
            AssignedTo,
            Author,
            Status,
            Priority,
            Category,
            DueDate,
            EventDate,
            EndDate,
            PercentComplete
        }

        public enum GeneralDataType
        {
            Unknown,
            Text,
            Numeric,
            Date,
            Boolean,
            Calculated
        }

        /// <summary>
        /// Date ranges relative to today; a filter stores the name as the predicate's value.
        /// </summary>
        public enum DynamicDateRange
        {
            None,
            Yesterday,
            Today,
            Tomorrow,
            LastWeek,
            Week,
            NextWeek,
            LastMonth,
            Month,
            NextMonth
        }

        public enum SPItemUriType
        {
            ViewUri,
            EditUri
        }

        public enum SPloginType
        {
            WindowsAuthentication,
            SharePointForms
        }

        #region Sites and lists

        /// <summary>
        /// A DraraVan site for the address; with no reporter, the add-in's log reporter reports
        /// its activity.
        /// </summary>
        public static Site GetGALVOMEXSite(IActivityReporter reporter, string siteUrl)
        {
            if (reporter == null)
                reporter = ErrorsAndReporting.GALVOMEXLogReporter.SubReporter;
            return new Site(reporter, new Uri(siteUrl));
        }

        public static Site GetGALVOMEXSite(IActivityReporter reporter, SPSiteConnection siteConnection)
        {
            Site site = GetGALVOMEXSite(reporter, siteConnection.SiteUrl);
            if (siteConnection.LoginType == SPloginType.SharePointForms)
                site.LoginType = BaseConnector.LoginTypes.SharePointForms;
            return site;
        }

        /// <summary>
        /// The site's address, ending with a slash.
        /// </summary>
        public static string GetSiteUriString(Site site)
        {
            if (site == null || site.Uri == null)
                return "";
            string url = site.Uri.ToString();
            if (!url.EndsWith("/"))
                url += "/";
            return url;
        }

        public static string GetServerDisplayName(BaseConnector connector)
        {
            return connector.Uri.Host;
        }

        public static List GetListByID(Site site, string listID)
        {
            foreach (List list in site.Lists)
            {
                if (list.ID == listID)
                    return list;
            }
            return null;
        }

        /// <summary>The list's type; Unknown while the list is not known yet (an item retriever that finds it later).</summary>
        public static List.ListTypes GetListType(List list)
        {
            return list == null ? List.ListTypes.Unknown : list.ListType;
        }

        public static string GetListTypeDisplay(List.ListTypes listType)
        {
            switch (listType)
            {
                case List.ListTypes.Announcements: return Res.Wiz_SelectListType_Announcements;
                case List.ListTypes.Calendar: return Res.Wiz_SelectListType_Calendar;
                case List.ListTypes.Documents: return Res.Wiz_SelectListType_Docs;
                case List.ListTypes.Images: return Res.Wiz_SelectListType_Images;
                case List.ListTypes.Issues: return Res.Wiz_SelectListType_Issues;
                case List.ListTypes.Hyperlinks: return Res.Wiz_SelectListType_Links;
                case List.ListTypes.Tasks: return Res.Wiz_SelectListType_Tasks;
                default: return listType.ToString();
            }
        }

        /// <summary>
        /// The search content type of a list type; a type with no content type of its own gives
        /// Unknown.
        /// </summary>
        public static Query.ContentTypes ListTypeToQueryContentType(List.ListTypes listType)
        {
            string name = "";
            switch (listType)
            {
                case List.ListTypes.Tasks: name = Query.cContentTypeTask; break;
                case List.ListTypes.Issues: name = Query.cContentTypeIssue; break;
                case List.ListTypes.Calendar: name = Query.cContentTypeEvent; break;
                case List.ListTypes.Documents: name = Query.cContentTypeDocument; break;
                case List.ListTypes.Announcements: name = Query.cContentTypeAnnouncement; break;
                case List.ListTypes.Discussions: name = Query.cContentTypeDiscussion; break;
                case List.ListTypes.Hyperlinks: name = Query.cContentTypeHyperlink; break;
                case List.ListTypes.Images: name = Query.cContentTypeImage; break;
            }
            return Query.GetContentType(name);
        }

        /// <summary>
        /// The IDs of the sites from the root site down to the connector's site, joined by the
        /// delimiter; each site is added to siteInfos under its ID.
        /// </summary>
        public static string BuildSiteIDTreePath(BaseConnector connector, char[] delimiter, SortedList<string, SPPartialSiteInfo> siteInfos)
        {
            List<string> ids = new List<string>();
            for (BaseConnector c = connector; c != null; c = c.Container)
            {
                Site site = c as Site;
                if (site == null)
                    continue;
                ids.Insert(0, site.ID);
                if (siteInfos != null && !siteInfos.ContainsKey(site.ID))
                    siteInfos.Add(site.ID, new SPPartialSiteInfo(site.ID, site.DisplayName, GetSiteUriString(site)));
            }
            return string.Join(new string(delimiter), ids.ToArray());
        }

        /// <summary>
        /// The list's site address and the list's name, as the path a topic's marker names.
        /// </summary>
        public static string CreateSharePointPath(List list)
        {
            return GetSiteUriString(list.Container as Site) + list.DisplayName;
        }

        public static string CreateQualifiedServerID(string listID, Item item)
        {
            return listID + item.ID; // SPItemUpdater reads the item ID after the list ID's closing brace
        }

        /// <summary>
        /// The folder below the user's application data where a list's picture thumbnails are
        /// kept, one folder a server.
        /// </summary>
        public static string GetThumbnailDir(List list)
        {
            return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                Utils.GetAppName()), Path.Combine("Thumbnails", GetServerDisplayName(list)));
        }

        public static string GetGALVOMEXErrorMessage(BaseConnector connector)
        {
            if (connector == null)
                return "";
            return connector.Message;
        }

        #endregion

        #region Items

        public static string GetIdentityUri(Item item)
        {
            return item.Uri == null ? "" : item.FileUri.ToString();
        }

        public static string GetItemURL(Item item, SPItemUriType uriType)
        {
            Uri uri = (uriType == SPItemUriType.EditUri) ? item.EditUri : item.DisplayUri;
            return uri == null ? "" : uri.ToString();
        }

        /// <summary>
        /// Documents and pictures open the file itself; other items their view or edit form.
        /// </summary>
        public static string GetItemURL(List.ListTypes listType, Item item, bool isEdit)
        {
            if ((listType == List.ListTypes.Documents || listType == List.ListTypes.Images) && item.Uri != null)
                return item.FileUri.ToString();
            return GetItemURL(item, isEdit ? SPItemUriType.EditUri : SPItemUriType.ViewUri);
        }

        /// <summary>
        /// Links show their description, other items their title, or failing that their name.
        /// </summary>
        public static string GetItemTitle(Item item, List.ListTypes listType)
        {
            string title = null;
            if (listType == List.ListTypes.Hyperlinks)
            {
                string url = item.GetAttributeValue("URL");
                if (url != null && url.IndexOf(", ") >= 0)
                    title = url.Substring(url.IndexOf(", ") + 2);
            }
            if (Utils.IsBlank(title))
                title = item.GetAttributeValue("Title");
            if (Utils.IsBlank(title))
                title = item.DisplayName;
            return title ?? "";
        }

        /// <summary>
        /// Lookup, person and calculated values come as "ID;#value" (several joined by ";#");
        /// this gives the values. With keepDelimiters several values stay joined by "; ".
        /// </summary>
        public static string StripSPID(string spValue, bool keepDelimiters)
        {
            if (spValue == null || spValue.IndexOf(";#") < 0)
                return spValue;
            string[] parts = spValue.Split(new string[] { ";#" }, StringSplitOptions.None);
            List<string> values = new List<string>();
            for (int i = 1; i < parts.Length; i += 2)
            {
                if (!Utils.IsBlank(parts[i]))
                    values.Add(parts[i]);
            }
            if (parts.Length == 2 && values.Count == 0)
                return "";
            return string.Join(keepDelimiters ? "; " : ", ", values.ToArray());
        }

        public static bool IsSPDateNull(string spDateValue)
        {
            return Utils.IsBlank(spDateValue);
        }

        public static List<string> GetColumnChoices(SortedList<string, BaseColumn> schema, string columnName)
        {
            BaseColumn column;
            if (schema == null || !schema.TryGetValue(columnName, out column) || !(column is Choice))
                return null;
            return (column as Choice).Choices;
        }

        public static bool IsSPLookupProperty(FieldSwitch fieldSwitch, SortedList<string, BaseColumn> schema)
        {
            return getSchemaColumn(fieldSwitch, schema) is Lookup;
        }

        public static bool IsSPNumberProperty(FieldSwitch fieldSwitch, SortedList<string, BaseColumn> schema)
        {
            return getSchemaColumn(fieldSwitch, schema) is NumberBase;
        }

        public static bool IsSPCalculatedProperty(FieldSwitch fieldSwitch, SortedList<string, BaseColumn> schema)
        {
            BaseColumn column = getSchemaColumn(fieldSwitch, schema);
            return column != null && column.Type == "Calculated";
        }

        private static BaseColumn getSchemaColumn(FieldSwitch fieldSwitch, SortedList<string, BaseColumn> schema)
        {
            BaseColumn column = null;
            if (schema != null && fieldSwitch != null)
                schema.TryGetValue(fieldSwitch.SPName, out column);
            return column;
        }

        #endregion

        #region Columns and data types

        /// <summary>
        /// A column object for one of the filter columns, typed as SharePoint types it.
        /// </summary>
        public static BaseColumn GetBaseColumn(SPColumnName columnName)
        {
            string type;
            switch (columnName)
            {
                case SPColumnName.Unknown: return null;
                case SPColumnName.AssignedTo:
                case SPColumnName.Author: type = "User"; break;
                case SPColumnName.Status:
                case SPColumnName.Priority:
                case SPColumnName.Category: type = "Choice"; break;
                case SPColumnName.DueDate:
                case SPColumnName.EventDate:
                case SPColumnName.EndDate: type = "DateTime"; break;
                case SPColumnName.PercentComplete: type = "Number"; break;
                case SPColumnName.Description:
                case SPColumnName.Body: type = "Note"; break;
                default: type = "Text"; break;
            }
            return new BaseColumn(columnName.ToString(), type);
        }

        /// <summary>
        /// The column of the schema with this display name (or, failing that, internal name).
        /// </summary>
        public static BaseColumn GetColumn(Dictionary<string, BaseColumn> schema, string displayName)
        {
            if (schema == null)
                return null;
            foreach (BaseColumn column in schema.Values)
            {
                if (string.Equals(column.DisplayName, displayName, StringComparison.OrdinalIgnoreCase))
                    return column;
            }
            BaseColumn byName;
            return schema.TryGetValue(displayName, out byName) ? byName : null;
        }

        public static GeneralDataType GetDataType(BaseColumn column)
        {
            if (column == null)
                return GeneralDataType.Unknown;
            if (column is DateAndTime || column.Type == "DateTime")
                return GeneralDataType.Date;
            if (column is NumberBase || column.Type == "Number" || column.Type == "Integer" || column.Type == "Counter" || column.Type == "Currency")
                return GeneralDataType.Numeric;
            if (column is YesNo || column.Type == "Boolean")
                return GeneralDataType.Boolean;
            if (column.Type == "Calculated")
                return GeneralDataType.Calculated;
            return GeneralDataType.Text;
        }

        #endregion

        #region Comparisons

        private static readonly Predicate.Comparisons[] _comparisonOrder =
        {
            Predicate.Comparisons.Equals, Predicate.Comparisons.NotEquals,
            Predicate.Comparisons.LessThan, Predicate.Comparisons.LessThanOrEqual,
            Predicate.Comparisons.GreaterThan, Predicate.Comparisons.GreaterThanOrEqual,
            Predicate.Comparisons.Like, Predicate.Comparisons.BeginsWith,
            Predicate.Comparisons.IsNull, Predicate.Comparisons.IsNotNull
        };

        public static List<Predicate.Comparisons> GetComparisons(GeneralDataType dataType)
        {
            List<Predicate.Comparisons> comparisons = new List<Predicate.Comparisons>();
            switch (dataType)
            {
                case GeneralDataType.Text:
                    comparisons.AddRange(new Predicate.Comparisons[] { Predicate.Comparisons.Equals, Predicate.Comparisons.NotEquals,
                        Predicate.Comparisons.Like, Predicate.Comparisons.BeginsWith });
                    break;
                case GeneralDataType.Numeric:
                case GeneralDataType.Date:
                case GeneralDataType.Calculated:
                    comparisons.AddRange(new Predicate.Comparisons[] { Predicate.Comparisons.Equals, Predicate.Comparisons.NotEquals,
                        Predicate.Comparisons.LessThan, Predicate.Comparisons.LessThanOrEqual,
                        Predicate.Comparisons.GreaterThan, Predicate.Comparisons.GreaterThanOrEqual });
                    break;
                case GeneralDataType.Boolean:
                    comparisons.Add(Predicate.Comparisons.Equals);
                    break;
            }
            return comparisons;
        }

        public static Predicate.Comparisons GetDefaultComparison(GeneralDataType dataType)
        {
            return dataType == GeneralDataType.Unknown ? Predicate.Comparisons.Unknown : Predicate.Comparisons.Equals;
        }

        /// <summary>
        /// Dates read "is on", "is before" and so on; other types "equals", "is less than"...
        /// </summary>
        public static string ComparisonToText(GeneralDataType dataType, Predicate.Comparisons comparison)
        {
            bool isDate = dataType == GeneralDataType.Date;
            switch (comparison)
            {
                case Predicate.Comparisons.Equals: return isDate ? "is on" : "equals";
                case Predicate.Comparisons.NotEquals: return isDate ? "is not on" : "does not equal";
                case Predicate.Comparisons.LessThan: return isDate ? "is before" : "is less than";
                case Predicate.Comparisons.LessThanOrEqual: return isDate ? "is on or before" : "is less than or equal to";
                case Predicate.Comparisons.GreaterThan: return isDate ? "is after" : "is greater than";
                case Predicate.Comparisons.GreaterThanOrEqual: return isDate ? "is on or after" : "is greater than or equal to";
                case Predicate.Comparisons.Like: return "contains";
                case Predicate.Comparisons.BeginsWith: return "begins with";
                case Predicate.Comparisons.IsNull: return "is empty";
                case Predicate.Comparisons.IsNotNull: return "is not empty";
                default: return "";
            }
        }

        public static Predicate.Comparisons TextToComparison(string text)
        {
            foreach (GeneralDataType dataType in new GeneralDataType[] { GeneralDataType.Text, GeneralDataType.Date })
            {
                foreach (Predicate.Comparisons comparison in _comparisonOrder)
                {
                    if (ComparisonToText(dataType, comparison) == text)
                        return comparison;
                }
            }
            return Predicate.Comparisons.Unknown;
        }

        #endregion

        #region Query building

        /// <summary>
        /// The first predicate of a query begins it; later ones are joined with And.
        /// </summary>
        public static void AddPredicate(Query query, Predicate predicate)
        {
            // A date range is stored under its name; SharePoint names the current week and month ThisWeek and ThisMonth.
            if (predicate.Value == DynamicDateRange.Week.ToString() || predicate.Value == DynamicDateRange.Month.ToString())
                predicate.Value = "This" + predicate.Value;
            Query.Conjunctions conjunction = query.Predicates.Count == 0 ? Query.Conjunctions.Begin : Query.Conjunctions.And;
            query.AddPredicate(conjunction, predicate);
        }

        /// <summary>
        /// A keyword search in a text column.
        /// </summary>
        public static void AddTextPredicate(Query query, BaseColumn column, string text)
        {
            if (column == null || Utils.IsBlank(text))
                return;
            AddPredicate(query, new Predicate(column, Predicate.Comparisons.Like, text));
        }

        /// <summary>
        /// The keywords of a query's keyword text that are excluded (written "-word" or
        /// -"some words") or, unless excluded, the others; each in double quotes, separated by a
        /// space.
        /// </summary>
        public static string GetKeywordSet(string keywords, bool excluded)
        {
            List<string> set = new List<string>();
            foreach (Match m in Regex.Matches(keywords ?? "", "(-?)(?:\"([^\"]*)\"|([^\\s\"]+))"))
            {
                string k = (m.Groups[2].Success ? m.Groups[2].Value : m.Groups[3].Value).Trim();
                if (!Utils.IsBlank(k) && (m.Groups[1].Value == "-") == excluded)
                    set.Add("\"" + k + "\"");
            }
            return string.Join(" ", set.ToArray());
        }

        /// <summary>
        /// A keyword can't be blank or hold a double quote; unless silent, the user is told.
        /// </summary>
        public static bool IsValidKeyword(string keyword, bool silent)
        {
            bool valid = !Utils.IsBlank(keyword) && keyword.IndexOf('"') < 0 && keyword.Length <= Utils.MaxFilterKeywordFieldLength;
            if (!valid && !silent)
                UIMessaging.ShowErrorMsg(Utils.StringFormat(Res.ErrMsg_InvalidKeyword, keyword));
            return valid;
        }

        /// <summary>
        /// A text summary of the filter: each predicate as "column comparison value" and its
        /// keywords; empty when the query holds neither.
        /// </summary>
        public static string GetFilterSummary(Query query, bool isSearch)
        {
            SummaryTextBuilder builder = new SummaryTextBuilder();
            if (query == null || (query.Predicates.Count == 0 && Utils.IsBlank(query.Keywords)))
                return "";
            builder.addTextLine(Res.Wiz_DefineFilter_ShortTitle, 1);
            if (!Utils.IsBlank(query.Keywords))
                builder.addTextLine((isSearch ? "" : Res.Filter_Keyword_SearchText + " ") + query.Keywords.Trim(), 1, Utils.DefaultSummaryIndent);
            foreach (Predicate predicate in query.Predicates)
            {
                string name = predicate.BaseColumn != null && !Utils.IsBlank(predicate.BaseColumn.DisplayName) ? predicate.BaseColumn.DisplayName : predicate.Name;
                GeneralDataType dataType = predicate.IsDateTime ? GeneralDataType.Date : GeneralDataType.Text;
                string value = predicate.Value;
                if (IsDateRangeKeyWord(value))
                    value = GetRangeDisplay(SPValueToDateRange(value));
                builder.addTextLine(name + " " + ComparisonToText(dataType, predicate.Comparison) + " " + value, 1, Utils.DefaultSummaryIndent);
            }
            return builder.ToString();
        }

        #endregion

        #region People

        public static string GetMeDisplay(SPColumnName columnName)
        {
            return Res.FilterValue_Me;
        }

        public static string GetAnyoneDisplay(SPColumnName columnName)
        {
            return Res.FilterValue_Anyone;
        }

        #endregion

                #region Writing items

        /// <summary>
        /// The Priority choice for a topic's priority (1 is the first choice, 2 the second...);
        /// no priority gives an empty value, and one past the choices the last choice. A list with
        /// no priority choices is reported and gives an empty value.
        /// </summary>
        public static string GetPriorityValue(SortedList<string, BaseColumn> schema, int priorityRating, SharePointContext spContext, HandleErrorCallback handleError, bool isUpdate)
        {
            if (priorityRating <= 0)
                return "";
            List<string> choices = GetColumnChoices(schema, TaskData.cPriority);
            if (choices == null || choices.Count == 0)
            {
                handleError(isUpdate ? CommandErrors.SPOperation.UpdateItem : CommandErrors.SPOperation.CreateItem,
                    CommandErrors.ErrorCode.Unknown, "The list has no priority choices.", spContext, null, false, false, false);
                return "";
            }
            return choices[Math.Min(priorityRating, choices.Count) - 1];
        }

        /// <summary>
        /// Writes a topic's values (as MMTopic.GetBidirectionalPropertyValues reads them) into the
        /// task: title, description (when shouldUpdateBody), priority, the dates the topic has, percent complete and
        /// the people assigned, matched by name among the site's members (the names matched are
        /// added to matchedResourceNames). Returns true when the task is new or a value changed.
        /// </summary>
        public static bool AssignTaskData(Site site, List list, TaskData task, SortedList<string, object> values, SortedList<string, BaseColumn> schema,
            SharePointContext spContext, HandleErrorCallback handleError, bool isUpdate, bool shouldUpdateBody,
            List<string> matchedResourceNames, List<string> matchedCategoryNames)
        {
            object value;
            if (values.TryGetValue(BaseData.cTitle, out value) && value != null)
                task.DisplayName = value.ToString();
            if (shouldUpdateBody && values.TryGetValue(BaseData.cDescription, out value))
                task.Description = value == null ? "" : value.ToString();
            if (values.TryGetValue(TaskData.cPriority, out value))
                task.Priority = GetPriorityValue(schema, Convert.ToInt32(value), spContext, handleError, isUpdate);
            if (values.TryGetValue(TaskData.cStartDate, out value) && value is DateTime && (DateTime)value != DateTime.MinValue)
                task.StartDateTime = (DateTime)value;
            if (values.TryGetValue(TaskData.cDueDate, out value) && value is DateTime && (DateTime)value != DateTime.MinValue)
                task.FinishDateTime = (DateTime)value;
            if (values.TryGetValue(TaskData.cPercentComplete, out value) && value != null)
                task.PercentComplete = Math.Max(0.0, Convert.ToDouble(value)) / 100; // the map's 0-100, SharePoint's fraction
            if (values.TryGetValue(TaskData.cAssignedTo, out value))
                task.AssignedTo = getAssignedMembers(site, value as string, matchedResourceNames);

            return !isUpdate || task.DisplayNameModified || task.DescriptionModified || task.PriorityModified ||
                task.StartDateTimeModified || task.FinishDateTimeModified || task.PercentCompleteModified || task.AssignedToModified;
        }

        /// <summary>
        /// The site members named in a ';' or ',' separated list, as "ID;#Name" values joined by
        /// ";#"; names no member has are left out.
        /// </summary>
        private static string getAssignedMembers(Site site, string names, List<string> matchedNames)
        {
            List<string> assigned = new List<string>();
            if (Utils.IsBlank(names))
                return "";
            foreach (string name in names.Split(names.IndexOf(';') > -1 ? ';' : ','))
            {
                string shortName = name.Trim().ToLowerInvariant();
                foreach (Member member in site.Members)
                {
                    if (shortName.Length > 0 && member.DisplayName.ToLowerInvariant() == shortName)
                    {
                        assigned.Add(member.ID + ";#" + member.DisplayName);
                        matchedNames.Add(member.DisplayName);
                        break;
                    }
                }
            }
            return string.Join(";#", assigned.ToArray());
        }

        #endregion

        #region Dynamic date ranges

        public static string GetRangeDisplay(DynamicDateRange range)
        {
            switch (range)
            {
                case DynamicDateRange.None: return Res.FilterValue_AnyTime;
                case DynamicDateRange.LastWeek: return "Last week";
                case DynamicDateRange.Week: return "This week";
                case DynamicDateRange.NextWeek: return "Next week";
                case DynamicDateRange.LastMonth: return "Last month";
                case DynamicDateRange.Month: return "This month";
                case DynamicDateRange.NextMonth: return "Next month";
                default: return range.ToString();
            }
        }

        /// <summary>
        /// The range a display text stands for; any other text gives None.
        /// </summary>
        public static DynamicDateRange GetRangeValue(string display)
        {
            foreach (DynamicDateRange range in Enum.GetValues(typeof(DynamicDateRange)))
            {
                if (GetRangeDisplay(range) == display)
                    return range;
            }
            return DynamicDateRange.None;
        }

        /// <summary>
        /// The range a predicate value stands for: its name, or SharePoint's word for it
        /// ("ThisWeek", "ThisMonth"); any other value gives None.
        /// </summary>
        public static DynamicDateRange SPValueToDateRange(string spValue)
        {
            if (spValue == Predicate.cThisWeek)
                return DynamicDateRange.Week;
            if (spValue == Predicate.cThisMonth)
                return DynamicDateRange.Month;
            if (!Utils.IsBlank(spValue) && Enum.IsDefined(typeof(DynamicDateRange), spValue))
                return (DynamicDateRange)Enum.Parse(typeof(DynamicDateRange), spValue);
            return DynamicDateRange.None;
        }

        public static bool IsDateRangeKeyWord(string value)
        {
            return SPValueToDateRange(value) != DynamicDateRange.None;
        }

        public static bool ContainsDynamicRange(List<Predicate> predicates)
        {
            foreach (Predicate predicate in predicates)
            {
                if (IsDateRangeKeyWord(predicate.Value))
                    return true;
            }
            return false;
        }

        #endregion
    }
}
