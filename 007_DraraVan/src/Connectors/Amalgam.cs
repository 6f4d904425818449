using System;
using System.Collections.Generic;

using DraraVan.Columns;
using DraraVan.Connectors;

namespace DraraVan.Connectors
{
    /// <summary>
    /// Provides a way to aggregate many lists across the collection of sites
    /// </summary>
    public class Amalgam
    {
        #region Event Helpers

        /// <summary>
        /// A connection test has passed..
        /// </summary>
        public event BaseConnector.DraraVanSharePointCallback ConnectionPassed;

        /// <summary>
        /// A connection test has failed..
        /// </summary>
        public event BaseConnector.DraraVanSharePointCallback ConnectionFailed;

        /// <summary>
        /// Callback for when the TestConnection operation is completed..
        /// </summary>
        public event BaseConnector.DraraVanSharePointCallback TestConnectionsCompleted;

        /// <summary>
        /// Operation has loaded a subsite..
        /// </summary>
        public event BaseConnector.DraraVanSharePointCallback GetSubSiteCompleted;

        /// <summary>
        /// Callback for when the GetSubSites operation is completed..
        /// </summary>
        public event BaseConnector.DraraVanSharePointCallback GetSubSitesCompleted;

        /// <summary>
        /// Callback for when the GetLists operation is completed..
        /// </summary>
        public event BaseConnector.DraraVanSharePointCallback GetListsCompleted;

        /// <summary>
        /// Callback for when the ReadSchema operation is completed..
        /// </summary>
        public event BaseConnector.DraraVanSharePointCallback ReadSchemaCompleted;

        /// <summary>
        /// Callback for when the ReadSchemas operation is completed..
        /// </summary>
        public event BaseConnector.DraraVanSharePointCallback ReadSchemasCompleted;

        /// <summary>
        /// Callback delegate for GetLists..
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _getListsCompletedHandler;

        /// <summary>
        /// Callback delegate for GetSubSites..
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _getSubSiteCompletedHandler;

        /// <summary>
        /// Callback delegate for the test connection operation..
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _testSiteConnectionCompletedHandler;

        /// <summary>
        /// Callback delegate for GetSubSites..
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _getSubSitesCompletedHandler;

        /// <summary>
        /// Callback delegate for ReadSchemas..
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _readSchemasCompletedHandler;

        /// <summary>
        /// Callback delegate for ReadSchema..
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _readSchemaCompletedHandler;

        /// <summary>
        /// Callback delegate for ReadSchema..
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _listReadSchemaCompletedHandler;

        #endregion

        #region Private Variables

        /// <summary>
        /// The system names static to everything.
        /// </summary>
        private static List<string> sSystemNames;

        /// <summary>
        /// The activ test of the passed sitecontext
        /// </summary>
        private SiteContext _activeTest = null;

        /// <summary>
        /// Determines if we are going to collate or not for schemas..
        /// </summary>
        private bool _collate = false;

        /// <summary>
        /// The active get.
        /// </summary>
        private Site _activeGet = null;

        /// <summary>
        /// The active define.
        /// </summary>
        private Site _activeDefine = null;

        /// <summary>
        /// The unique connections.
        /// </summary>
        private Dictionary<string, SiteContext> _uniqueConnections = new Dictionary<string, SiteContext>();

        /// <summary>
        /// Each site's own context.
        /// </summary>
        private Dictionary<Site, SiteContext> _siteContexts = new Dictionary<Site, SiteContext>();

        /// <summary>
        /// The connections to test.
        /// </summary>
        private List<SiteContext> _connectionsToTest = new List<SiteContext>();

        /// <summary>
        /// The passed connections.
        /// </summary>
        private List<SiteContext> _passedConnections = new List<SiteContext>();

        /// <summary>
        /// The failed connections
        /// </summary>
        private List<SiteContext> _failedConnections = new List<SiteContext>();

        /// <summary>
        /// The manual lists added through Add(List)
        /// </summary>
        private List<List> _manualLists = new List<List>();

        /// <summary>
        /// The merged schema.
        /// </summary>
        private Dictionary<string, BaseColumn> _mergedSchema = new Dictionary<string, BaseColumn>();

        /// <summary>
        /// The schemas are split up by type
        /// </summary>
        private Dictionary<List.ListTypes, Dictionary<string, BaseColumn>> _collatedSchemas = new Dictionary<List.ListTypes, Dictionary<string, BaseColumn>>();

        /// <summary>
        /// Queue for the sites to get.
        /// </summary>
        private List<Site> _sitesToGet = new List<Site>();

        /// <summary>
        /// Queue for the sites to define
        /// </summary>
        private List<Site> _sitesToDefine = new List<Site>();

        /// <summary>
        /// The manual lists to define
        /// </summary>
        private List<List> _activeManualListsToDefine = new List<List>();

        /// <summary>
        /// Our collection of site schema..
        /// </summary>
        private List<Site> _sites = new List<Site>();

        /// <summary>
        /// The query we are building on top of
        /// </summary>
        private Query _query = null;

        /// <summary>
        /// The ListTypes that we will operate on in a ReadSchemas operation..
        /// </summary>
        private List.ListTypes _filter;

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the child lists to manually manage
        /// </summary>
        public List<List> ManualLists
        {
            get
            {
                return _manualLists;
            }
            set
            {
                _manualLists = value;
            }
        }

        /// <summary>
        /// Gets the merged schema.
        /// </summary>
        public Dictionary<string, BaseColumn> MergedSchema
        {
            get
            {
                return _mergedSchema;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether collate.
        /// </summary>
        public bool Collate
        {
            get
            {
                return _collate;
            }
            set
            {
                _collate = value;
            }
        }

        /// <summary>
        /// Gets the collated schemas.
        /// </summary>
        public Dictionary<List.ListTypes, Dictionary<string, BaseColumn>> CollatedSchemas
        {
            get
            {
                return _collatedSchemas;
            }
        }

        /// <summary>
        /// Gets the passed connections list.
        /// </summary>
        public List<SiteContext> PassedConnections
        {
            get
            {
                return _passedConnections;
            }
        }

        /// <summary>
        /// Gets the failed connections.
        /// </summary>
        public List<SiteContext> FailedConnections
        {
            get
            {
                return _failedConnections;
            }
        }

        /// <summary>
        /// Gets the sites.
        /// </summary>
        public List<Site> Sites
        {
            get
            {
                return _sites;
            }
        }

        /// <summary>
        /// Gets or sets the query.
        /// </summary>
        /// <value>The query.</value>
        public Query Query
        {
            get { return _query; }
            set { _query = value; }
        }

        /// <summary>
        /// Gets or sets the filter.
        /// </summary>
        /// <value>The filter.</value>
        public List.ListTypes Filter
        {
            get { return _filter; }
            set { _filter = value; }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes static members of the <see cref="Amalgam"/> class.
        /// </summary>
        static Amalgam()
        {
            // These are internal column names, matched exactly and case-sensitively against schema
            // keys by CleanseSchema. A column whose internal name appears here never reaches
            // MergedSchema or CollatedSchemas.
            sSystemNames = new List<string>();
            sSystemNames.Add("_Level");
            sSystemNames.Add("_ModerationStatus");
            sSystemNames.Add("_UIVersionString");
            sSystemNames.Add("FileLeafRef");
            sSystemNames.Add("FileRef");
            sSystemNames.Add("FSObjType");
            sSystemNames.Add("LinkTitle");
            sSystemNames.Add("MetaInfo");
            sSystemNames.Add("owshiddenversion");
            sSystemNames.Add("UniqueId");
            sSystemNames.Add("WorkspaceLink");
            sSystemNames.Add("LinkIssuesIDNoMenu");
            sSystemNames.Add("ProgId");
            sSystemNames.Add("LinkFilename");
            sSystemNames.Add("DocIcon");
            sSystemNames.Add("_SourceUrl");
            sSystemNames.Add("ScopeId");
            sSystemNames.Add("ServerUrl");
            sSystemNames.Add("SortBehavior");
            sSystemNames.Add("PermMask");
            sSystemNames.Add("LinkTitleNoMenu");
            sSystemNames.Add("LinkFilename");
            sSystemNames.Add("LinkFilename2");
            sSystemNames.Add("LinkFilenameNoMenu");
            sSystemNames.Add("LinkTitle2");
            sSystemNames.Add("FolderChildCount");
            sSystemNames.Add("ContentTypeId");
            sSystemNames.Add("_EditMenuTableEnd");
            sSystemNames.Add("_EditMenuTableStart");
            sSystemNames.Add("_EditMenuTableStart2");
            sSystemNames.Add("_HasCopyDestinations");
            sSystemNames.Add("_IsCurrentVersion");
            sSystemNames.Add("_SharedFileIndex");
            sSystemNames.Add("EncodedAbsUrl");
            sSystemNames.Add("FileDirRef");
            sSystemNames.Add("GUID");
            sSystemNames.Add("HTML_x0020_File_x0020_Type");
            sSystemNames.Add("ItemChildCount");
            sSystemNames.Add("_CopySource");
            sSystemNames.Add("DocConcurrencyNumber");
            sSystemNames.Add("FilenameMenuNoLink");
            sSystemNames.Add("FilenameNoLink");
            sSystemNames.Add("UIVersion");
            sSystemNames.Add("_UIVersion");
            sSystemNames.Add("IndentLevel");
            sSystemNames.Add("InstanceID");
            sSystemNames.Add("RepairDocument");
            sSystemNames.Add("Indentation");
            sSystemNames.Add("SyncClientId");
            sSystemNames.Add("BodyWasExpanded");
            sSystemNames.Add("WorkflowInstanceId");
            sSystemNames.Add("WorkflowVersion");
            sSystemNames.Add("MasterSeriesItemID");
            sSystemNames.Add("UID");
            sSystemNames.Add("XMLLTZone");
            sSystemNames.Add("URLNoMenu");
            sSystemNames.Add("URLwMenu");
            sSystemNames.Add("URLwMenu2");
            sSystemNames.Add("MasterPageIcon");
            sSystemNames.Add("VirusStatus");
            sSystemNames.Add("TemplateUrl");
            sSystemNames.Add("xd_ProgID");
            sSystemNames.Add("xd_Signature");
            sSystemNames.Add("LinkDiscussionNoMenu");
            sSystemNames.Add("MoreLink");
            sSystemNames.Add("ParentFolderId");
            sSystemNames.Add("PersonViewMinimal");
            sSystemNames.Add("QuotedTextWasExpanded");
            sSystemNames.Add("ShortestThreadIndex");
            sSystemNames.Add("ShortestThreadIndexId");
            sSystemNames.Add("ShortestThreadIndexIdLookup");
            sSystemNames.Add("StatusBar");
            sSystemNames.Add("Threading");
            sSystemNames.Add("ThreadingControls");
            sSystemNames.Add("ToggleQuotedText");
            sSystemNames.Add("Last_x0020_Modified");
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Amalgam"/> class.
        /// </summary>
        public Amalgam()
        {
            _testSiteConnectionCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_TestSiteConnectionCompleted);
            _getListsCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_GetListsCompleted);
            _getSubSiteCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_GetSubSiteCompleted);
            _getSubSitesCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_GetSubSitesCompleted);
            _readSchemaCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_ReadSchemaCompleted);
            _readSchemasCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_ReadSchemasCompleted);
            _listReadSchemaCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_ListReadSchemaCompleted);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Amalgam"/> class.
        /// </summary>
        /// <param name="collate">If set to <c>true</c> collate.</param>
        public Amalgam(bool collate)
        {
            // The collate choice is fixed before any list is merged, so the first merge already
            // goes to the right target.
            _collate = collate;

            _testSiteConnectionCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_TestSiteConnectionCompleted);
            _getListsCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_GetListsCompleted);
            _getSubSiteCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_GetSubSiteCompleted);
            _getSubSitesCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_GetSubSitesCompleted);
            _readSchemaCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_ReadSchemaCompleted);
            _readSchemasCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_ReadSchemasCompleted);
            _listReadSchemaCompletedHandler = new BaseConnector.DraraVanSharePointCallback(this.callback_ListReadSchemaCompleted);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Amalgam"/> class.
        /// </summary>
        /// <param name="mergedSchema">The merged schema to start from.</param>
        public Amalgam(Dictionary<string, BaseColumn> mergedSchema)
            : this()
        {
            // This constructor starts from the given dictionary, which is used directly, so merges
            // change the caller's instance.
            _mergedSchema = mergedSchema;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Adds the specified site.
        /// </summary>
        /// <param name="site">The site.</param>
        public void Add(Site site)
        {
            Add(site, false);
        }

        /// <summary>
        /// Adds the specified list.
        /// </summary>
        /// <param name="list">The list.</param>
        public void Add(List list)
        {
            // Lists are deduplicated by ID. Re-adding a list with a known ID neither replaces it
            // nor merges its schema again.
            foreach (List item in _manualLists)
            {
                if (list.ID == item.ID)
                {
                    return;
                }
            }

            _manualLists.Add(list);
            // The schema is merged at once using whatever the list holds now. If the list has not
            // read its schema yet, the merge happens later when ReadManualSchemas completes.
            mergeSchema(list);
        }

        /// <summary>
        /// Adds the specified site.
        /// </summary>
        /// <param name="site">The site.</param>
        /// <param name="includeSubsites">If set to <c>true</c> include subsites.</param>
        public void Add(Site site, bool includeSubsites)
        {
            if (site == null)
            {
                return;
            }

            // A site without a Uri cannot be matched by host or address, so it is ignored.
            if (site.Uri == null)
            {
                return;
            }

            // Duplicate detection compares Uri values, so the same address added twice is ignored.
            // A different path on the same host is still added.
            foreach (Site siteItem in _sites)
            {
                if (siteItem.Uri == site.Uri)
                {
                    return;
                }
            }

            // Lets use the host since the URI may not be perfect,
            // if we did this to full URI we may end up with duplicated
            // web services..
            _siteContexts[site] = new SiteContext(site, includeSubsites);
            if (!_uniqueConnections.ContainsKey(site.Uri.Host))
            {
                _uniqueConnections.Add(site.Uri.Host, _siteContexts[site]);
            }

            _sites.Add(site);
        }

        /// <summary>
        /// Removes the specified site.
        /// </summary>
        /// <param name="site">The site.</param>
        public void Remove(Site site)
        {
            if (site != null)
            {
                Remove(site.Uri);
            }
        }

        /// <summary>
        /// Removes the specified URI.
        /// </summary>
        /// <param name="uri">The URI.</param>
        public void Remove(System.Uri uri)
        {
            Site SiteToRemove = null;
            foreach (Site item in _sites)
            {
                if (item.Uri == uri)
                {
                    // Only the first site with a matching Uri is removed. The host's SiteContext
                    // stays in the connection set.
                    SiteToRemove = item;
                    break;
                }
            }

            if (SiteToRemove != null)
            {
                _sites.Remove(SiteToRemove);
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Merges the schemas of all lists in the site structure.
        /// </summary>
        /// <param name="site">The site.</param>
        private void mergeSchema(Site site)
        {
            foreach (List list in site.Lists)
            {
                mergeSchema(list);
            }

            foreach (Site subsite in site.SubSites)
            {
                mergeSchema(subsite);
            }
        }

        /// <summary>
        /// Merges the schema.
        /// </summary>
        /// <param name="list">The list.</param>
        private void mergeSchema(List list)
        {
            Dictionary<string, BaseColumn> schema = null;

            // Collating -> split the schemas up depending on the the ListType bitmask
            if (_collate)
            {
                // Lists with the same ListType value share one collated schema. For example, two
                // lists of the same type feed one dictionary, and a list of another type starts
                // its own.
                if (_collatedSchemas.ContainsKey(list.ListType))
                {
                    schema = _collatedSchemas[list.ListType];
                }
                else
                {
                    schema = new Dictionary<string, BaseColumn>();
                    // A new dictionary is stored under the type before the columns are filled, so
                    // the filled columns are visible through CollatedSchemas.
                    _collatedSchemas[list.ListType] = schema; // still need to update dictionary
                }
            }
            else
            {
                schema = _mergedSchema; // default, everything into ONE schema..
            }

            foreach (KeyValuePair<string, BaseColumn> item in list.Schema)
            {
                // If a column name already exists, the first definition wins. Only Choice columns
                // are widened afterwards, by adding options not seen before. Non-choice columns
                // are left as first seen.
                if (schema.ContainsKey(item.Key))
                {
                    // Update if required..
                    if (item.Value is Choice)
                    {
                        Choice listChoice = item.Value as Choice;
                        Choice mergedChoice = schema[item.Key] as Choice;

                        // The stored column may not be a Choice even when the incoming one is, for
                        // example if another list used the same name with another column type. In
                        // that case the stored definition is kept as it is.
                        if (mergedChoice != null)
                        {
                            foreach (string choice in listChoice.Choices)
                            {
                                bool found = false;
                                foreach (string mChoice in mergedChoice.Choices)
                                {
                                    if (choice == mChoice)
                                    {
                                        found = true;
                                        break;
                                    }
                                }

                                // Options are compared by exact, case-sensitive string equality.
                                // For example, merging {A, B} into {B, C} gives {B, C, A}, with
                                // new options appended in the order the list gives them.
                                if (!found)
                                {
                                    mergedChoice.Choices.Add(choice);
                                }
                            }
                        }
                    }
                }
                else
                {   // Add only if it doesnt exist..
                    if (item.Value is Choice)
                    {
                        // Manually copying to be certain no re-objecting occurs..
                        Choice first = new Choice(item.Key);
                        first.DisplayName = item.Value.DisplayName;
                        // The Choices collection is copied, so options appended during a later
                        // merge stay out of the first list's own column.
                        first.Choices = new List<string>((item.Value as Choice).Choices);
                        schema[item.Key] = first;
                    }
                    else
                    {
                        // Adds base SHAREPOINT behaviors..
                        schema[item.Key] = item.Value;
                    }
                }
            }

            // Faster to do this on the few Schema objects we have, instead of
            // checking every iteration..
            CleanseSchema(schema);
        }

        /// <summary>
        /// Cleanses the schema of system objects
        /// </summary>
        /// <param name="schema">The merged schema</param>
        public void CleanseSchema(Dictionary<string, BaseColumn> schema)
        {
            foreach (string key in sSystemNames)
            {
                // The presence check keeps removal harmless when a name is absent. A name listed
                // twice is simply skipped the second time.
                if (schema.ContainsKey(key))
                {
                    schema.Remove(key);
                }
            }
        }

        /// <summary>
        /// Gets the unique choice values for the given field.
        /// </summary>
        /// <param name="columnName">Name of the choice column.</param>
        public List<string> GetChoiceValues(string columnName)
        {
            // The list objects act as keys, so each list contributes its Choice column once.
            Dictionary<List, Choice> dict = new Dictionary<List, Choice>();

            // Only lists on the top-level sites are scanned here. Lists that exist only on
            // subsites are not read by this loop.
            foreach (Site site in _sites)
            {
                foreach (List list in site.Lists)
                {
                    // The column must exist and be a Choice. A list without a read schema, or
                    // where the name belongs to another column type, contributes nothing.
                    if (list.Schema != null
                        && list.Schema.ContainsKey(columnName)
                        && list.Schema[columnName] is Choice)
                    {
                        dict.Add(list, list.Schema[columnName] as Choice);
                    }
                }
            }

            foreach (List list in _manualLists)
            {
                if (list.Schema != null
                    && list.Schema.ContainsKey(columnName)
                    && list.Schema[columnName] is Choice)
                {
                    dict.Add(list, list.Schema[columnName] as Choice);
                }
            }

            // The SortedList both removes duplicates and orders the result. For example, lists
            // with {B, A} and {A, C} give A, B, C. Ordering uses the default string comparer for
            // the current culture, so it is culture sensitive.
            SortedList<string, string> unique = new SortedList<string, string>();
            foreach (KeyValuePair<List, Choice> pair in dict)
            {
                foreach (string choice in pair.Value.Choices)
                {
                    if (!unique.ContainsKey(choice))
                    {
                        unique.Add(choice, choice);
                    }
                }
            }

            // With no matching column in any list, an empty list is returned, never null.
            return new List<string>(unique.Values);
        }

        /// <summary>
        /// Gets the unique choice values for the given field.
        /// </summary>
        /// <param name="listType">Type of the list.</param>
        /// <param name="columnName">Name of the choice column.</param>
        public List<string> GetChoiceValues(List.ListTypes listType, string columnName)
        {
            Dictionary<List, Choice> dict = new Dictionary<List, Choice>();

            foreach (Site site in _sites)
            {
                foreach (List list in site.Lists)
                {
                    // This is the same as the unfiltered overload, except that a list counts only
                    // when its ListType equals listType exactly.
                    if (list.ListType == listType
                        && list.Schema != null
                        && list.Schema.ContainsKey(columnName)
                        && list.Schema[columnName] is Choice)
                    {
                        dict.Add(list, list.Schema[columnName] as Choice);
                    }
                }
            }

            foreach (List list in _manualLists)
            {
                if (list.ListType == listType
                    && list.Schema != null
                    && list.Schema.ContainsKey(columnName)
                    && list.Schema[columnName] is Choice)
                {
                    dict.Add(list, list.Schema[columnName] as Choice);
                }
            }

            SortedList<string, string> unique = new SortedList<string, string>();
            foreach (KeyValuePair<List, Choice> pair in dict)
            {
                foreach (string choice in pair.Value.Choices)
                {
                    if (!unique.ContainsKey(choice))
                    {
                        unique.Add(choice, choice);
                    }
                }
            }

            return new List<string>(unique.Values);
        }

        /// <summary>
        /// Gets the choice values for the passed List for the given field.
        /// </summary>
        /// <param name="lists">List of lists.</param>
        /// <param name="columnName">Name of the choice column.</param>
        public List<string> GetChoiceValues(List<List> lists, string columnName)
        {
            Dictionary<List, Choice> dict = new Dictionary<List, Choice>();

            // Only the lists passed in are scanned. The result is the sorted, deduplicated union
            // of their options for columnName.
            foreach (List list in lists)
            {
                if (list.Schema != null
                    && list.Schema.ContainsKey(columnName)
                    && list.Schema[columnName] is Choice)
                {
                    dict.Add(list, list.Schema[columnName] as Choice);
                }
            }

            SortedList<string, string> unique = new SortedList<string, string>();
            foreach (KeyValuePair<List, Choice> pair in dict)
            {
                foreach (string choice in pair.Value.Choices)
                {
                    if (!unique.ContainsKey(choice))
                    {
                        unique.Add(choice, choice);
                    }
                }
            }

            return new List<string>(unique.Values);
        }


        #endregion

        #region Connection Test

        /// <summary>
        /// Processes the connections making calls to the retrieval service to get the 
        /// login structure and see if we can get the site structure..
        /// </summary>
        private void buildConnectionsToTest()
        {
            // Running TestConnections again clears the earlier pass and fail lists, so results
            // always describe the latest run only.
            _connectionsToTest.Clear();
            _activeTest = null;
            _passedConnections.Clear();
            _failedConnections.Clear();

            foreach (KeyValuePair<string, SiteContext> pair in _uniqueConnections)
            {
                // One context is queued per distinct host, in dictionary order.
                _connectionsToTest.Add(pair.Value);
            }
        }

        #endregion

        /// <summary>
        /// Tests the unique connection to the sites passed.
        /// This kicks off all connection testing
        /// </summary>
        /// <returns>True if there is some work to do</returns>
        public bool TestConnections()
        {
            buildConnectionsToTest();

            // With no sites added there is nothing to test. False is returned and no completion
            // event is raised, so callers must not wait for TestConnectionsCompleted in that case.
            if (_connectionsToTest.Count == 0)
            {
                return false;
            }

            _activeTest = _connectionsToTest[0];
            _connectionsToTest.RemoveAt(0);
            // The handler is attached before TestConnection is called, so a completion raised at
            // once during the call is still observed.
            _activeTest.Site.TestConnectionCompleted += _testSiteConnectionCompletedHandler;
            // The return value reflects only whether the first test could start. The other hosts
            // are chained from the callback.
            return _activeTest.TestConnection();
        }

        /// <summary>
        /// Retrieves the collection of sub sites for the sites passed..
        /// </summary>
        /// <param name="recursiveLimit">The recursive calling limit when calling GetSites..</param>
        /// <returns>True if the call will return work..</returns>
        public bool GetSubSites(int recursiveLimit)
        {
            bool anyToDo = false;
            foreach (SiteContext pass in _passedConnections)
            {
                if (pass.IncludeSubsites)
                {
                    anyToDo = true;
                    pass.Site.GetSubSiteCompleted += _getSubSiteCompletedHandler;
                    pass.Site.GetSubSitesCompleted += _getSubSitesCompletedHandler;
                    // Each passed connection walks its subsites concurrently with the others, and
                    // recursiveLimit bounds the depth. As each subsite arrives it is merged
                    // through callback_GetSubSiteCompleted.
                    pass.Site.GetSubSites(true, recursiveLimit);
                }
            }

            // When no passed connection wants subsites, the completed event is raised at once so
            // callers waiting on it are not left hanging. Otherwise it is raised by each site's
            // own completion, once per site that walked its subsites.
            if (!anyToDo && GetSubSitesCompleted != null)
            {
                GetSubSitesCompleted(this);
            }

            return true;
        }
        #region Lists Retrieval

        /// <summary>
        /// Adds the subsites to get.
        /// </summary>
        /// <param name="site">The site.</param>
        private void addSubsitesToGet(Site site)
        {
            // Each site comes before its own children. For example, a root R with children A and
            // B, where A has child A1, queues R, A, A1, B.
            _sitesToGet.Add(site);
            foreach (Site subsite in site.SubSites)
            {
                this.addSubsitesToGet(subsite);
            }
        }

        /// <summary>
        /// Adds the site to get.
        /// </summary>
        /// <param name="siteContext">The site context.</param>
        private void addSiteToGet(SiteContext siteContext)
        {
            // The root site is always queued. Its subsites are added depth first only when the
            // context asked for subsites, so they must already be loaded by GetSubSites.
            _sitesToGet.Add(siteContext.Site);
            if (siteContext.IncludeSubsites)
            {
                foreach (Site subsite in siteContext.Site.SubSites)
                {
                    this.addSubsitesToGet(subsite);
                }
            }
        }

        /// <summary>
        /// Builds the queue of sites whose lists are to be retrieved..
        /// </summary>
        private void buildSitesToGet()
        {
            _sitesToGet.Clear();
            _activeGet = null;

            foreach (Site site in _sites)
            {
                foreach (SiteContext siteContext in _passedConnections)
                {
                    // Sites are matched to connections by host, because one connection is tested
                    // per host. A site whose host failed the test never matches, so its lists are
                    // never fetched; every other site adds its own context.
                    if (siteContext.Site.Uri.Host == site.Uri.Host)
                    {
                        this.addSiteToGet(_siteContexts[site]);
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Gets all lists on the site..
        /// </summary>
        /// <returns>Returns if there is any work to do or not.</returns>
        public bool GetLists()
        {
            buildSitesToGet();

            if (_sitesToGet.Count == 0)
            {
                return false;
            }

            // The first site is dequeued here, and every later one is started from
            // callback_GetListsCompleted.
            _activeGet = _sitesToGet[0];
            _sitesToGet.RemoveAt(0);
            _activeGet.GetListsCompleted += _getListsCompletedHandler;
            // The result only shows whether the first fetch could start, not whether all sites
            // succeed.
            return _activeGet.GetLists();
        }
        #region Lists Definition

        /// <summary>
        /// Adds the subsite to define.
        /// </summary>
        /// <param name="site">The site.</param>
        private void addSubsitesToDefine(Site site)
        {
            _sitesToDefine.Add(site);
            foreach (Site subsite in site.SubSites)
            {
                this.addSubsitesToDefine(subsite);
            }
        }

        /// <summary>
        /// Builds the site to define.
        /// </summary>
        /// <param name="siteContext">The site context.</param>
        private void addSiteToDefine(SiteContext siteContext)
        {
            _sitesToDefine.Add(siteContext.Site);
            if (siteContext.IncludeSubsites)
            {
                foreach (Site subsite in siteContext.Site.SubSites)
                {
                    this.addSubsitesToDefine(subsite);
                }
            }
        }

        /// <summary>
        /// Builds the queue of sites whose schemas are to be read..
        /// </summary>
        private void buildSitesToDefine()
        {
            _sitesToDefine.Clear();
            _activeDefine = null;

            foreach (Site site in _sites)
            {
                foreach (SiteContext siteContext in _passedConnections)
                {
                    // The same host matching as buildSitesToGet decides which sites have their
                    // schemas read. Only hosts in _passedConnections take part, so TestConnections
                    // must run first.
                    if (siteContext.Site.Uri.Host == site.Uri.Host)
                    {
                        this.addSiteToDefine(_siteContexts[site]);
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Reads the Schemas.
        /// </summary>
        public bool ReadSchemas()
        {
            // The define queue is rebuilt from scratch, so calling ReadSchemas again starts over
            // from the first site.
            buildSitesToDefine();

            if (_sitesToDefine.Count == 0)
            {
                return false;
            }

            _activeDefine = _sitesToDefine[0];
            _sitesToDefine.RemoveAt(0);
            _activeDefine.ReadSchemaCompleted += _readSchemaCompletedHandler;
            _activeDefine.ReadSchemasCompleted += _readSchemasCompletedHandler;
            // The current _filter is read on every dequeue. Changing Filter while a run is going
            // on affects the sites still queued. A site with no list of the filter's type reads
            // nothing and raises no event: the run goes on to the next site.
            if (!_activeDefine.ReadSchemas(_filter))
            {
                callback_ReadSchemasCompleted(_activeDefine);
            }

            return true;
        }

        /// <summary>
        /// Reads the manual schemas
        /// </summary>
        public bool ReadManualSchemas()
        {
            if (_manualLists.Count == 0)
            {
                return false;
            }

            // A separate copy tracks the pending lists, so completions can remove entries while
            // _manualLists stays intact for later reads and for GetChoiceValues.
            _activeManualListsToDefine = new List<List>(_manualLists);

            foreach (List list in _manualLists)
            {
                list.ReadSchemaCompleted += _listReadSchemaCompletedHandler;
                // If a list refuses to start, only that list is unhooked and false is returned
                // straight away. Lists started earlier in this loop stay hooked and will still
                // report through callback_ListReadSchemaCompleted.
                if (!list.ReadSchema())
                {
                    list.ReadSchemaCompleted -= _listReadSchemaCompletedHandler;
                    return false;
                }
            }

            return true;
        }

        #region Callbacks

        /// <summary>
        /// Callback for when the Login Structure has been 
        /// retrieved for a given site connection..
        /// </summary>
        /// <param name="sender">The initiator..</param>
        private void callback_TestSiteConnectionCompleted(object sender)
        {
            // The completed site is only unhooked here. The pass or fail result is recorded
            // against _activeTest, so one host is tested at a time, and the next test starts only
            // after this callback runs. Starting tests in parallel would let _activeTest point at
            // the wrong context.
            Site site = sender as Site;
            site.TestConnectionCompleted -= _testSiteConnectionCompletedHandler;

            if (site.Success && site.IsAuthorized)
            {
                _passedConnections.Add(_activeTest);
                if (ConnectionPassed != null)
                {
                    ConnectionPassed(_activeTest.Site);
                }
            }
            else
            {
                _failedConnections.Add(_activeTest);
                if (ConnectionFailed != null)
                {
                    ConnectionFailed(_activeTest.Site);
                }
            }

            // The next queued host is popped and hooked before its test starts, so its completion
            // lands back in this callback. Only once the queue is empty does
            // TestConnectionsCompleted fire. For example, with three hosts this callback runs
            // three times and raises the completed event once.
            if (_connectionsToTest.Count > 0)
            {
                _activeTest = _connectionsToTest[0];
                _connectionsToTest.RemoveAt(0);
                _activeTest.Site.TestConnectionCompleted += _testSiteConnectionCompletedHandler;
                _activeTest.Site.TestConnection();
            }
            else if (TestConnectionsCompleted != null)
            {
                TestConnectionsCompleted(this);
            }
        }

        /// <summary>
        /// The call back_ get lists completed.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        private void callback_GetListsCompleted(object sender)
        {
            // The handler is detached from the site that just finished so a later GetLists on the
            // same site does not call back into this queue twice.
            _activeGet.GetListsCompleted -= _getListsCompletedHandler;

            // Recursive call to the next site in our queue, all the
            // subsites will bubble up as well..
            if (_sitesToGet.Count > 0)
            {
                _activeGet = _sitesToGet[0];
                _sitesToGet.RemoveAt(0);
                _activeGet.GetListsCompleted += _getListsCompletedHandler;
                _activeGet.GetLists();
            }
            else if (GetListsCompleted != null)
            {
                GetListsCompleted(this);
            }
        }

        /// <summary>
        /// Callback for when a subsite has be retrieved..
        /// </summary>
        /// <param name="sender">The initiator..</param>
        private void callback_GetSubSiteCompleted(object sender)
        {
            Site site = sender as Site;

            // Each subsite is merged as soon as it arrives, covering its lists and, recursively,
            // its own subsites.
            mergeSchema(site);

            if (GetSubSiteCompleted != null)
            {
                GetSubSiteCompleted(site);
            }
        }

        /// <summary>
        /// Callback for when the GetSubSites operation is completed..
        /// </summary>
        /// <param name="sender">The initiator..</param>
        private void callback_GetSubSitesCompleted(object sender)
        {
            Site site = sender as Site;
            // Both handlers are detached together once the site's subsite walk ends, so the
            // per-subsite callback cannot fire for that site after completion.
            site.GetSubSiteCompleted -= _getSubSiteCompletedHandler;
            site.GetSubSitesCompleted -= _getSubSitesCompletedHandler;

            if (GetSubSitesCompleted != null)
            {
                GetSubSitesCompleted(this);
            }
        }

        /// <summary>
        /// The call back_ read schema completed.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        private void callback_ReadSchemaCompleted(object sender)
        {
            List list = sender as List;

            // Each list is merged as its schema arrives, so MergedSchema grows step by step before
            // ReadSchemasCompleted fires.
            mergeSchema(list);

            if (ReadSchemaCompleted != null)
            {
                ReadSchemaCompleted(list);
            }
        }

        /// <summary>
        /// Callback for when the ReadSchemas operation is completed..
        /// </summary>
        /// <param name="sender">The initiator..</param>
        private void callback_ReadSchemasCompleted(object sender)
        {
            Site site = sender as Site;
            site.ReadSchemaCompleted -= _readSchemaCompletedHandler;
            site.ReadSchemasCompleted -= _readSchemasCompletedHandler;

            // Recursive call to the next site in our queue, all the
            // subsites will bubble up as well..
            if (_sitesToDefine.Count > 0)
            {
                _activeDefine = _sitesToDefine[0];
                _sitesToDefine.RemoveAt(0);
                _activeDefine.ReadSchemaCompleted += _readSchemaCompletedHandler;
                _activeDefine.ReadSchemasCompleted += _readSchemasCompletedHandler;
                if (!_activeDefine.ReadSchemas(_filter))
                {
                    callback_ReadSchemasCompleted(_activeDefine);
                }
            }
            else if (ReadSchemasCompleted != null)
            {
                ReadSchemasCompleted(this);
            }
        }

        /// <summary>
        /// The call back_ read schema completed.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        private void callback_ListReadSchemaCompleted(object sender)
        {
            List list = sender as List;
            // A manual list is unhooked on its own completion, because each one was hooked
            // separately in ReadManualSchemas.
            list.ReadSchemaCompleted -= _listReadSchemaCompletedHandler;

            mergeSchema(list);

            if (ReadSchemaCompleted != null)
            {
                ReadSchemaCompleted(list);
            }

            // Any manually managed lists to take care of?
            if (_activeManualListsToDefine.Contains(list))
            {
                _activeManualListsToDefine.Remove(list);
            }

            // All Manual Lists defined?
            if (_activeManualListsToDefine.Count == 0)
            {
                if (ReadSchemasCompleted != null)
                {
                    ReadSchemasCompleted(this);
                }
            }
        }

        #endregion
    }
}
