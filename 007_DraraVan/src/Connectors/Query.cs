/*
 * Builds a list or search query from conditions, content-type filters, keywords and sort columns,
 * and renders it as CAML, as its own XML for storage, or as a search QueryPacket holding either
 * keyword text or a full-text SQL string. Conditions are kept as an ordered list in which each
 * entry's conjunction says how it joins the entries before it. AddPredicate and the constructors
 * fill that list, and ReplaceEmails, IncludeNullValue and the renderers rewrite it. Every renderer
 * except ToXml first calls ReplaceTemporals, and ToSQLSearchString may also add a Filename
 * condition, so rendering changes the stored conditions. ToXml and the XmlNode constructor
 * round-trip language, site scope, row limit, keywords, filters and conditions, but not sort
 * columns or the SPQuery-style settings.
 */
using System;
using System.IO;
using System.Xml;
using System.Collections.Generic;
using System.Text;

using DraraVan.Columns;
using DraraVan.Utilities;

namespace DraraVan.Connectors
{
    public class Query
    {
        #region Constants 
        // XML structure
        private const string cQuery = "Query";
        private const string cLanguage = "Language";
        private const string cSearchSiteOnly = "SearchSiteOnly";
        private const string cRowLimit = "RowLimit";
        private const string cKeywords = "Keywords";
        private const string cContentTypeFilters = "ContentTypeFilters";
        private const string cContentTypeFilter = "ContentTypeFilter";
        private const string cConditions = "Conditions";
        /// <summary>
        /// handleTitlePredicate looks for a condition on this column name and adds one when only a
        /// Title condition exists.
        /// </summary>
        private const string cFilename = "Filename"; // for aggregation

        /// <summary>
        /// How a condition joins the conditions before it. AddPredicate forces Begin on the first
        /// condition it stores, ToInnerCaml gives NestedOr its own grouping and treats every other
        /// value as a plain join, and buildSQLString emits a keyword only for And and Or.
        /// </summary>
        public enum Conjunctions
        {
            Unknown,
            Begin,
            And,
            Or,
            NestedAnd,
            NestedOr,
            End
        };
        /// <summary>
        /// The seven values that ExpandableContentType accepts are groups that
        /// GetExpandedContentTypes turns into base values. GetContentTypeString maps the base
        /// values to search ContentType names.
        /// </summary>
        public enum ContentTypes
        {
            Unknown,
            AllFolders,
            Folder,
            AllTasks,
            Task,
            ProjectTask,
            ProjectMilestone,
            AllIssues,
            Issue,
            ProjectIssue,
            AllEvents,
            Event,
            AllDocuments,
            Document,
            AllAnnouncements,
            Announcement,
            AllDiscussions,
            Discussion,
            Message,
            AllHyperlinks,
            Hyperlink,
            Image
        };

        // like the MeetingInstanceID enum of SPQuery 
        public enum MeetingInstanceIDs
        {
            /// <summary>
            /// These values are only held and exposed through MeetingInstanceID; no method in this
            /// class renders them.
            /// </summary>
            Unspecified = -3,
            AllWithSeries = -2,
            AllButSeries = -1,
            Series = 0
        }
        #endregion

        #region Fields, Properties, Initialization, Copy Operator 
        // values that can be serialized
        private string mLanguage = "en-US"; // looks like the language is optional for search queries
        /// <summary>
        /// AddContentTypeFilter keeps this list free of repeats, but the ContentTypeFilters getter
        /// returns this same list and build adds parsed entries without checking, so repeats can
        /// still get in.
        /// </summary>
        private List<ContentTypes> mContentTypeFilters = new List<ContentTypes>(); // filters
        private bool mSearchSiteOnly = false;
        /// <summary>
        /// Order matters to every renderer, because each Condition's conjunction joins it to what
        /// precedes it. ReplaceTemporals swaps in a new list, so a reference taken to this list
        /// earlier goes stale.
        /// </summary>
        private List<Condition> mConditions = new List<Condition>(); // where
        /// <summary>
        /// Starts empty rather than null. AddKeywords appends to it directly, with no separator
        /// added.
        /// </summary>
        private string mKeywords = "";
        /// <summary>
        /// Only each column's Name is rendered, as a FieldRef inside OrderBy in ToInnerCaml. ToXml
        /// does not save these columns.
        /// </summary>
        private List<BaseColumn> mOrderBys = new List<BaseColumn>();
        /// <summary>
        /// Stored and exposed only; no rendering method here reads it.
        /// </summary>
        private bool mIsRecursive = true;
        private int mRowLimit = 100; // SharePoint is limited to 100
        // extra values
        private string mInnerCamlCache = null;
        // SPQuery properties
        private bool mDateInUtc = true; // default mirrors SPQuery default
        /// <summary>
        /// Like the other SPQuery-style fields here, this is only stored and exposed; none of the
        /// renderers reads it.
        /// </summary>
        private string mFolder = ""; // query root folder (alt for SPQuery.Folder)
        private string mPaging = "";
        private bool mIncludeMandatoryColumns = true;
        private MeetingInstanceIDs mMeetingInstanceID = MeetingInstanceIDs.AllButSeries;
        private string mViewAttributes = "";
        /// <summary>
        /// These constants match the initial values of the fields above one for one, so changing an
        /// initializer means changing the matching constant too.
        /// </summary>
        public const bool cDateInUtcDefault = true;
        public const string cFolderDefault = "";
        public const string cPagingDefault = "";
        public const bool cIncludeMandatoryColumns = true;
        public const MeetingInstanceIDs cMeetingInstanceIDDefault = MeetingInstanceIDs.AllButSeries;
        public const string cViewAttributesDefault = "";

        // Public properties
        public string Language
        {
            get { return mLanguage; }
            set { mLanguage = value; }
        }
        public List<ContentTypes> ContentTypeFilters
        {
            get { return mContentTypeFilters; }
        }
        /// <summary>
        /// Built fresh on each read, in condition order, so adding to or removing from the returned
        /// list leaves the query unchanged. Conjunctions are not carried over.
        /// </summary>
        public List<Predicate> Predicates
        {
            get
            {
                List<Predicate> l_Predicates = new List<Predicate>();
                foreach (Condition cond in mConditions)
                {
                    l_Predicates.Add(cond.Predicate);
                }
                return l_Predicates;
            }
        }
        /// <summary>
        /// Read-only. Apart from build reading the Keywords element, only AddKeywords changes the
        /// value.
        /// </summary>
        public string Keywords{
            get { return mKeywords; }
        }
        /// <summary>
        /// Returns the live list, so callers can add sort columns to it directly.
        /// </summary>
        public List<BaseColumn> OrderBys
        {
            get { return mOrderBys; }
        }
        public bool IsRecursive
        {
            get { return mIsRecursive; }
            set { mIsRecursive = value; }
        }
        public bool SearchSiteOnly
        {
            get { return mSearchSiteOnly; }
            set { mSearchSiteOnly = value; }
        }
        /// <summary>
        /// Used as the Count of the search Range and written by ToXml; it is not rendered into
        /// CAML.
        /// </summary>
        public int RowLimit
        {
            get { return mRowLimit; }
            set { mRowLimit = value; }
        }
        // Public SPQuery properties
        public bool DateInUtc
        {
            get { return mDateInUtc; }
            set { mDateInUtc = value; }
        }
        public string Folder
        {
            get { return mFolder; }
            set { mFolder = value; }
        }
        public string Paging
        {
            get { return mPaging; }
            set { mPaging = value; }
        }
        public bool IncludeMandatoryColumns
        {
            get { return mIncludeMandatoryColumns; }
            set { mIncludeMandatoryColumns = value; }
        }
        public MeetingInstanceIDs MeetingInstanceID
        {
            get { return mMeetingInstanceID; }
            set { mMeetingInstanceID = value; }
        }
        public string ViewAttributes
        {
            get { return mViewAttributes; }
            set { mViewAttributes = value; }
        }
        /// <summary>
        /// Write-only. Once this is non-null, ToInnerCaml returns it verbatim instead of building
        /// OrderBy and Where, though ReplaceTemporals still runs first.
        /// </summary>
        public string InnerCamlCache
        {
            set { mInnerCamlCache = value; }
        }
        /// <summary>
        /// Stops at the first condition that Condition.EmailInPredicate flags, and is false for a
        /// query with no conditions.
        /// </summary>
        public bool EmailsInPredicates
        {
            get
            {
                foreach (Condition condition in mConditions)
                {
                    if (condition.EmailInPredicate)
                    {
                        return true;
                    }
                }
                return false;
            }
        }
        /// <summary>
        /// Collects the predicate value of each flagged condition in order, keeping duplicates.
        /// ReplaceEmails later swaps these same values using a mapping keyed by them.
        /// </summary>
        public List<string> PredicateEmails
        {
            get
            {
                List<string> emails = new List<string>();
                foreach (Condition condition in mConditions)
                {
                    if (condition.EmailInPredicate)
                    {
                        emails.Add(condition.Predicate.Value);
                    }
                }
                return emails;
            }
        }

        private bool _isSP2010 = false;

        /// <summary>
        /// Selects the SQL form in buildSQLString. When true it uses the Scope() header without the
        /// ContentType and Write columns and adds no ORDER BY tail. When false it uses the
        /// portal..scope() header and ends with ORDER BY RANK.
        /// </summary>
        public bool IsSP2010
        {
            get { return _isSP2010; }
            set { _isSP2010 = value; }
        }
        #endregion

        #region Static Methods
        /// <summary>
        /// True exactly for the seven values that GetExpandedContentTypes has a case for.
        /// AllHyperlinks returns false, so ToXml writes it unexpanded.
        /// </summary>
        public static bool ExpandableContentType(ContentTypes contentType)
        {
            switch (contentType)
            {
                case ContentTypes.AllFolders:
                case ContentTypes.AllTasks:
                case ContentTypes.AllIssues:
                case ContentTypes.AllEvents:
                case ContentTypes.AllDocuments:
                case ContentTypes.AllAnnouncements:
                case ContentTypes.AllDiscussions:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Returns a new list. Any value without a case, including every base value and
        /// AllHyperlinks, gives an empty list, which is why ToXml tests ExpandableContentType
        /// first. For example, AllTasks gives Task, ProjectTask and ProjectMilestone.
        /// </summary>
        public static List<ContentTypes> GetExpandedContentTypes(ContentTypes contentType)
        {
            List<ContentTypes> contentTypes = new List<ContentTypes>();
            switch (contentType)
            {
                case ContentTypes.AllFolders:
                    contentTypes.Add(ContentTypes.Folder);
                    break;
                case ContentTypes.AllTasks:
                    contentTypes.Add(ContentTypes.Task);
                    contentTypes.Add(ContentTypes.ProjectTask);
                    contentTypes.Add(ContentTypes.ProjectMilestone);
                    break;
                case ContentTypes.AllIssues:
                    contentTypes.Add(ContentTypes.Issue);
                    contentTypes.Add(ContentTypes.ProjectIssue);
                    break;
                case ContentTypes.AllEvents:
                    contentTypes.Add(ContentTypes.Event);
                    break;
                case ContentTypes.AllDocuments:
                    contentTypes.Add(ContentTypes.Document);
                    break;
                case ContentTypes.AllDiscussions:
                    contentTypes.Add(ContentTypes.Discussion);
                    contentTypes.Add(ContentTypes.Message);
                    break;
                case ContentTypes.AllAnnouncements:
                    contentTypes.Add(ContentTypes.Announcement);
                    break;
            }
            return contentTypes;
        }
        #region Content Type Translation
        /// <summary>
        /// These are the search ContentType names for the base values. Hyperlink maps to "Link" and
        /// Image to "Picture", so the enum member names cannot stand in for these strings.
        /// </summary>
        public const string cContentTypeFolder = "Folder";
        public const string cContentTypeTask = "Task";
        public const string cContentTypeProjectTask = "Project Task";
        public const string cContentTypeProjectMilestone = "Project Milestone";
        public const string cContentTypeIssue = "Issue";
        public const string cContentTypeProjectIssue = "Project Issue";
        public const string cContentTypeEvent = "Event";
        public const string cContentTypeDocument = "Document";
        public const string cContentTypeAnnouncement = "Announcement";
        public const string cContentTypeDiscussion = "Discussion";
        public const string cContentTypeMessage = "Message";
        public const string cContentTypeHyperlink = "Link";
        public const string cContentTypeImage = "Picture";
        /// <summary>
        /// Unmapped values, including Unknown and the group values, give an empty string, which
        /// handleContentTypeFilters then renders as ContentType:"".
        /// </summary>
        public static string GetContentTypeString(ContentTypes contentType)
        {
            switch (contentType)
            {
                case ContentTypes.Folder:
                    return cContentTypeFolder;
                case ContentTypes.Task:
                    return cContentTypeTask;
                case ContentTypes.ProjectTask:
                    return cContentTypeProjectTask;
                case ContentTypes.ProjectMilestone:
                    return cContentTypeProjectMilestone;
                case ContentTypes.Image:
                    return cContentTypeImage;
                case ContentTypes.Issue:
                    return cContentTypeIssue;
                case ContentTypes.ProjectIssue:
                    return cContentTypeProjectIssue;
                case ContentTypes.Event:
                    return cContentTypeEvent;
                case ContentTypes.Announcement:
                    return cContentTypeAnnouncement;
                case ContentTypes.Discussion:
                    return cContentTypeDiscussion;
                case ContentTypes.Message:
                    return cContentTypeMessage;
                case ContentTypes.Document:
                    return cContentTypeDocument;
                case ContentTypes.Hyperlink:
                    return cContentTypeHyperlink;
                default:
                    return "";
            }
        }
        /// <summary>
        /// Inverse of GetContentTypeString for its thirteen mapped names. Matching is exact and
        /// case-sensitive, and any other string, null included, falls to the default case and gives
        /// Unknown.
        /// </summary>
        public static ContentTypes GetContentType(string contentType)
        {
            switch(contentType)
            {
                case cContentTypeFolder:
                    return ContentTypes.Folder;
                case cContentTypeTask:
                    return ContentTypes.Task;
                case cContentTypeProjectTask:
                    return ContentTypes.ProjectTask;
                case cContentTypeProjectMilestone:
                    return ContentTypes.ProjectMilestone;
                case cContentTypeImage:
                    return ContentTypes.Image;
                case cContentTypeIssue:
                    return ContentTypes.Issue;
                case cContentTypeProjectIssue:
                    return ContentTypes.ProjectIssue;
                case cContentTypeEvent:
                    return ContentTypes.Event;
                case cContentTypeAnnouncement:
                    return ContentTypes.Announcement;
                case cContentTypeDiscussion:
                    return ContentTypes.Discussion;
                case cContentTypeMessage:
                    return ContentTypes.Message;
                case cContentTypeDocument:
                    return ContentTypes.Document;
                case cContentTypeHyperlink:
                    return ContentTypes.Hyperlink;
                default:
                    return ContentTypes.Unknown;                    
            }    
        }
        #endregion
        #endregion

        #region Construction
        public Query(){}
        /// <summary>
        /// Reads the form that ToXml writes. The node should be an element, because build reads its
        /// Attributes collection without a null check.
        /// </summary>
        public Query(XmlNode node)
        {
            build(node);
        }
        /// <summary>
        /// Joins the predicates with And in list order; AddPredicate drops any that are invalid.
        /// </summary>
        public Query(List<Predicate> predicates)
        {
            addConditions(predicates);
        }
        /// <summary>
        /// orderBys is kept by reference, so later changes to the caller's list change this query's
        /// sort. Passing null keeps the empty default list.
        /// </summary>
        public Query(List<Predicate> predicates, List<BaseColumn> orderBys)
        {
            addConditions(predicates);
            if (orderBys != null)
            {
                mOrderBys = orderBys;
            }
        }
        /// <summary>
        /// Missing children leave the defaults in place. Each child of Conditions becomes a
        /// Condition as it stands, so none of them goes through AddPredicate's checks or its Begin
        /// forcing.
        /// </summary>
        private void build(XmlNode node)
        {
            // attributes
            build(node.Attributes);
            // keyword
            XmlNode n = node[cKeywords];
            if (n != null)
            {
                mKeywords = n.InnerText;
            }
            // filters
            n = node[cContentTypeFilters];
            if (n != null)
            {
                foreach (XmlNode filterNode in n)
                {
                    ContentTypes filter = ContentTypes.Unknown;
                    try
                    {                        
                        // The text is parsed as a ContentTypes name, the form writeContentType
                        // writes. A parse failure is logged and the entry skipped, and a parsed
                        // Unknown is skipped too.
                        filter = (ContentTypes)Enum.Parse(typeof(ContentTypes), filterNode.InnerText);
                    }
                    catch (Exception e)
                    {
                        Logger.LogException(e);
                    }                    
                    if (filter != ContentTypes.Unknown)
                    {
                        mContentTypeFilters.Add(filter);
                    }
                }
            }
            // condition
            n = node[cConditions];
            if (n != null)
            {
                foreach (XmlNode childNode in n)
                {
                    mConditions.Add(new Condition(childNode));
                }
            }
        }
        /// <summary>
        /// Each attribute is optional. TryParse writes straight into the field and sets it to false
        /// or 0 when the text does not parse, so RowLimit="abc" leaves the limit at 0, not 100.
        /// </summary>
        private void build(XmlAttributeCollection attributes)
        {
            XmlNode attribute = attributes.GetNamedItem(cLanguage);
            if (attribute != null)
            {
                mLanguage = attribute.Value;
            }
            attribute = attributes.GetNamedItem(cSearchSiteOnly);
            if (attribute != null)
            {
                Boolean.TryParse(attribute.Value, out mSearchSiteOnly);
            }           
            attribute = attributes.GetNamedItem(cRowLimit);
            if (attribute != null)
            {
                Int32.TryParse(attribute.Value, out mRowLimit);
            }
        }
        /// <summary>
        /// The first predicate is passed with Begin and the rest with And. If AddPredicate rejects
        /// the first, it still gives the next stored predicate Begin, because the list is still
        /// empty at that point.
        /// </summary>
        private void addConditions(List<Predicate> predicates)
        {
            if (predicates != null)
            {
                for (int i = 0; i < predicates.Count; i++)
                {
                    if (i == 0)
                    {
                        this.AddPredicate(Conjunctions.Begin, predicates[i]);
                    }
                    else
                    {
                        this.AddPredicate(Conjunctions.And, predicates[i]);
                    }
                }
            }
        }
        #endregion

        #region Mutators
        /// <summary>
        /// Silently ignores a null predicate, an Unknown comparison, or a null or empty value, so a
        /// condition such as Title = "" is never stored. IncludeNullValue therefore adds its
        /// empty-valued IsNull predicate to the list directly, since this method would drop it.
        /// </summary>
        public void AddPredicate(Conjunctions conjunction, Predicate predicate)
        {
            // safety checks
            if (predicate == null || predicate.Comparison == Predicate.Comparisons.Unknown)
            {
                return;
            }
            if (predicate.Value == null || predicate.Value.Length == 0)
            {
                return;
            }
            // first predicate gets begin conjunction
            if (mConditions.Count == 0)
            {
                conjunction = Conjunctions.Begin;
            }            
            mConditions.Add(new Condition(conjunction, predicate));
        }
        /// <summary>
        /// A linear scan keeps repeats out. Adding AllTasks and then Task keeps both, because
        /// groups are not compared with their members.
        /// </summary>
        public void AddContentTypeFilter(ContentTypes contentType)
        {
            foreach (ContentTypes filter in mContentTypeFilters)
            {
                if (filter == contentType)
                {
                    return; // nothing to do
                }
            }
            mContentTypeFilters.Add(contentType);            
        }
        /// <summary>
        /// Concatenates with no separator, so adding "budget" and then "report" gives
        /// "budgetreport".
        /// </summary>
        public void AddKeywords(string keywords)
        {
            mKeywords = mKeywords + keywords;
        }
        #endregion

        #region Processing
        /// <summary>
        /// Rewrites in place the value of each email-flagged condition whose current value is a key
        /// in the mapping. Values with no key are left as they are, and keys are matched with the
        /// SortedList's own comparer.
        /// </summary>
        public void ReplaceEmails(SortedList<string, string> mapping)
        {
            foreach (Condition condition in mConditions)
            {
                if (condition.EmailInPredicate && mapping.ContainsKey(condition.Predicate.Value))
                {
                    condition.Predicate.Value = mapping[condition.Predicate.Value];
                }
            }
        }
        /// <summary>
        /// Replaces Temporals with appropriate date-time driven conditions.  For instances a = 'Today' becomes a >= today AND a&lt;tomorrow
        /// </summary>
        public void ReplaceTemporals()
        {
            // Builds a replacement list, so the loop never changes the list it walks. An Equals
            // temporal becomes a start condition that keeps the original conjunction, plus an end
            // condition joined with And when AsFinishTemporal returns one. Any other comparison
            // throws, and mConditions stays untouched because it is assigned only after the loop.
            // Example: A (Begin) then D = Today (And) becomes A, D-start (And), D-end (And).
            List<Condition> newConditions = new List<Condition>();
            foreach (Condition condition in mConditions)
            {
                if (condition.Predicate.IsDateTime && condition.Predicate.IsTemporal)
                {
                    if (condition.Predicate.Comparison == Predicate.Comparisons.Equals)
                    {
                        Predicate startPredicate = condition.Predicate.AsStartTemporal();
                        Predicate endPredicate = condition.Predicate.AsFinishTemporal();
                        newConditions.Add(new Condition(condition.Conjunction, startPredicate));
                        if (endPredicate != null)
                        {
                            newConditions.Add(new Condition(Conjunctions.And, endPredicate));
                        }
                    }
                    else
                    {
                        throw new Exception("Predicate Comparison must be Equals. Nothing else implemented");
                    }
                }
                else
                {
                    newConditions.Add(condition);
                }
            }
            mConditions = newConditions;
        }
        /// <summary>
        /// Only the first condition on columnName gets a companion. Its IsNull predicate is placed
        /// right after it with NestedOr, which ToInnerCaml renders as a group of the two. If no
        /// condition names the column, nothing changes.
        /// </summary>
        public void IncludeNullValue(string columnName)
        {
            // fix up conditions to include both 
            int k = 0;
            Predicate savedPredicate = null;
            for (; k < mConditions.Count; k++)
            {
                Condition condition = mConditions[k];
                if (condition.Predicate.Name == columnName)
                {
                    savedPredicate = new Predicate(condition.Predicate.Name, condition.Predicate.Type, Predicate.Comparisons.IsNull, "");
                    // k now points just past the match, which is where the companion goes; when
                    // that position is past the end, the companion is appended instead.
                    k++;
                    break;
                }
            }
            if (savedPredicate == null)
            {
                return;
            }
            if (k >= mConditions.Count)
            {
                mConditions.Add(new Condition(Conjunctions.NestedOr, savedPredicate));
            }
            else
            {
                mConditions.Insert(k, new Condition(Conjunctions.NestedOr, savedPredicate));
            }
        }
        #endregion

        #region Rendering
        #region CAML Methods
        /// <summary>
        /// Parses ToOuterCaml into a new document and returns its root Query element, which belongs
        /// to that document.
        /// </summary>
        public XmlNode ToOuterNode()
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(ToOuterCaml());
            return doc.DocumentElement;
        }
        /// <summary>
        /// The inner CAML is written raw, not escaped, so whatever ToInnerCaml or the cache returns
        /// becomes child markup of Query.
        /// </summary>
        public string ToOuterCaml()
        {
            StringWriter writer = new StringWriter();
            XmlWriter xmlWriter = new XmlTextWriter(writer);
            xmlWriter.WriteStartElement(cQuery);
            xmlWriter.WriteRaw(ToInnerCaml());
            xmlWriter.WriteEndElement();
            return writer.ToString();
        }
        /// <summary>
        /// LoadXml needs a single root element. This therefore suits queries whose inner CAML is
        /// exactly one element: a Where without OrderBy, or an OrderBy without Where.
        /// </summary>
        public XmlNode ToInnerNode()
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(ToInnerCaml());
            return doc.DocumentElement;
        }
        private bool hackFu(int counter, StringBuilder sb, Condition condition)
        {
            // handle initial case where we have a parenthesies condition with a single condition
            if (counter + 1 != mConditions.Count)
            {
                return false;
            }
            Condition saveCondition = mConditions[counter];
            if (saveCondition.Conjunction != Conjunctions.NestedOr)
            {
                return false;
            }
            sb.Insert(0, "<And>");
            if (counter > 1)
            {
                sb.Append("<" + saveCondition.CamlConjunction + ">");
            }
            sb.Append(condition.ToInnerCaml());            
            return true;
        }
        /// <summary>
        /// The output is OrderBy when sort columns exist, followed by Where when conditions exist,
        /// with no enclosing element. If neither exists, the result is an empty string.
        /// </summary>
        public string ToInnerCaml()
        {
            ReplaceTemporals();
            if (mInnerCamlCache != null)
            {
                return mInnerCamlCache;
            }
            StringWriter writer = new StringWriter();
            XmlWriter xmlWriter = new XmlTextWriter(writer);
            if (mOrderBys.Count > 0)
            {
                xmlWriter.WriteStartElement("OrderBy");
                foreach (BaseColumn orderBy in mOrderBys)
                {
                    xmlWriter.WriteStartElement("FieldRef");
                    xmlWriter.WriteAttributeString("Name", orderBy.Name);
                    xmlWriter.WriteEndElement();
                }
                xmlWriter.WriteEndElement();
            }
            if (mConditions.Count > 0)
            {                
                xmlWriter.WriteStartElement("Where");                
                // Plain conditions nest left-deep. Each plain condition after the first opens its
                // conjunction element at the very front of the builder and closes it after itself.
                // With CamlConjunction giving the element names, A, B (And), C (Or) nests as
                // Or(And(A, B), C).
                StringBuilder sb = new StringBuilder();
                int counter = 0;
                // cursor marks where the latest plain condition starts and nestCursor where its
                // own markup ends, before any closing tag; a NestedOr uses the two to wrap that
                // condition alone.
                int cursor = 0;
                int nestCursor = 0;
                foreach (Condition condition in mConditions)
                {   
                    if (condition.Conjunction == Conjunctions.NestedOr)
                    {
                        // For A, B (And), C (NestedOr) this yields And(A, group(B, C)). C and the
                        // closing tag go in at nestCursor first. The opening tag then goes in at
                        // cursor, which lies earlier in the string and so is unaffected by the
                        // first insert.
                        sb.Insert(nestCursor, condition.ToInnerCaml() + "</" + condition.CamlConjunction + ">");
                        sb.Insert(cursor, "<" + condition.CamlConjunction + ">");
                    }
                    else
                    {
                        // The first plain condition, whatever its conjunction, gets no element of
                        // its own.
                        if (counter > 0)
                        {
                            sb.Insert(0, "<" + condition.CamlConjunction + ">");
                        }
                        cursor = sb.Length;
                        sb.Append(condition.ToInnerCaml());
                        nestCursor = sb.Length;
                        if (counter > 0)
                        {
                            sb.Append("</" + condition.CamlConjunction + ">");
                        }                        
                    }
                    counter++;
                }
                // Written raw so the markup from each Condition.ToInnerCaml stays as elements
                // rather than escaped text.
                xmlWriter.WriteRaw(sb.ToString());                   
                xmlWriter.WriteEndElement();
            }
            return writer.ToString();
        }
        #endregion
        #region Xml Method
        /// <summary>
        /// Writes the enum member name, the form build parses back with Enum.Parse.
        /// </summary>
        public void writeContentType(XmlWriter w, ContentTypes contentType)
        {
            w.WriteStartElement(cContentTypeFilter);
            w.WriteValue(contentType.ToString());
            w.WriteEndElement();
        }
        /// <summary>
        /// Does not call ReplaceTemporals, so temporal conditions are stored as they were entered.
        /// Sort columns, IsRecursive and the SPQuery-style settings are not written.
        /// </summary>
        public string ToXml()
        {
            StringWriter writer = new StringWriter();
            XmlWriter xmlWriter = new XmlTextWriter(writer);
            xmlWriter.WriteStartElement(cQuery);
            // attributes
            xmlWriter.WriteAttributeString(cLanguage, mLanguage);
            xmlWriter.WriteAttributeString(cSearchSiteOnly, mSearchSiteOnly.ToString());
            xmlWriter.WriteAttributeString(cRowLimit, mRowLimit.ToString());
            // keywords
            xmlWriter.WriteStartElement(cKeywords);
            xmlWriter.WriteValue(mKeywords);
            xmlWriter.WriteEndElement();
            // content types
            xmlWriter.WriteStartElement(cContentTypeFilters);
            foreach (ContentTypes contentType in mContentTypeFilters)
            {
                // convert super types to base types
                if (ExpandableContentType(contentType))
                {
                    List<ContentTypes> contentTypes = GetExpandedContentTypes(contentType);
                    foreach (ContentTypes ct in contentTypes)
                    {
                        writeContentType(xmlWriter, ct);
                    }
                }
                else
                {
                    writeContentType(xmlWriter, contentType);
                }
            }
            xmlWriter.WriteEndElement();
            // conditions
            xmlWriter.WriteStartElement(cConditions);
            foreach (Condition condition in mConditions)
            {
                // Each condition serializes itself. WriteRaw keeps that markup, and build later
                // hands it back to the Condition(XmlNode) constructor one child at a time.
                xmlWriter.WriteRaw(condition.ToXml());
            }
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
            return writer.ToString();
        }
        #endregion
        #region Search String
        /// <summary>
        /// Adds one ContentType:"name" term per filter to the query text, after the keywords and
        /// with a leading space. Group values are not expanded, so they add ContentType:"". With
        /// keywords budget and filters Task and Document, the text becomes budget
        /// ContentType:"Task" ContentType:"Document".
        /// </summary>
        private void handleContentTypeFilters(XmlTextWriter w)
        {
            // filter by content type      
            if (mContentTypeFilters.Count > 0)
            {       
                foreach (ContentTypes contentType in mContentTypeFilters)
                {
                    w.WriteValue(" ContentType:\"" + GetContentTypeString(contentType) + "\"");
                }
            }            
        }
        /// <summary>
        /// Asks for results starting at the first, at most RowLimit of them.
        /// </summary>
        private void handleRange(XmlTextWriter w)
        {
            w.WriteStartElement("Range");
            w.WriteStartElement("StartAt");
            w.WriteValue("1");
            w.WriteEndElement();
            w.WriteStartElement("Count");
            w.WriteValue(mRowLimit.ToString());
            w.WriteEndElement();
            w.WriteEndElement();
        }
        /// <summary>
        /// Each of these three helpers writes one flag element set to true. Both QueryPacket
        /// builders call them in the same order, right after Range.
        /// </summary>
        private void addStemming(XmlTextWriter w)
        {
            w.WriteStartElement("EnableStemming");
            w.WriteValue("true");
            w.WriteEndElement();
        }
        private void addTrimming(XmlTextWriter w)
        {
            w.WriteStartElement("TrimDuplicates");
            w.WriteValue("true");
            w.WriteEndElement();
        }
        private void addIgnoreNoise(XmlTextWriter w)
        {
            w.WriteStartElement("IgnoreAllNoiseQuery");
            w.WriteValue("true");
            w.WriteEndElement();
        }
        /// <summary>
        /// Builds a QueryPacket of type STRING whose text is only the keywords and content-type
        /// terms. The conditions are not rendered, yet ReplaceTemporals still rewrites them.
        /// </summary>
        public string ToKeywordSearchString()
        {
            ReplaceTemporals();
            StringWriter writer = new StringWriter();
            XmlTextWriter xmlWriter = new XmlTextWriter(writer);
            xmlWriter.WriteStartElement("QueryPacket");
            xmlWriter.WriteAttributeString("xmlns", "urn:Microsoft.Search.Query");
            xmlWriter.WriteStartElement(cQuery);
            xmlWriter.WriteAttributeString("domain", "QDomain");
            xmlWriter.WriteStartElement("SupportedFormats");
            xmlWriter.WriteAttributeString("revision", "1");
            xmlWriter.WriteStartElement("Format");
            xmlWriter.WriteValue("urn:Microsoft.Search.Response.Document.Document");
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("Context");
            xmlWriter.WriteStartElement("QueryText");
            xmlWriter.WriteAttributeString("language", mLanguage);
            xmlWriter.WriteAttributeString("type", "STRING");
            // The keywords and the filter terms are both written as text inside the same QueryText
            // element, so they form one query string.
            xmlWriter.WriteValue(this.Keywords);
            this.handleContentTypeFilters(xmlWriter);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
            // Written raw so the fixed Properties and SortByProperties markup goes in unescaped;
            // it names the result properties and sorts by Rank, descending.
            xmlWriter.WriteRaw("<Properties><Property name=\"ContentType\" /><Property name=\"Rank\" /><Property name=\"Title\" /><Property name=\"Author\" /><Property name=\"Size\" /><Property name=\"Path\" /><Property name=\"Description\" /></Properties><SortByProperties><SortByProperty name=\"Rank\" direction=\"Descending\" order=\"1\"/></SortByProperties>");
            this.handleRange(xmlWriter);
            this.addStemming(xmlWriter);
            this.addTrimming(xmlWriter);
            this.addIgnoreNoise(xmlWriter);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
            return writer.ToString();
        }
        #endregion
        #region SQL Search String
        /// <summary>
        /// Builds the full-text SQL in a fixed order: the SELECT header chosen by IsSP2010, an
        /// optional Site restriction, the conditions, then FREETEXT over the keywords.
        /// </summary>
        private string buildSQLString(Uri uri)
        {
            StringBuilder sb = new StringBuilder();
            if (_isSP2010)
            {
                sb.Append("SELECT Size, Rank, Path, Title, Description from Scope() WHERE");
            }
            else
            {
                sb.Append("SELECT Size, Rank, Path, ContentType, Title, Description, Write FROM portal..scope() WHERE");
            }
            // The trailing slash is removed before comparing, so a site address ending in /a/ is
            // matched as ending in /a.
            if (mSearchSiteOnly)
            {
                String s = uri.ToString();
                if (s.EndsWith("/"))
                    s = s.Substring(0, s.Length - 1);
                // Single quotes are doubled to keep the value inside the SQL string literal. The
                // trailing AND is added only when a condition or keywords follow.
                sb.AppendFormat(" Site='{0}'", s.Replace("'", "''"));
                if (mConditions.Count > 0 || (this.Keywords != null && this.Keywords.Length > 0))
                {
                    sb.Append(" AND");
                }
            }
            // Only And and Or emit a keyword here. The Begin condition follows WHERE, or the
            // site's AND, directly, and the rest of each term comes from Predicate.ToSQL.
            foreach (Condition condition in mConditions)
            {
                if (condition.Conjunction == Conjunctions.And)
                {
                    sb.Append(" AND");
                }
                else if (condition.Conjunction == Conjunctions.Or)
                {
                    sb.Append(" OR");
                }
                sb.Append(condition.Predicate.ToSQL());
            }
            // Quotes in the keywords are doubled as the site's are, so it's becomes it''s inside
            // the literal. The FREETEXT term is joined with AND only when conditions were written
            // before it.
            if (this.Keywords != null && this.Keywords.Length > 0)
            {
                string keywords = this.Keywords.Replace("'", "''");
                if (mConditions.Count > 0)
                {
                    sb.AppendFormat(" AND FREETEXT(DEFAULTPROPERTIES, '{0}')", keywords);
                }
                else
                {
                    sb.AppendFormat(" FREETEXT(DEFAULTPROPERTIES, '{0}')", keywords);
                }
            }
            // SP2010 does not need it
            // technique for achieving "ORDER BY rank" per http://support.microsoft.com/kb/246060
            if (_isSP2010)
            {
                sb.Append("");
            }
            else
            {
                // The trailing -- starts an SQL comment, so any text placed after this string on
                // the same line is ignored.
                sb.Append(" ORDER BY \"RANK\" DESC --");
            }
            return sb.ToString();
        }
        /// <summary>
        /// When a Title condition exists and no Filename condition does, adds Filename = title
        /// joined with Or, so a match on the file name also counts. With several Title conditions,
        /// the last one's value is used, and an empty value is dropped by AddPredicate. Because the
        /// added condition stays in mConditions, later calls find Filename and add nothing more.
        /// </summary>
        private void handleTitlePredicate()
        {
            bool foundTitle = false;
            bool foundFilename = false;
            string title = "";
            // see if a filename for title given
            foreach (Condition condition in mConditions)
            {
                if (condition.Predicate.Name == "Title")
                {
                    foundTitle = true;
                    title = condition.Predicate.Value;
                }
                if (condition.Predicate.Name == cFilename)
                {
                    foundFilename = true;
                }
            }

            // add filename if necessary
            if (foundTitle && !foundFilename)
            {
                Predicate predicate = new Predicate(cFilename, "Text", Predicate.Comparisons.Equals, title);
                this.AddPredicate(Conjunctions.Or, predicate);
            }
        }
        /// <summary>
        /// The order of steps matters. ReplaceTemporals runs first so the SQL sees start and end
        /// conditions, and handleTitlePredicate must run before buildSQLString for its Filename
        /// term to appear.
        /// </summary>
        public string ToSQLSearchString(Uri uri)
        {
            ReplaceTemporals();
            handleTitlePredicate();
            StringWriter writer = new StringWriter();
            XmlTextWriter xmlWriter = new XmlTextWriter(writer);
            xmlWriter.WriteStartElement("QueryPacket");
            xmlWriter.WriteAttributeString("xmlns", "urn:Microsoft.Search.Query");
            xmlWriter.WriteStartElement(cQuery);
            xmlWriter.WriteAttributeString("domain", "QDomain");
            xmlWriter.WriteStartElement("SupportedFormats");
            xmlWriter.WriteAttributeString("revision", "1");
            xmlWriter.WriteStartElement("Format");
            xmlWriter.WriteValue("urn:Microsoft.Search.Response.Document.Document");
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("Context");
            xmlWriter.WriteStartElement("QueryText");
            xmlWriter.WriteAttributeString("language", mLanguage);
            // MSSQLFT marks the text as full-text SQL, in contrast to STRING in
            // ToKeywordSearchString.
            xmlWriter.WriteAttributeString("type", "MSSQLFT");            
            string sqlString = this.buildSQLString(uri);
            // The SQL goes in a CDATA section, so its quotes and comparison signs need no XML
            // escaping.
            xmlWriter.WriteCData(sqlString);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
            // Unlike the keyword packet, this one has no Properties block; the SELECT list names
            // the returned columns instead.
            handleRange(xmlWriter);
            addStemming(xmlWriter);
            addTrimming(xmlWriter);
            addIgnoreNoise(xmlWriter);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
            return writer.ToString();
        }
        #endregion
        #endregion
    }
}
