/*
 * Connects to one SharePoint list through the Lists, Views and UserGroup web services. It loads
 * the list's metadata from an XML node, reads its schema, views and items, filters query results
 * on the client, and sends item creates and updates in batches. Public entry points put their
 * steps in mActions and run only the first. Each asynchronous completion callback stores its
 * result in shared fields (mSchema, mFieldSwitches, mViews, mItems, mAllItemsView). It then runs
 * the next queued step, or raises the matching completion event when the queue is empty. The
 * schema is read before items are read or written, because the field lists and the batch XML are
 * built from mSchema.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Net;
using System.Text;
using System.Windows.Forms;
using System.Xml;

using DraraVan.Columns;
using DraraVan.Data;
using DraraVan.Utilities;

using DraraVan.WSSLists;
using DraraVan.WSSUserGroup;
using DraraVan.WSSViews;

namespace DraraVan.Connectors
{
    /// <summary>
    /// Holds one list's metadata, schema, views and items as state that every call reads and
    /// changes. Most entry points clear mActions first. Starting a new operation while an earlier
    /// one is still waiting on the server therefore drops the earlier operation's remaining steps.
    /// </summary>
    public class List : BaseConnector
    {
        private const string cListDaa = "ListData";
        private const string cLists = @"Lists/";

        /// <summary>
        /// ServerTemplate values, compared as exact strings by the serverIDIs checks below. build
        /// maps each to a ListTypes value, and several IDs share one type.
        /// </summary>
        private const string cGenericListTemplateID = "100";
        private const string cDocumentTemplateID = "101";
        private const string cHyperlinkTemplateID = "103";
        private const string cAnnouncementTemplateID = "104";
        private const string cCalendarTemplateID = "106";
        private const string cTaskTemplateID = "107";
        private const string cDiscussionTemplateID = "108";
        private const string cImagingTemplateID = "109";
        private const string cMasterPageGalleryTemplateID = "116";
        private const string cMacrosTemplateID = "117";
        private const string cSitePagesTemplateID = "119";
        private const string cAccsrvWorkflowsHistory = "140";
        private const string cProjectTasksTemplateID = "150";
        private const string cMeetingSeriesTemplateID = "200";
        private const string cAgendaTemplateID = "201";
        private const string cAttendeesTemplateID = "202";
        private const string cDecisionsTemplateID = "204";
        private const string cObjectivesTemplateID = "207";
        private const string cDirectionsTemplateID = "210";
        private const string cThingsToBringID = "211";
        private const string cWorkspacePagesTemplateID = "212";
        private const string cPostsTemplateID = "301";
        private const string cCommentsTemplateID = "302";
        private const string cCategoriesTemplateID = "303";
        private const string cUSysApplicationLogTemplateID = "398";
        private const string cMSysASOTempalteID = "399";
        private const string cResourcesTemplateID = "402";
        private const string cWhereaboutsTemplateID = "403";
        private const string cPhoneCallMemoTemplateID = "404";
        private const string cCirculationsTemplateID = "405";
        private const string cIssuesTemplateID = "1100";
        private const string cDeliverablesTemplateID = "1104";
        private const string cBudgetingIssuesTemplateID = "7141";
        private const string cBudgetingTasksTemplateID = "7142";
        private const string cBudgetingMilestonesTemplateID = "7143";

        /// <summary>
        /// Element names looked up in the GetList result: buildSchema reads the Field children of
        /// Fields, and buildTimeZone reads the TimeZone child of RegionalSettings.
        /// </summary>
        public const string cFields = "Fields";
        public const string cField = "Field";
        public const string cRegionalSettings = "RegionalSettings";
        public const string cTimeZone = "TimeZone";

        /// <summary>
        /// Page names resolved against DisplayUri by CreateUri; cAllItems is also matched at the
        /// end of a view's DisplayUrl to pick the calendar's all-items view.
        /// </summary>
        private const string cCreateForm = "NewForm.aspx";
        private const string cUploadForm = "Upload.aspx";
        private const string cAllItems = "AllItems.aspx";

        /// <summary>
        /// Set by build from the ServerTemplate attribute, or passed to the Site constructor.
        /// Unknown remains when no template ID matches, and buildFieldSwitches then marks no
        /// default fields.
        /// </summary>
        public enum ListTypes
        {
            Unknown = 0,
            Custom = 1,
            Generic = 2,
            Announcements = 3,
            Calendar = 4,
            Documents = 5,
            Tasks = 6,
            Issues = 7,
            Hyperlinks = 8,
            Discussions = 9,
            MasterPageGallery = 10,
            Images = 11,
            Agenda = 12,
            Attendees = 13,
            MeetingSeries = 14,
            Objectives = 15,
            WorkspacePages = 16,
            Decisions = 17,
            Directions = 18,
            ThingsToBring = 19,
            Categories = 20,
            Comments = 21,
            Posts = 22,
            Circulations = 23,
            PhoneCallMemo = 24,
            Resources = 25,
            Whereabouts = 26,
            AccsrvWorkflowsHistory = 27,
            Macros = 28,
            MSysASO = 29,
            USysApplicationsLog = 30,
        }

        /// <summary>
        /// The parsed view whose DisplayUrl equals mDefaultViewUrl exactly. parseViewCollection
        /// sets it and keeps the previous value when no view matches.
        /// </summary>
        private View mDefaultView;
        /// <summary>
        /// Filled together by buildTimeZone during a schema read, and all left at zero when the
        /// list reports no time zone.
        /// </summary>
        private int mServerMinutesFromGMT;
        private int mClientMinutesFromGMT;
        private int mServerClientOffsetMinutes;
        /// <summary>
        /// Set by Read before steps are queued. readItems(View, bool) checks this field, not its
        /// own argument, to decide whether to send a Folder query option.
        /// </summary>
        private bool mReadItemsIsRecursive;
        /// <summary>
        /// Set only by callback_CalendarSpecialCase_GetViewCollectionCompleted. Calendar reads use
        /// it as their view, and query reads send its ID as the view name.
        /// </summary>
        private View mAllItemsView;
        /// <summary>
        /// After a Read exactly one of these two is non-null. parseGetListItemsResult tests
        /// mMostRecentQuery to choose between nested items and a flat, client-filtered list.
        /// </summary>
        private View mMostRecentView;
        private Query mMostRecentQuery;
        private List<string> mCreatedIDs;
        private List<string> mUpdatedIDs;
        private List<string> mDeletedIDs;
        private ListTypes mListType;
        /// <summary>
        /// Chosen by buildListData from mListType; its RequiredColumnNames feed ensureBaseColumns
        /// and the default field switches. It stays null for the URI-only constructors until build
        /// runs.
        /// </summary>
        private BaseData mListData;
        private Uri mDisplayUri;
        /// <summary>
        /// One delegate instance created in every constructor, so callback_ViewReadWrapper can
        /// unsubscribe exactly the handler that readViewWrapper subscribed.
        /// </summary>
        private DraraVanSharePointCallback mViewReadWrapperHandler;

        private string mBaseType = "";
        private string mServerTemplateID = "";
        private string mVersion = "";
        private string mDefaultViewUrl = "";
        /// <summary>
        /// Keyed and ordered by internal column name. An empty schema counts as not yet read, and
        /// Create, Write, Synchronize and Read(Query) then queue readSchema first.
        /// </summary>
        private SortedList<string, BaseColumn> mSchema = new SortedList<string, BaseColumn>();
        private List<View> mViews = new List<View>();
        private List<FieldSwitch> mFieldSwitches = new List<FieldSwitch>();
        /// <summary>
        /// Top-level items of the last read. With view reads, contained items sit in their parent's
        /// SubItems instead.
        /// </summary>
        private List<Item> mItems = new List<Item>();
        private List<string> mCategories;
        private const string cCategories = "Categories";
        private string mWebFullUrl = "";
        /// <summary>
        /// Steps of the current operation. Each completion callback (except those for writes and
        /// single-item gets) dequeues and runs the next step. When none is left, the callback
        /// raises its completion event.
        /// </summary>
        private Queue<Action<List>> mActions = new Queue<Action<List>>();

        /// <summary>
        /// Raised by a callback only when mActions is empty, so a multi-step Read yields one
        /// ReadCompleted at its end. ReadCompleted also fires when a read stops early.
        /// </summary>
        public event Connectors.BaseConnector.DraraVanSharePointCallback ReadSchemaCompleted;
        public event Connectors.BaseConnector.DraraVanSharePointCallback ReadViewsCompleted;
        /// <summary>
        /// Carries the single item found, or null when GetItem's result had no rows or could not be
        /// parsed.
        /// </summary>
        public event Connectors.BaseConnector.DraraVanSharePointCallback2 GetItemCompleted;
        public event Connectors.BaseConnector.DraraVanSharePointCallback ReadCompleted;
        /// <summary>
        /// Raised once per batch sent by writeItems, so a large create or update can raise it
        /// several times.
        /// </summary>
        public event Connectors.BaseConnector.DraraVanSharePointCallback WriteCompleted;

        #region public properties
        public string BaseType
        {
            get { return mBaseType; }
        }
        public string ServerTemplateID
        {
            get { return mServerTemplateID; }
        }
        public string Version
        {
            get { return mVersion; }
        }
        public string DefaultViewUrl
        {
            get { return mDefaultViewUrl; }
            set { mDefaultViewUrl = value; }
        }
        public View DefaultView
        {
            get { return mDefaultView; }
        }
        /// <summary>
        /// Resolved relative to the default view page. For example, a documents DisplayUri ending
        /// in "/Shared Documents/Forms/AllItems.aspx" gives ".../Forms/Upload.aspx", and a task
        /// list's gives ".../Lists/Tasks/NewForm.aspx". Both are null before build has set
        /// DisplayUri.
        /// </summary>
        public override Uri CreateUri
        {
            get
            {
                if (mListType == ListTypes.Documents || mListType == ListTypes.Images)
                    return DisplayUri != null ? new Uri(DisplayUri, cUploadForm) : null;
                else
                    return DisplayUri != null ? new Uri(DisplayUri, cCreateForm) : null;
            }
        }
        public int ServerMinutesFromGMT
        {
            get { return mServerMinutesFromGMT; }
        }
        public int ClientMinutesFromGMT
        {
            get { return mClientMinutesFromGMT; }
        }
        public int ServerClientOffsetMinutes
        {
            get { return mServerClientOffsetMinutes; }
        }
        public bool ReadItemsIsRecursive
        {
            get { return mReadItemsIsRecursive; }
        }
        public View AllItemsView
        {
            get { return mAllItemsView; }
        }
        public View MostRecentView
        {
            get { return mMostRecentView; }
        }
        public Query MostRecentQuery
        {
            get { return mMostRecentQuery; }
        }
        public SortedList<string, BaseColumn> Schema
        {
            get { return mSchema; }
            set { mSchema = value; }
        }
        public List<View> Views
        {
            get { return mViews; }
        }
        public List<FieldSwitch> FieldSwitches
        {
            get { return mFieldSwitches; }
            set { mFieldSwitches = value; }
        }
        public List<string> CreatedIDs
        {
            get { return mCreatedIDs; }
        }
        public List<string> UpdatedIDs
        {
            get { return mUpdatedIDs; }
        }
        public List<string> DeletedIDs
        {
            get { return mDeletedIDs; }
        }
        /// <summary>
        /// The list's categories, gathered once: the choices of its "Categories" column, else the
        /// values its items hold there ("A; B" or "A, B"). Names added to it stay with the list.
        /// </summary>
        public List<string> Categories
        {
            get
            {
                if (mCategories == null)
                {
                    mCategories = new List<string>();
                    BaseColumn column;
                    // A Choice column named Categories wins. Otherwise item values such as "Red;
                    // Blue" and "Blue, Green" give Red, Blue and Green, trimmed, with empty names
                    // and repeats dropped.
                    if (mSchema != null && mSchema.TryGetValue(cCategories, out column) && column is Choice)
                        mCategories.AddRange(((Choice)column).Choices);
                    else
                        foreach (Item item in mItems)
                            foreach (string name in (item.GetAttributeValue(cCategories) ?? "").Split(';', ','))
                                if (name.Trim().Length > 0 && !mCategories.Contains(name.Trim()))
                                    mCategories.Add(name.Trim());
                }
                return mCategories;
            }
        }
        public List<Item> Items
        {
            get { return mItems; }
        }


        public ListTypes ListType
        {
            get { return mListType; }
        }
        public BaseData ListData
        {
            get { return mListData; }
        }
        public override Uri DisplayUri
        {
            get { return mDisplayUri; }
        }
        public string WebFullUrl
        {
            get { return mWebFullUrl; }
            set { mWebFullUrl = value; }
        }
        public string WebRelativeUrl
        {
            get
            {
                // Only one leading slash is removed, so "/sites/a" becomes "sites/a".
                string s = mWebFullUrl;
                if (s.StartsWith("/"))
                    s = s.Substring(1);

                return s;
            }
        }
        public string FolderFullUrl
        {
            get
            {
                if (mDefaultViewUrl == null)
                    return "";

                // Splitting a server-relative URL gives an empty first element, which the loops
                // skip by starting at index 1.
                string[] ss = mDefaultViewUrl.Split(new char[] { '/' });

                // in the case of documents, remove the filename too
                if (mListType == ListTypes.Documents || mListType == ListTypes.Images)
                {
                    StringBuilder sb = new StringBuilder();

                    // "/sites/a/Shared Documents/Forms/AllItems.aspx" splits into six parts, and
                    // indexes 1 to 3 give "/sites/a/Shared Documents", dropping both the Forms
                    // folder and the page.
                    for (int i = 1; i < (ss.Length - 2); i++)
                        sb.Append(@"/" + ss[i]);

                    return sb.ToString();
                }
                else
                {
                    StringBuilder sb = new StringBuilder();

                    // "/sites/a/Lists/Tasks/AllItems.aspx" splits into six parts, and indexes 1 to
                    // 4 give "/sites/a/Lists/Tasks", dropping only the page.
                    for (int i = 1; i < (ss.Length - 1); i++)
                        sb.Append(@"/" + ss[i]);

                    return sb.ToString();
                }
            }
        }
        public string FolderRelativeUrl
        {
            get
            {
                // The result has no leading slash, for example "sites/a/Lists/Tasks", and is the
                // form sent as the Folder query option by readItems.
                string s = FolderFullUrl;
                if (s.StartsWith("/"))
                    s = s.Substring(1);

                return s;
            }
        }
        #endregion public properties

        #region constructors
        public List(IActivityReporter activityReporter, LoginTypes loginType, Uri uri) :
            base(activityReporter, loginType, uri)
        {
            // Leaves mListType Unknown and mListData null; build is not run here.
            mViewReadWrapperHandler = new DraraVanSharePointCallback(callback_ViewReadWrapper);
        }

        public List(IActivityReporter activityReporter, LoginTypes loginType, Uri uri, XmlNode node) :
            base(activityReporter, loginType, uri)
        {
            mViewReadWrapperHandler = new DraraVanSharePointCallback(callback_ViewReadWrapper);
            // Fills ID, title, template and URLs from the node's attributes, then derives the list
            // type and list data from the ServerTemplate value.
            build(node.Attributes);
        }

        public List(IActivityReporter activityReporter, LoginTypes loginType, Uri uri, string id) :
            base(activityReporter, loginType, uri, id)
        {
            mViewReadWrapperHandler = new DraraVanSharePointCallback(callback_ViewReadWrapper);
        }

        public List(IActivityReporter activityReporter, Site site, string id, ListTypes listType) :
            base(activityReporter, site, id)
        {
            // The caller supplies the list type, so list data is built at once without any server
            // metadata.
            mViewReadWrapperHandler = new DraraVanSharePointCallback(callback_ViewReadWrapper);
            mListType = listType;
            buildListData();
        }

        private bool serverIDIsGenericListTemplate()
        {
            return mServerTemplateID == cGenericListTemplateID;
        }
        /// <summary>
        /// Five template IDs count as task lists and all get TaskData.
        /// </summary>
        private bool serverIDIsTaskTemplate()
        {
            if (mServerTemplateID == cTaskTemplateID)
                return true;
            if (mServerTemplateID == cProjectTasksTemplateID)
                return true;
            if (mServerTemplateID == cDeliverablesTemplateID)
                return true;
            if (mServerTemplateID == cBudgetingTasksTemplateID)
                return true;
            if (mServerTemplateID == cBudgetingMilestonesTemplateID)
                return true;
            return false;
        }
        private bool serverIDIsCalendarTemplate()
        {
            return mServerTemplateID == cCalendarTemplateID;
        }
        /// <summary>
        /// Document libraries and site pages both become Documents, so both get DocumentData and
        /// the Upload.aspx create form.
        /// </summary>
        private bool serverIDIsDocumentTemplate()
        {
            if (mServerTemplateID == cDocumentTemplateID)
                return true;
            if (mServerTemplateID == cSitePagesTemplateID)
                return true;
            return false;
        }
        private bool serverIDIsImagingTemplate()
        {
            return mServerTemplateID == cImagingTemplateID;
        }

        private bool serverIDIsDiscussionTemplate()
        {
            return mServerTemplateID == cDiscussionTemplateID;
        }

        private bool serverIDIsMasterPageGallery()
        {
            return mServerTemplateID == cMasterPageGalleryTemplateID;
        }

        private bool serverIDIsAnnouncementTemplate()
        {
            return mServerTemplateID == cAnnouncementTemplateID;
        }

        private bool serverIDIsHyperlinksTemplate()
        {
            return mServerTemplateID == cHyperlinkTemplateID;
        }

        /// <summary>
        /// Two template IDs count as issue lists and both get IssuesData.
        /// </summary>
        private bool serverIDIsIssuesTemplate()
        {
            if (mServerTemplateID == cIssuesTemplateID)
                return true;
            if (mServerTemplateID == cBudgetingIssuesTemplateID)
                return true;
            return false;
        }

        private bool serverIDIsAgendaTemplate()
        {
            return mServerTemplateID == cAgendaTemplateID;
        }

        private bool serverIDIsAttendeesTemplate()
        {
            return mServerTemplateID == cAttendeesTemplateID;
        }

        private bool serverIDIsMeetingSeriesTemplate()
        {
            return mServerTemplateID == cMeetingSeriesTemplateID;
        }

        private bool serverIDIsObjectivesTemplate()
        {
            return mServerTemplateID == cObjectivesTemplateID;
        }

        private bool serverIDIsWorkspacePagesTemplate()
        {
            return mServerTemplateID == cWorkspacePagesTemplateID;
        }

        private bool serverIDIsDecisionsTemplate()
        {
            return mServerTemplateID == cDecisionsTemplateID;
        }

        private bool serverIDIsDirectionsTemplate()
        {
            return mServerTemplateID == cDirectionsTemplateID;
        }

        private bool serverIDIsThingsToBringTemplate()
        {
            return mServerTemplateID == cThingsToBringID;
        }

        private bool serverIDIsCategoriesTemplateID()
        {
            return mServerTemplateID == cCategoriesTemplateID;
        }

        private bool serverIDIsCommentsTemplateID()
        {
            return mServerTemplateID == cCommentsTemplateID;
        }

        private bool serverIDIsPostsTemplateID()
        {
            return mServerTemplateID == cPostsTemplateID;
        }

        private bool serverIDIsCirculationsTemplateID()
        {
            return mServerTemplateID == cCirculationsTemplateID;
        }

        private bool serverIDIsPhoneCallMemoTemplateID()
        {
            return mServerTemplateID == cPhoneCallMemoTemplateID;
        }

        private bool serverIDIsResourcesTemplateID()
        {
            return mServerTemplateID == cResourcesTemplateID;
        }

        private bool serverIDIsWhereaboutsTemplateID()
        {
            return mServerTemplateID == cWhereaboutsTemplateID;
        }

        private bool serverIDIsAccsrvWorkflowsHistoryTemplateID()
        {
            return mServerTemplateID == cAccsrvWorkflowsHistory;
        }

        private bool serverIDIsMacrosTemplateID()
        {
            return mServerTemplateID == cMacrosTemplateID;
        }

        private bool serverIDIsMSysASOTemplateID()
        {
            return mServerTemplateID == cMSysASOTempalteID;
        }

        private bool serverIDIsUSysApplicationLogTemplateID()
        {
            return mServerTemplateID == cUSysApplicationLogTemplateID;
        }

        #endregion constructors

        private void build(XmlAttributeCollection attributes)
        {
            Logger.EnteringMethod();
            if (attributes == null)
            {
                Logger.LogError("attributes == null");
                Logger.ExitingMethod();
            }

            // A missing attribute becomes "" in the assignments below, never null.
            XmlNode id = attributes.GetNamedItem(cID);
            XmlNode title = attributes.GetNamedItem(cTitle);
            XmlNode desc = attributes.GetNamedItem(cDescription);
            XmlNode baseType = attributes.GetNamedItem("BaseType");
            XmlNode serverTemplate = attributes.GetNamedItem("ServerTemplate");
            XmlNode version = attributes.GetNamedItem("Version");
            XmlNode defaultViewUrl = attributes.GetNamedItem("DefaultViewUrl");
            XmlNode webFullUrl = attributes.GetNamedItem("WebFullUrl");

            mID = id == null ? "" : id.Value;
            mDisplayName = title == null ? "" : title.Value;
            mDescription = desc == null ? "" : desc.Value;
            mBaseType = baseType == null ? "" : baseType.Value;
            mServerTemplateID = serverTemplate == null ? "" : serverTemplate.Value;
            mVersion = version == null ? "" : version.Value;
            mDefaultViewUrl = defaultViewUrl == null ? "" : defaultViewUrl.Value;
            mWebFullUrl = webFullUrl == null ? "" : webFullUrl.Value;

            // A DefaultViewUrl starting with '/' replaces the whole path of mUri while keeping its
            // scheme and host, so DisplayUri points at the default view page.
            if (mDefaultViewUrl != null)
                mDisplayUri = new Uri(mUri, mDefaultViewUrl);

            // Template IDs are distinct, so at most one branch matches. With no match mListType
            // keeps its prior value, which is Unknown for a freshly built list.
            if (serverIDIsGenericListTemplate())
                mListType = ListTypes.Generic;
            else if (serverIDIsTaskTemplate())
                mListType = ListTypes.Tasks;
            else if (serverIDIsDocumentTemplate())
                mListType = ListTypes.Documents;
            else if (serverIDIsCalendarTemplate())
                mListType = ListTypes.Calendar;
            else if (serverIDIsDiscussionTemplate())
                mListType = ListTypes.Discussions;
            else if (serverIDIsAnnouncementTemplate())
                mListType = ListTypes.Announcements;
            else if (serverIDIsHyperlinksTemplate())
                mListType = ListTypes.Hyperlinks;
            else if (serverIDIsIssuesTemplate())
                mListType = ListTypes.Issues;
            else if (serverIDIsMasterPageGallery())
                mListType = ListTypes.MasterPageGallery;
            else if (serverIDIsImagingTemplate())
                mListType = ListTypes.Images;
            else if (serverIDIsAgendaTemplate())
                mListType = ListTypes.Agenda;
            else if (serverIDIsAttendeesTemplate())
                mListType = ListTypes.Attendees;
            else if (serverIDIsMeetingSeriesTemplate())
                mListType = ListTypes.MeetingSeries;
            else if (serverIDIsObjectivesTemplate())
                mListType = ListTypes.Objectives;
            else if (serverIDIsWorkspacePagesTemplate())
                mListType = ListTypes.WorkspacePages;
            else if (serverIDIsDecisionsTemplate())
                mListType = ListTypes.Decisions;
            else if (serverIDIsDirectionsTemplate())
                mListType = ListTypes.Directions;
            else if (serverIDIsThingsToBringTemplate())
                mListType = ListTypes.ThingsToBring;
            else if (serverIDIsCategoriesTemplateID())
                mListType = ListTypes.Categories;
            else if (serverIDIsCommentsTemplateID())
                mListType = ListTypes.Comments;
            else if (serverIDIsPostsTemplateID())
                mListType = ListTypes.Posts;
            else if (serverIDIsCirculationsTemplateID())
                mListType = ListTypes.Circulations;
            else if (serverIDIsPhoneCallMemoTemplateID())
                mListType = ListTypes.PhoneCallMemo;
            else if (serverIDIsResourcesTemplateID())
                mListType = ListTypes.Resources;
            else if (serverIDIsWhereaboutsTemplateID())
                mListType = ListTypes.Whereabouts;
            else if (serverIDIsAccsrvWorkflowsHistoryTemplateID())
                mListType = ListTypes.AccsrvWorkflowsHistory;
            else if (serverIDIsMacrosTemplateID())
                mListType = ListTypes.Macros;
            else if (serverIDIsMSysASOTemplateID())
                mListType = ListTypes.MSysASO;
            else if (serverIDIsUSysApplicationLogTemplateID())
                mListType = ListTypes.USysApplicationsLog;

            // Must run after the type is known, since the data class is chosen from mListType.
            buildListData();
            Logger.ExitingMethod();
        }
        private void buildListData()
        {
            // Only nine list types get their own data class. Generic, Unknown and every other type
            // get a plain BaseData.
            if (mListType == ListTypes.Tasks)
                mListData = new TaskData();
            else if (mListType == ListTypes.Documents)
                mListData = new DocumentData();
            else if (mListType == ListTypes.Calendar)
                mListData = new CalendarData();
            else if (mListType == ListTypes.Discussions)
                mListData = new DiscussionData();
            else if (mListType == ListTypes.Announcements)
                mListData = new AnnouncementData();
            else if (mListType == ListTypes.Hyperlinks)
                mListData = new HyperlinksData();
            else if (mListType == ListTypes.Issues)
                mListData = new IssuesData();
            else if (mListType == ListTypes.MasterPageGallery)
                mListData = new MasterPageGalleryData();
            else if (mListType == ListTypes.Images)
                mListData = new ImagingData();
            else
                mListData = new BaseData();
        }

        /// <summary>
        /// Always reports failure: it sets mSuccess to false and returns false without contacting
        /// the server.
        /// </summary>
        public bool Publish()
        {
            mSuccess = false;
            return false;
        }

        private void initializeCAML(string viewID, StringBuilder sb)
        {
            Logger.EnteringMethod();
            // Opens the Batch element, which writeItems closes. ViewName carries the view's ID, or
            // "" when there is no view. With OnError set to Continue, each Method gets its own
            // Result, and callback_UpdateListItemsCompleted checks those results one by one.
            sb.Append(@"<?xml version=""1.0"" encoding=""UTF-8""?>");
            sb.AppendFormat(@"<Batch OnError=""Continue"" PreCalc=""TRUE"" ListVersion=""0"" ViewName=""{0}"">", viewID);
            Logger.ExitingMethod();
        }

        private void appendCAML(StringBuilder sb, Item item, int counter, string cmd)
        {
            // One Method an item, as an Item sends its own: the ID field ("New" for a new item),
            // then each of the item's values of a column of this list.
            sb.AppendFormat(@"<Method ID=""{0}"" Cmd=""{1}""><Field Name=""ID"">{2}</Field>", counter, cmd,
                cmd == "New" ? "New" : System.Security.SecurityElement.Escape(item.ID));
            // Keys not in mSchema are left out, so the schema must already be loaded. That is why
            // Create and Write queue readSchema before their write step whenever the schema is
            // empty.
            foreach (KeyValuePair<string, string> kvp in item.KeyValuePairs)
                if (kvp.Key != "ID" && mSchema.ContainsKey(kvp.Key))
                    sb.AppendFormat(@"<Field Name=""{0}"">{1}</Field>", System.Security.SecurityElement.Escape(kvp.Key),
                        System.Security.SecurityElement.Escape(kvp.Value));
            sb.Append(@"</Method>");
        }

        /// <summary>
        /// Compares the server copy and the new copy of one item field by field. Only switches with
        /// FromService or ToService are checked, and values are compared as strings under the
        /// switch's SPName, so null and "" count as different. Any difference returns true, and
        /// Message ends up naming the last differing field.
        /// </summary>
        private bool needsUpdate(Item spItem, Item item, List<FieldSwitch> fieldSwitches)
        {
            Logger.EnteringMethod();
            bool needsUpdate = false;

            foreach (FieldSwitch fieldSwitch in fieldSwitches)
            {
                if (!fieldSwitch.FromService && !fieldSwitch.ToService)
                    continue;

                string spValue = spItem.GetAttributeValue(fieldSwitch.SPName);
                string itemValue = item.GetAttributeValue(fieldSwitch.SPName);

                if (spValue == itemValue)
                    continue;

                Message = "Updating " + fieldSwitch.DisplayName;
                needsUpdate = true;
            }

            return Logger.ExitingMethod(needsUpdate);
        }

        private void writeItems(StringBuilder sb)
        {
            // Closes the Batch element opened by initializeCAML and sends it as one
            // UpdateListItems call for this list's ID.
            sb.Append(@"</Batch>");

            Lists lists = new Lists();
            setAuthentication(lists);
            lists.Url = generateURL(mUri, cWSSListsASMX);
            lists.Proxy = generateProxy();
            lists.UpdateListItemsCompleted += new DraraVan.WSSLists.UpdateListItemsCompletedEventHandler(callback_UpdateListItemsCompleted);
            try
            {
                // The proxy takes an XmlNode, so the text is parsed first. Text that is not
                // well-formed XML throws here and ends in the general catch, and nothing is sent.
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(sb.ToString());
                lists.UpdateListItemsAsync(mID, doc.DocumentElement, getListAsyncID());
            }
            catch (WebException e)
            {
                DraraVan.Utilities.Logger.LogException(e);
                // A failure to start the call produces no completion callback, so WriteCompleted
                // is not raised for this batch. Only a not-authorized WebException also clears
                // mIsAuthorized and sets Message.
                if (IsNotAuthorizedException(e))
                {
                    mIsAuthorized = false;
                    Message = e.Message;
                }
            }
            catch (Exception e)
            {
                DraraVan.Utilities.Logger.LogException(e);
                return;
            }
            finally
            {
                if (lists != null)
                {
                    lists.Dispose();
                    lists = null;
                }
            }
        }

        private void beginPackage(string viewID, StringBuilder sb, int counter)
        {
            sb.Append(@"<?xml version=""1.0"" encoding=""UTF-8""?>");
            sb.AppendFormat(@"<Batch OnError=""Continue"" PreCalc=""TRUE"" ListVersion=""0"" ViewName=""{0}"">", viewID);
            sb.AppendFormat(@"<Method ID=""{0}"" Cmd=""{1}"">", counter.ToString(), "Update");
        }
        private void endPackage(StringBuilder sb)
        {
            sb.Append(@"</Method>");
            sb.Append(@"</Batch>");
        }

        private void createItems(View view, List<Item> items, List<FieldSwitch> fieldSwitches)
        {
            string viewID = view == null ? "" : view.ID;
            StringBuilder CAML = new StringBuilder(10000);
            // counter is raised before each append, so Method IDs in a batch run from 2 to 101.
            // The batch is sent when the 100th item brings counter to 101, and the next batch
            // starts again at 2.
            int counter = 1;
            initializeCAML(viewID, CAML);

            Hashtable itemByID = new Hashtable();
            foreach (Item item in this.mItems)
                itemByID[item.ID] = item;

            foreach (Item item in items)
            {
                counter++;
                Message = "Creating item: " + item.DisplayName;
                appendCAML(CAML, item, counter, "New");

                // Batches are sent once more than 100 items have been added, the rest after the
                // last item; WriteCompleted follows each batch.
                if (counter <= 100)
                    continue;

                writeItems(CAML);
                CAML = new StringBuilder(10000);
                initializeCAML(viewID, CAML);
                counter = 1;
            }
            // Sent even when it holds no Method, for example with no items or exactly 100, so
            // WriteCompleted still follows the final batch.
            writeItems(CAML);
        }

        /// <summary>
        /// Sends an Update Method for each given item that has a server copy in mItems and differs
        /// from it in a switched field, batched the same way as createItems.
        /// </summary>
        private void updateItems(View view, List<Item> items, List<FieldSwitch> fieldSwitches)
        {
            string viewID = view == null ? "" : view.ID;
            StringBuilder CAML = new StringBuilder(10000);
            int counter = 1;
            initializeCAML(viewID, CAML);

            // Indexes the items from the last read by ID. A later item with a repeated ID replaces
            // the earlier one.
            Hashtable itemByID = new Hashtable();
            foreach (Item item in this.mItems)
                itemByID[item.ID] = item;

            foreach (Item item in items)
            {
                Item spItem = null;
                if (itemByID.ContainsKey(item.ID))
                    spItem = itemByID[item.ID] as Item;

                // Items with no server copy are logged and skipped without using up a Method ID.
                if (spItem == null)
                {
                    Logger.LogMessage("No SharePoint item found for: " + item.DisplayName + ", Item ID: " + item.ID);
                    continue;
                }

                // Unchanged items are skipped without raising counter, so only changed items count
                // toward the 100-item batch size.
                if (!needsUpdate(spItem, item, fieldSwitches))
                    continue;

                counter++;
                Message = "Updating item: " + item.DisplayName;
                appendCAML(CAML, item, counter, "Update");

                if (counter <= 100)
                    continue;

                writeItems(CAML);
                CAML = new StringBuilder(10000);
                initializeCAML(viewID, CAML);
                counter = 1;
            }
            // Sent even when no item needed updating, so a caller always gets at least one
            // WriteCompleted.
            writeItems(CAML);
        }

        //
        // to create items you must supply a view that matches the schema
        public bool Create(View view, List<Item> items, List<FieldSwitch> fieldSwitches)
        {
            mSuccess = true;
            mCancelled = false;

            mActions.Clear();

            // read the schema only if
            // we haven't successfully done it earlier
            if (mSchema == null || mSchema.Count == 0)
            {
                Action<List> action1 = delegate(List l) { l.readSchema(); };
                mActions.Enqueue(action1);
            }

            Action<List> action2 = delegate(List l) { l.createItems(view, items, fieldSwitches); };
            mActions.Enqueue(action2);
            // Only the first step runs now. When readSchema was queued, its callback runs
            // createItems. The method returns true at once, and the outcome arrives through
            // WriteCompleted and mSuccess.
            mActions.Dequeue()(this);

            return true;
        }

        /// <summary>
        /// Searches only top-level items, not SubItems, and returns the first match by exact ID, or
        /// null.
        /// </summary>
        public Item FindItem(string id)
        {
            foreach (Item item in mItems)
            {
                if (item.ID != id)
                    continue;

                return item;
            }

            return null;
        }
        // treat the itesm from the sp as the items and the current items as the new
        // values.
        public bool Synchronize(View view, List<Item> items, List<FieldSwitch> fieldSwitches)
        {
            mSuccess = true;

            // Unlike Create and Write, mCancelled is left as it is here.
            mActions.Clear();
            // read the schema only if
            // we haven't successfully done it earlier
            if (mSchema == null || mSchema.Count == 0)
            {
                Action<List> action1 = delegate(List l) { l.readSchema(); };
                mActions.Enqueue(action1);
            }

            // The fresh read replaces mItems with the server's current rows, so updateItems
            // compares against them. The Folder option still follows mReadItemsIsRecursive from
            // the last Read, whatever argument is passed here.
            Action<List> action2 = delegate(List l) { l.readItems(view, true); };
            mActions.Enqueue(action2);

            // Runs last, from callback_GetListItemsCompleted, and raises WriteCompleted per batch.
            // ReadCompleted is not raised, because this step was still queued when the read
            // finished.
            Action<List> actionFinal = delegate(List l) { l.updateItems(view, items, fieldSwitches); };
            mActions.Enqueue(actionFinal);
            mActions.Dequeue()(this);

            return true;
        }

        // to write items you basically send a cross between a view and a schema
        // suitable for UpdateListItems.
        // this class will run to first get the schema, then do the update.
        public bool Write(View view, List<Item> items, List<FieldSwitch> fieldSwitches)
        {
            mSuccess = true;
            mCancelled = false;

            mActions.Clear();
            // read the schema only if
            // we haven't successfully done it earlier
            if (mSchema == null || mSchema.Count == 0)
            {
                Action<List> action1 = delegate(List l) { l.readSchema(); };

                mActions.Enqueue(action1);
            }

            // Compares against mItems as last read; unlike Synchronize, no fresh read is queued.
            Action<List> action2 = delegate(List l) { l.updateItems(view, items, fieldSwitches); };

            mActions.Enqueue(action2);
            mActions.Dequeue()(this);

            return true;
        }

        /// <summary>
        /// this function will get all the views for this list.  an alternative is to use ReadSiteViews
        /// to get all the views you will ever need at one time in a central repository.
        /// </summary>
        /// <returns></returns>
        public bool ReadViews()
        {
            mSuccess = true;

            mActions.Clear();

            // readViews' callback finds the queue empty and raises ReadViewsCompleted.
            Action<List> action1 = delegate(List l) { l.readViews(); };
            mActions.Enqueue(action1);
            mActions.Dequeue()(this);

            return true;
        }
        private bool readViews()
        {
            Logger.EnteringMethod();
            Message = "Read Views";
            mSuccess = true;

            // Returns false on both paths; callers learn the outcome from ReadViewsCompleted and
            // mSuccess.
            DraraVan.WSSViews.Views viewService = new DraraVan.WSSViews.Views();
            setAuthentication(viewService);
            viewService.Url = generateURL(mUri, cWSSViewsASMX);
            viewService.Proxy = generateProxy();
            // The completion handler fills mViews and mDefaultView, then either continues the
            // queue or raises ReadViewsCompleted.
            viewService.GetViewCollectionCompleted += new GetViewCollectionCompletedEventHandler(callback_GetViewCollectionCompleted);
            try
            {
                viewService.GetViewCollectionAsync(mID, getListAsyncID());
            }
            catch (Exception e)
            {
                Logger.LogException(e);
                if (e.InnerException != null)
                    Logger.LogException(e.InnerException);

                mSuccess = false;
                return false;
            }
            finally
            {
                if (viewService != null)
                {
                    viewService.Dispose();
                    viewService = null;
                }
            }

            return false;
        }

        /// <summary>
        /// Same request as readViews, but its callback also picks the all-items view into
        /// mAllItemsView. It never raises ReadViewsCompleted and only continues the queue.
        /// </summary>
        private bool readViewsForDefaultCalendarItemGet()
        {
            Logger.EnteringMethod();
            Message = "Read Views";
            mSuccess = true;

            DraraVan.WSSViews.Views viewService = new DraraVan.WSSViews.Views();
            setAuthentication(viewService);
            viewService.Url = generateURL(mUri, cWSSViewsASMX);
            viewService.Proxy = generateProxy();
            viewService.GetViewCollectionCompleted += new GetViewCollectionCompletedEventHandler(callback_CalendarSpecialCase_GetViewCollectionCompleted);
            try
            {
                viewService.GetViewCollectionAsync(mID, getListAsyncID());
            }
            catch (Exception e)
            {
                Logger.LogException(e);
                if (e.InnerException != null)
                    Logger.LogException(e.InnerException);

                mSuccess = false;
                return false;
            }
            finally
            {
                if (viewService != null)
                {
                    viewService.Dispose();
                    viewService = null;
                }
            }

            return false;
        }

        private void readViewWrapper(View view)
        {
            // The handler is detached again in callback_ViewReadWrapper, so later reads of the
            // same View do not trigger another item read.
            view.ReadCompleted += mViewReadWrapperHandler;
            view.Read(mFieldSwitches);
        }

        /// <summary>
        /// Fetches one item by numeric ID within the given folder, outside the action queue. The
        /// row limit is "1", and the fields are the required columns plus the schema's text
        /// columns. The return value reflects only whether the call started, and mSuccess is not
        /// reset first.
        /// </summary>
        public bool GetItem(string path, string id)
        {
            Message = "GetItem";
            Lists listService = new Lists();
            setAuthentication(listService);
            listService.Url = generateURL(mUri, cWSSListsASMX);
            listService.Proxy = generateProxy();
            listService.GetListItemsCompleted += new GetListItemsCompletedEventHandler(callback_GetListItemCompleted);

            string query = string.Format(@"<Where><Eq><FieldRef Name='ID' /><Value Type='Integer'>{0}</Value></Eq></Where>", id);
            string viewFields = ensureBaseColumns("");
            string queryOptions = @"<Folder>" + path + "</Folder>";
            try
            {
                listService.GetListItemsAsync(mID, @"", generateNode("Query", query), generateNode("ViewFields", viewFields), "1", generateNode("QueryOptions", queryOptions), "", getListAsyncID());
            }
            catch (Exception e)
            {
                Logger.LogException(e);
                if (e.InnerException != null)
                    Logger.LogException(e.InnerException);

                mSuccess = false;
            }
            finally
            {
                if (listService != null)
                {
                    listService.Dispose();
                    listService = null;
                }
            }

            // The item itself arrives through GetItemCompleted.
            return mSuccess;
        }

        public bool Read(DateTime modifiedAfter)
        {
            // Always returns false and changes no state.
            return false;
        }
        public bool Read(bool isRecursive)
        {
            // Unlike the other read paths, the queue is not cleared here, so this read is appended
            // behind any steps still pending.
            if (mListType == ListTypes.Calendar)
            {
                // mAllItemsView is read when the step runs, after the calendar view callback has
                // set it, not when the step is queued.
                Action<List> action = delegate(List l) { l.readItems(mAllItemsView, isRecursive); };
                mActions.Enqueue(action);

                return readViewsForDefaultCalendarItemGet();
            }
            else
                return Read(mDefaultView, isRecursive);
        }

        public bool Read(View view, bool isRecursive)
        {
            Message = "Read with View";
            // The schema step below is queued unconditionally, so this path always rereads the
            // schema even when one is already loaded.
            initializeCallStates();
            mMostRecentView = view; mMostRecentQuery = null;
            mReadItemsIsRecursive = isRecursive;

            // Cleared so a failed read leaves no stale items; callback_GetListItemsCompleted
            // clears again before parsing.
            mItems.Clear();

            mActions.Clear();

            Action<List> action1 = delegate(List l) { l.readSchema(); };
            mActions.Enqueue(action1);

            if (mListType == ListTypes.Calendar)
            {
                if (view != null)
                {
                    // The view reads its own definition first, and callback_ViewReadWrapper then
                    // reads the items. Nothing else is queued, so the items callback finds the
                    // queue empty and raises ReadCompleted.
                    Action<List> action3 = delegate(List l) { l.readViewWrapper(view); };
                    mActions.Enqueue(action3);
                }
                else
                {
                    // With no view, a calendar first finds its all-items view, and the next step
                    // reads through it.
                    Action<List> actionViews = delegate(List l) { l.readViewsForDefaultCalendarItemGet(); };
                    mActions.Enqueue(actionViews);

                    Action<List> action2 = delegate(List l) { l.readItems(mAllItemsView, isRecursive); };
                    mActions.Enqueue(action2);
                }
            }
            else
            {
                if (view != null)
                {
                    Action<List> action3 = delegate(List l) { l.readViewWrapper(view); };
                    mActions.Enqueue(action3);
                }
                else
                {
                    // readViews fills mViews and mDefaultView. The readItems step still gets the
                    // null view passed in, so it sends no view ID, query or field list of its own.
                    Action<List> actionViews = delegate(List l) { l.readViews(); };
                    mActions.Enqueue(actionViews);

                    Action<List> action2 = delegate(List l) { l.readItems(view, isRecursive); };
                    mActions.Enqueue(action2);
                }
            }

            mActions.Dequeue()(this);

            return true;
        }

        public bool Read(Query query)
        {
            Message = "Read with Query";
            initializeCallStates();
            mMostRecentView = null; mMostRecentQuery = query;
            // Assumes query is non-null, since its IsRecursive is read here.
            mReadItemsIsRecursive = query.IsRecursive;

            mItems.Clear();

            mActions.Clear();

            // read the schema only if
            // we haven't successfully done it earlier
            if (mSchema == null || mSchema.Count == 0)
            {
                Action<List> action1 = delegate(List l) { l.readSchema(); };
                mActions.Enqueue(action1);
            }

            // Emails are resolved before readItems, so the predicates hold user names by the time
            // ToInnerCaml builds the query.
            if (query.EmailsInPredicates)
            {
                Action<List> aio = delegate(List l) { l.emailsToIDs(query); };
                mActions.Enqueue(aio);
            }

            // readItems(Query) sends mAllItemsView's ID as the view name, and for calendars that
            // view is found here first.
            if (mListType == ListTypes.Calendar)
            {
                Action<List> actionViews = delegate(List l) { l.readViewsForDefaultCalendarItemGet(); };
                mActions.Enqueue(actionViews);
            }

            Action<List> action2 = delegate(List l) { l.readItems(query); };
            mActions.Enqueue(action2);


            mActions.Dequeue()(this);

            // Reflects only whether the first step started; the items arrive with ReadCompleted.
            return mSuccess;
        }

        public bool ReadSchema()
        {
            initializeCallStates();
            // Runs immediately, not through the queue, so any pending steps still run when GetList
            // completes and ReadSchemaCompleted is then not raised.
            readSchema();

            return mSuccess;
        }

        private void readSchema()
        {
            Logger.EnteringMethod();
            Lists listService = new Lists();
            setAuthentication(listService);
            listService.Url = generateURL(mUri, cWSSListsASMX);
            listService.Proxy = generateProxy();
            listService.GetListCompleted += new GetListCompletedEventHandler(callback_GetListCompleted);
            try
            {
                // If starting the call throws, no completion callback comes, so queued steps after
                // this one do not run and no completion event is raised.
                listService.GetListAsync(mID, getListAsyncID());
            }
            catch (Exception e)
            {
                Logger.LogException(e);
                if (e.InnerException != null)
                    Logger.LogException(e.InnerException);

                mSuccess = false;
            }
            finally
            {
                if (listService != null)
                {
                    listService.Dispose();
                    listService = null;
                }
            }
        }

        /// <summary>
        /// convert a set of emails into a user ids and an associated dispplay name
        /// </summary>
        /// <param name="query"></param>
        private void emailsToIDs(Query query)
        {
            Logger.EnteringMethod();
            UserGroup userGroupService = new UserGroup();
            setAuthentication(userGroupService);
            userGroupService.Url = generateURL(mUri, cWSSUserGroupASMX);
            userGroupService.Proxy = generateProxy();
            userGroupService.GetUserLoginFromEmailCompleted += new GetUserLoginFromEmailCompletedEventHandler(callback_GetUserLoginFromEmailCompleted);
            try
            {
                XmlDocument doc = new XmlDocument();
                // Builds a Users element with one User child per predicate email, the form the
                // GetUserLoginFromEmail call takes.
                XmlNode n = doc.CreateNode(XmlNodeType.Element, "Users", "");

                StringBuilder sb = new StringBuilder();

                foreach (string email in query.PredicateEmails)
                    sb.AppendFormat(@"<User Email='{0}'/>", email);

                n.InnerXml = sb.ToString();

                userGroupService.GetUserLoginFromEmailAsync(n, getListAsyncID());
            }
            catch (Exception e)
            {
                Logger.LogException(e);
                if (e.InnerException != null)
                    Logger.LogException(e.InnerException);

                mSuccess = false;
            }
            finally
            {
                if (userGroupService != null)
                {
                    userGroupService.Dispose();
                    userGroupService = null;
                }
            }
        }

        /// <summary>
        /// Returns viewFields followed by a FieldRef for each required column, then each text
        /// column of the schema not already required. For example, with required Title and schema
        /// columns Body (text), Created (not text) and Title (text), "" becomes "&lt;FieldRef
        /// Name='Title' /&gt;&lt;FieldRef Name='Body' /&gt;".
        /// </summary>
        private string ensureBaseColumns(string viewFields)
        {
            StringBuilder view_Fields = new StringBuilder();
            
            if (mListData != null)
            {
                foreach (string cn in mListData.RequiredColumnNames)
                    view_Fields.AppendFormat(@"<FieldRef Name='{0}' />", cn);
            }
            if (mSchema != null)
            {
                foreach (KeyValuePair<string, BaseColumn> kp in mSchema)
                {
                    if (kp.Value.IsText)
                    {
                        if (mListData == null || !mListData.RequiredColumnNames.Contains(kp.Value.Name))
                            view_Fields.AppendFormat(@"<FieldRef Name='{0}' />", kp.Value.Name);
                    }
                }
            }

            return viewFields + view_Fields.ToString();
        }

        private bool readItems(string viewID, string query, string viewFields, string queryOptions)
        {
            Message = "read Items";
            Lists listService = new Lists();
            setAuthentication(listService);
            listService.Url = generateURL(mUri, cWSSListsASMX);
            listService.Proxy = generateProxy();
            listService.GetListItemsCompleted += new GetListItemsCompletedEventHandler(callback_GetListItemsCompleted);

            viewFields = ensureBaseColumns(viewFields);

            try
            {
                // Asks for at most 10000 rows. An empty view ID sends "" rather than null.
                listService.GetListItemsAsync(mID, viewID == null ? "" : viewID, generateNode("Query", query), generateNode("ViewFields", viewFields), "10000", generateNode("QueryOptions", queryOptions), "", getListAsyncID());
                return mSuccess;
            }
            catch (Exception e)
            {
                Logger.LogException(e);
                if (e.InnerException != null)
                    Logger.LogException(e.InnerException);

                // Raising ReadCompleted here tells the caller about a call that never started,
                // since no completion callback will come.
                mSuccess = false;

                if (ReadCompleted != null)
                    ReadCompleted(this);

                return mSuccess;
            }
            finally
            {
                if (listService != null)
                {
                    listService.Dispose();
                    listService = null;
                }
            }
        }

        private bool readItems(View view, bool isRecursive)
        {
            Message = "read Items with view";
            string id = "";
            string query = "";
            string viewFields = "";
            string queryOptions = "";

            // The Folder option is decided by the field set in Read, not by the isRecursive
            // argument.
            if (mReadItemsIsRecursive)
            {
                // An AbsolutePath longer than "/" means the site sits below the server root, so
                // the folder is named by its path relative to the server.
                if (this.mUri.AbsolutePath.Length > 1)
                    queryOptions = @"<Folder>" + FolderRelativeUrl + @"</Folder>";
                else
                    queryOptions = @"<Folder></Folder>";
            }


            // With no view, empty strings are passed and ensureBaseColumns alone supplies the
            // field list.
            if (view != null)
            {
                id = view.ID;
                query = view.Query;
                viewFields = view.Fields;
            }

            return readItems(id, query, viewFields, queryOptions);
        }

        private bool readItems(Query query)
        {
            Message = "read Items with query";
            // Every predicate must name a column in the schema. Otherwise the read stops here,
            // Message names the column, and ReadCompleted fires with no server call.
            foreach (Predicate p in query.Predicates)
            {
                if (!mSchema.ContainsKey(p.Name))
                {
                    Message = "Predicate " + p.Name + " is not in list schema";
                    if (ReadCompleted != null)
                        ReadCompleted(this);

                    return false;
                }
            }

            string id = "";
            string innerQuery = "";
            string viewFields = "";
            string queryOptions = "";

            if (query.IsRecursive)
            {
                if (this.mUri.AbsolutePath.Length > 1)
                    queryOptions = @"<Folder>" + FolderRelativeUrl + @"</Folder>";
                else
                    queryOptions = @"<Folder></Folder>";
            }


            if (query != null)
            {
                // Only the predicates in CAML form and the base columns are sent; keywords and
                // predicate exclusions are applied after the rows come back.
                id = mAllItemsView != null ? mAllItemsView.ID : "";
                innerQuery = query.ToInnerCaml();
                viewFields = "";
            }

            return readItems(id, innerQuery, viewFields, queryOptions);
        }

        private void parseGetListItemsResult(XmlNode result)
        {
            Logger.EnteringMethod();
            // Only container items are recorded, keyed by FileReference, so rows can be attached
            // under a container seen earlier.
            Dictionary<string, Item> itemsByFileReference = new Dictionary<string, Item>();
            Item parentItem = null;

            List<XmlNode> rows = getRows(result);
            foreach (XmlNode node in rows)
            {
                Item item = new Item(mActivityReporter, this, node);

                if (mMostRecentQuery == null)
                {
                    // this is a helper to determine which items are sub-items
                    parentItem = itemsByFileReference.ContainsKey(item.ParentFileReference) ? itemsByFileReference[item.ParentFileReference] : null;

                    if (parentItem == null)
                        mItems.Add(item);
                    else 
                        parentItem.SubItems.Add(item);

                    // Dictionary.Add throws on a repeated FileReference, and the items callback
                    // catches that as a failed read.
                    if (item.CanContainSubItems)
                        itemsByFileReference.Add(item.FileReference, item);                
                }
                else 
                    mItems.Add(item);
            }

            if (mMostRecentQuery != null)
            {
                handleQueryKeywords();
                // After the keyword filter, any item that one of the query's predicates excludes,
                // judged on the item's own value for that predicate's column, is removed.
                mItems.RemoveAll(item => mMostRecentQuery.Predicates.Exists(p => p.Excludes(item.GetAttributeValue(p.Name))));
            }

            Logger.ExitingMethod();
        }

        private void parseViewCollection(XmlNode result)
        {
            Logger.EnteringMethod();
            mViews.Clear();

            // Views whose parsing failed are skipped, and the earlier contents of mViews are gone
            // either way.
            foreach (XmlNode vNode in result)
            {
                View v = new View(mActivityReporter, this, vNode);

                if (!v.Success)
                    continue;

                if (v.DisplayUrl == mDefaultViewUrl)
                {
                    mDefaultView = v;
                    v.IsDefault = true;
                }
                mViews.Add(v);
            }

            Logger.ExitingMethod();
        }

        private void applyKeyword(string keyword, bool include)
        {
            // Matches are collected first and removed afterwards, because removing from mItems
            // while enumerating it would throw.
            List<Item> itemsToRemove = new List<Item>();

            foreach (Item item in mItems)
            {
                if (!include)
                {
                    if (item.IncludesKeyword(keyword))
                        itemsToRemove.Add(item);
                }
                else
                {
                    if (!item.IncludesKeyword(keyword))
                        itemsToRemove.Add(item);
                }
            }

            foreach (Item removePart in itemsToRemove)
                mItems.Remove(removePart);
        }

        private void handleQueryKeywords()
        {
            if (mMostRecentQuery == null)
                return;

            if (mMostRecentQuery.Keywords == null || mMostRecentQuery.Keywords.Length == 0)
                return;

            // Splits on single spaces. "+x" and a bare "x" keep only items that include x, and
            // "-x" removes items that include x. For example, "report -draft" keeps items with
            // "report" and then drops those with "draft".
            string[] keywords = mMostRecentQuery.Keywords.Split(new char[] { ' ' });
            foreach (string s in keywords)
            {
                bool include = true;
                string keyword = s;
                if (keyword.StartsWith("+"))
                    keyword = keyword.Substring(1);
                else if (keyword.StartsWith("-"))
                {
                    include = false;
                    keyword = keyword.Substring(1);
                }

                applyKeyword(keyword, include);
            }
        }

        #region callbacks
        private void callback_GetUserLoginFromEmailCompleted(object sender, GetUserLoginFromEmailCompletedEventArgs e)
        {
            try
            {
                // Maps each email to a display name. Nodes lacking either attribute are skipped,
                // and for a repeated email the first display name wins.
                SortedList<string, string> userIDs = new SortedList<string, string>();

                XmlNode root = e.Result;
                foreach (XmlNode node in root)
                {
                    XmlNode email = node.Attributes.GetNamedItem("Email");
                    XmlNode displayName = node.Attributes.GetNamedItem("DisplayName");

                    if (email == null || displayName == null || userIDs.ContainsKey(email.Value))
                        continue;

                    userIDs.Add(email.Value, displayName.Value);
                }

                mMostRecentQuery.ReplaceEmails(userIDs);
            }
            catch (Exception ex)
            {
                mSuccess = false;
                // Reading e.Result rethrows a failed call's error wrapped as the inner exception,
                // which is why the inner exception is examined here.
                if (ex.InnerException is WebException)
                {
                    Message = ex.InnerException.Message;
                    Logger.LogException(ex.InnerException);
                    if (IsNotAuthorizedException(ex.InnerException as WebException))
                    {
                        mIsAuthorized = false;
                        Message += "\r\n\r\nThis can occur when you use email addresses in your filters but do not have sufficient " +
                            "access to SharePoint to get additional user information.";
                    }
                }
                else
                {
                    Message = ex.Message;
                    Logger.LogException(ex);
                }
            }

            // The chain continues even after a failure, so the query is read with whatever emails
            // were replaced. Message becomes cDone after the next step has started, overwriting
            // the message that step set.
            if (mActions.Count > 0)
                mActions.Dequeue()(this);

            if (mSuccess)
                Message = cDone;
        }

        private void callback_GetViewCollectionCompleted(object sender, GetViewCollectionCompletedEventArgs e)
        {
            try
            {
                parseViewCollection(e.Result);
            }
            catch (WebException we)
            {
                mSuccess = false;
                Logger.LogException(we);
            }
            catch (Exception ex)
            {
                mSuccess = false;
                Logger.LogException(ex);
            }

            // A queued follow-up step suppresses ReadViewsCompleted; only the end of a chain
            // raises it.
            if (mActions.Count > 0)
            {
                mActions.Dequeue()(this);
                return;
            }

            if (ReadViewsCompleted != null)
                ReadViewsCompleted(this);

            if (mSuccess)
                Message = cDone;
        }


        private void callback_GetViewCollectionCompleted_AndReadItems(object sender, GetViewCollectionCompletedEventArgs e)
        {
            try
            {
                parseViewCollection(e.Result);
                Read(DefaultView, true);
            }
            catch (WebException we)
            {
                mSuccess = false;
                Logger.LogException(we);
            }
            catch (Exception ex)
            {
                mSuccess = false;
                Logger.LogException(ex);
            }
        }

        private void callback_CalendarSpecialCase_GetViewCollectionCompleted(object sender, GetViewCollectionCompletedEventArgs e)
        {
            try
            {
                parseViewCollection(e.Result);
                // Takes the first view whose DisplayUrl ends in AllItems.aspx. With none,
                // mAllItemsView keeps its earlier value, which is null on a fresh list.
                foreach (View view in Views)
                    if(view.DisplayUrl.EndsWith(cAllItems))
                    {
                        mAllItemsView = view;
                        break;
                    }
            }
            catch (WebException we)
            {
                mSuccess = false;
                Logger.LogException(we);
            }
            catch (Exception ex)
            {
                mSuccess = false;
                Logger.LogException(ex);
            }

            // No event is raised here even when the queue is empty; the following readItems step
            // raises ReadCompleted.
            if (mActions.Count > 0)
                mActions.Dequeue()(this);
        }

        private void callback_GetListCompleted(object sender, GetListCompletedEventArgs e)
        {
            XmlNode result = null;
            try
            {
                result = e.Result;
                // Order matters: field switches are built from the schema just parsed. If an
                // earlier step throws, the later ones do not run and _lastGetDateTime is not
                // updated.
                buildTimeZone(result);
                buildSchema(result);
                buildFieldSwitches();
                _lastGetDateTime = DateTime.Now;
            }
            catch (Exception ex)
            {
                mSuccess = false;
                Logger.LogException(ex);
                if (ex.InnerException != null)
                    Logger.LogException(ex.InnerException);
            }

            // While steps remain, ReadSchemaCompleted is held back; it is raised only when the
            // schema read ends a chain.
            if (mActions.Count > 0)
            {
                mActions.Dequeue()(this);
                return;
            }


            if (ReadSchemaCompleted != null)
                ReadSchemaCompleted(this);

            if (mSuccess)
                Message = cDone;
        }

        private void callback_GetListItemCompleted(object sender, GetListItemsCompletedEventArgs e)
        {
            Item item = null;
            try
            {
                List<XmlNode> rows = getRows(e.Result);
                // Only the first row is used; with no rows item stays null and the event still
                // fires.
                foreach (XmlNode node in rows)
                {
                    item = new Item(mActivityReporter, this, node);
                    break;
                }
            }
            catch (Exception ex)
            {
                mSuccess = false;
                Logger.LogException(ex);
                if (ex.InnerException != null)
                    Logger.LogException(ex.InnerException);
            }

            if (GetItemCompleted != null)
                GetItemCompleted(this, item);

            if (mSuccess)
                Message = cDone;
        }

        private void callback_GetListItemsCompleted(object sender, GetListItemsCompletedEventArgs e)
        {
            try
            {
                // mItems is cleared again, so this result replaces, rather than adds to, earlier
                // items.
                mItems.Clear();
                parseGetListItemsResult(e.Result);
                _lastReadDateTime = DateTime.Now;
            }
            catch (Exception ex)
            {
                mSuccess = false;
                Logger.LogException(ex);
                if (ex.InnerException != null)
                    Logger.LogException(ex.InnerException);
            }

            // A step queued after the read, such as Synchronize's updateItems, runs with the fresh
            // items, and ReadCompleted is then not raised.
            if (mActions.Count > 0)
            {
                mActions.Dequeue()(this);
                return;
            }

            if (ReadCompleted != null)
                ReadCompleted(this);

            if (mSuccess)
                Message = cDone;
        }

        /// <summary>
        /// Runs once per sent batch and never continues the queue. A refused Method leaves mSuccess
        /// false for every later batch, and Message shows the last error seen.
        /// </summary>
        private void callback_UpdateListItemsCompleted(object sender, UpdateListItemsCompletedEventArgs e)
        {
            try
            {
                // Each Result answers one Method; an error code other than 0 is a refused one.
                foreach (XmlNode result in e.Result.ChildNodes)
                    if (result["ErrorCode"] != null && result["ErrorCode"].InnerText != "0x00000000")
                    {
                        mSuccess = false;
                        Message = result["ErrorText"] == null ? result["ErrorCode"].InnerText : result["ErrorText"].InnerText;
                    }
            }
            catch (Exception ex)
            {
                mSuccess = false;
                Message = ex.InnerException == null ? ex.Message : ex.InnerException.Message;
                Logger.LogException(ex);
            }

            if (WriteCompleted != null)
                WriteCompleted(this);

            if (mSuccess)
                Message = cDone;
        }

        private void callback_ViewReadWrapper(object sender)
        {
            // The sender is the View that finished reading its definition. Its items are then read
            // through it with the view's ID, query and fields.
            View view = sender as View;
            view.ReadCompleted -= mViewReadWrapperHandler;
            readItems(view, true);
        }

        #endregion callbacks

        private void buildTimeZone(XmlNode result)
        {
            // Only the first RegionalSettings element is examined, and within it the first
            // TimeZone.
            string timeZone = null;
            foreach (XmlNode node in result.ChildNodes)
            {
                if (node.Name != cRegionalSettings)
                    continue;

                foreach (XmlNode tzNode in node.ChildNodes)
                {
                    if (tzNode.Name != cTimeZone)
                        continue;

                    timeZone = tzNode.InnerText;
                    break;
                }
                break;
            }

            if (timeZone == null || timeZone.Length <= 0)
            {
                mServerMinutesFromGMT = 0;
                mClientMinutesFromGMT = 0;
                mServerClientOffsetMinutes = 0;
                return;
            }

            // The value's sign is flipped. For example, "300" gives a server offset of -300
            // minutes. Text that does not parse leaves 0, while the client offset is still
            // computed.
            int.TryParse(timeZone, out mServerMinutesFromGMT);
            mServerMinutesFromGMT = -mServerMinutesFromGMT;

            DateTime local = DateTime.Now;
            DateTime utc = local.ToUniversalTime();
            TimeSpan utcSpanFromLocal = local - utc;
            // With a client at UTC+1, local minus UTC is one hour, so the client offset is 60 and
            // the server-client offset is 60 - (-300) = 360. A negative span such as -5:30 gives
            // -300 + -30 = -330.
            mClientMinutesFromGMT = utcSpanFromLocal.Hours * 60 + utcSpanFromLocal.Minutes;
            mServerClientOffsetMinutes = mClientMinutesFromGMT - mServerMinutesFromGMT;
        }

        private void buildSchema(XmlNode result)
        {
            Logger.EnteringMethod();

            // The old schema is dropped first, so a read that fails partway leaves a partial
            // schema.
            mSchema.Clear();
            foreach (XmlNode node in result)
            {
                if (node.Name != cFields)
                    continue;

                foreach (XmlNode fieldNode in node)
                {
                    if (fieldNode.Name != cField)
                        continue;

                    // Fields the factory cannot turn into a column are logged and left out of the
                    // schema.
                    BaseColumn c = Columns.Factory.CreateColumn(fieldNode);

                    if (c == null)
                    {
                        Logger.LogError("null column for: " + fieldNode.OuterXml);
                        continue;
                    }

                    // Add throws on a repeated internal name; callback_GetListCompleted catches
                    // that, and the field switches are then not rebuilt.
                    mSchema.Add(c.Name, c);
                }
            }

            Logger.ExitingMethod();
        }

        private void buildFieldSwitches()
        {
            Logger.EnteringMethod();
            // Builds one switch per schema column, in column-name order, each keyed by the
            // column's internal name.
            mFieldSwitches.Clear();
            SortedList<string, FieldSwitch> switchByName = new SortedList<string, FieldSwitch>();

            foreach (KeyValuePair<string, BaseColumn> kp in mSchema)
            {
                BaseColumn c = kp.Value;
                FieldSwitch fw = new FieldSwitch(c.Name, c.Name, c.DisplayName, false, true);
                mFieldSwitches.Add(fw);
                switchByName[fw.SPName] = fw;
            }

            if (mListType == ListTypes.Unknown)
            {
                Logger.LogMessage("Current List Type for [" + mDisplayName + "] is Unknown so unable to set default field switches");
            }
            else
            {
                // Marks the list type's required columns as default values. Required names absent
                // from the schema are ignored.
                foreach (string columnName in mListData.RequiredColumnNames)
                {
                    if (!switchByName.ContainsKey(columnName))
                        continue;

                    switchByName[columnName].IsDefaultValue = true;
                }
            }
            Logger.ExitingMethod();
        }

        private void list_ReadCompleted(object sender)
        {
            if (ReadCompleted != null)
                ReadCompleted(this);
        }

        private void list_WriteCompleted(object sender)
        {
            if (WriteCompleted != null)
                WriteCompleted(this);
        }

        protected override void toXml(XmlTextWriter w)
        {
            base.toXml(w);
            
            // Each column writes its own XML, written raw inside a Schema element, in column-name
            // order.
            w.WriteStartElement("Schema");
            foreach (KeyValuePair<string, BaseColumn> kp in mSchema)
                w.WriteRaw(kp.Value.ToXml());

            w.WriteEndElement();
        }

        private void threadReadView(object o)
        {
            View wholeView = o as View;

            wholeView.ReadSynchronous();
        }
    }
}
