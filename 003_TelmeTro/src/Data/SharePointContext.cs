/*
 * Describes where in SharePoint something happened or is aimed: server, site, list, view, folder,
 * item and property. Constructors fill it from a List, a Site or site search results; each catches
 * and logs any exception, so fields after the failing step keep their empty defaults. The type is
 * serializable, but the list type, site-list view and lookup collections are NonSerialized;
 * OnDeserialized recreates the collections empty, and Clone likewise copies only the string
 * fields.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using DraraVan.Connectors;
using TelmeTro.Commands;

namespace TelmeTro.Data
{
    [Serializable]
    public class SharePointContext : ICloneable
    {
        /// <summary>
        /// NonSerialized, so after deserialization this holds the enum's default value.
        /// </summary>
        [NonSerialized]
        private List.ListTypes _listType;
        private string _server = "";
        private string _siteName = "";
        private string _siteURL = "";
        private string _siteID = "";
        private string _siteIDTree = "";
        /// <summary>
        /// Passed to SPUtils.BuildSiteIDTreePath by the List and Site constructors and exposed as
        /// the same object through SiteInfos.
        /// </summary>
        [NonSerialized]
        private SortedList<string, SPPartialSiteInfo> _siteInfos = new SortedList<string, SPPartialSiteInfo>();
        private string _listID = "";
        private string _listURL = "";
        private string _listName = "";
        private string _viewName = "";
		private string _folderPath = "";
        private string _itemID = "";
        private string _itemName = "";
        private string _propertyName = "";
        [NonSerialized]
        private SPSiteListView _siteListView;
        [NonSerialized]
        private List<string> _availableSiteUrls = new List<string>();
        [NonSerialized]
        private List<SPSiteListView> _siteListViews = new List<SPSiteListView>();
        [NonSerialized]
        private List<List.ListTypes> _availableTypes = new List<List.ListTypes>();
        
        #region constructor

        public SharePointContext()
        {

        }

        /// <summary>
        /// Null input leaves every field at its default. Site values come from the list's
        /// Container, which reaches GetSiteUriString through an 'as Site' cast, so a container that
        /// is not a Site arrives there as null.
        /// </summary>
        public SharePointContext(List spList)
        {
            try
            {
                if (spList != null)
                {
                    _server = SPUtils.GetServerDisplayName(spList);
                    _siteName = spList.Container.DisplayName;
                    _siteURL = SPUtils.GetSiteUriString(spList.Container as Site);

                    _siteListView = new SPSiteListView(spList);
                    _siteIDTree = SPUtils.BuildSiteIDTreePath(spList, GroupingManager.TreeDelim, _siteInfos);


                    _listID = spList.ID;
                    _listName = spList.DisplayName;
                    _listType = SPUtils.GetListType(spList);


                    _listURL = spList.Uri.ToString();
                }
            }
            catch (Exception sc)
            {
                Logging.LogException(sc);
            }
        }

        /// <summary>
        /// Fills only the server and site fields; list, view and item fields stay empty.
        /// </summary>
        public SharePointContext(Site spSite)
        {
            try
            {
                if (spSite != null)
                {

                    _server = SPUtils.GetServerDisplayName(spSite);
                    _siteName = spSite.DisplayName;
                    _siteURL = SPUtils.GetSiteUriString(spSite);
                    _siteIDTree = SPUtils.BuildSiteIDTreePath(spSite, GroupingManager.TreeDelim, _siteInfos);

                }
            }
            catch (Exception sc)
            {
                Logging.LogException(sc);
            }
        }

        /// <summary>
        /// Unlike the other constructors, SiteIDTree here is just the site's URI string and
        /// _siteInfos stays empty.
        /// </summary>
        public SharePointContext(SPSiteSearchResults spSearchResults)
        {
            try
            {
                if (spSearchResults != null)
                {
                    _server = SPUtils.GetServerDisplayName(spSearchResults.SPSite);
                    _siteName = spSearchResults.SPSite.DisplayName;
                    _siteURL = SPUtils.GetSiteUriString(spSearchResults.SPSite);
                    _siteIDTree = spSearchResults.SPSite.Uri.ToString();
                }
            }
            catch (Exception sc)
            {
                Logging.LogException(sc);
            }
        }
        #endregion

        /// <summary>
        /// Deserialization does not run field initializers, so without this the NonSerialized
        /// collections would be null; they come back empty, not with their earlier contents.
        /// </summary>
        [OnDeserialized]
        private void OnDeserialized(StreamingContext context)
        {
            _siteInfos = new SortedList<string, SPPartialSiteInfo>();
            _availableSiteUrls = new List<string>();
            _siteListViews = new List<SPSiteListView>();
            _availableTypes = new List<List.ListTypes>();
        }

        #region public properties

        public SortedList<string, SPPartialSiteInfo> SiteInfos
        {
            get { return _siteInfos; }
        }

        public string Server
        {
            get { return _server; }
            set { _server = value; }
        }

        public string SiteName
        {
            get { return _siteName; }
            set { _siteName = value; }
        }

        public string SiteURL
        {
            get { return _siteURL; }
            set { _siteURL = value; }
        }

        public string SiteID
        {
            get { return _siteID; }
            set { _siteID = value; }
        }

        public string SiteIDTree
        {
            get { return _siteIDTree; }
            set { _siteIDTree = value; }
        }

        public string ListID
        {
            get { return _listID; }
            set { _listID = value; }
        }

        public string ListName
        {
            get { return _listName; }
            set { _listName = value; }
        }

        public string ListURL
        {
            get { return _listURL; }
            set { _listURL = value; }
        }

        public SPSiteListView SiteListView
        {
            get { return _siteListView; }
            // Also overwrites SiteURL and ListID from the view, so the value must not be null: a
            // null is stored and then reading SiteUrl throws.
            set
            {
                _siteListView = value;
                _siteURL = _siteListView.SiteUrl;
                _listID = _siteListView.ListID;
            }
        }

        public List.ListTypes ListType
        {
            get { return _listType; }
            set { _listType = value; }
        }

        public string ItemName
        {
            get { return _itemName; }
            set { _itemName = value; }
        }
        public string ItemID
        {
            get { return _itemID; }
            set { _itemID = value; }
        }
        public string PropertyName
        {
            get { return _propertyName; }
            set { _propertyName = value; }
        }

        public string FolderPath
        {
            get { return _folderPath; }
            set { _folderPath = value; }
        }

        public string ViewName
        {
            get { return _viewName; }
            set { _viewName = value; }
        }


        public List<string> AvailableSiteUrls
        {
            get { return _availableSiteUrls; }
            set { _availableSiteUrls = value; }
        }

        public List<SPSiteListView> SiteListViews
        {
            get { return _siteListViews; }
            set { _siteListViews = value; }
        }

        public List<List.ListTypes> AvailableTypes
        {
            get { return _availableTypes; }
            set { _availableTypes = value; }
        }
        #endregion

        #region public methods

        /// <summary>
        /// Lists the available site URLs and list IDs first, then the scalar fields one per line;
        /// FolderPath and PropertyName do not appear. A null SiteListView prints an empty
        /// 'SiteListView:' line.
        /// </summary>
        public override string ToString()
        {
            SimpleTextBuilder summary = new SimpleTextBuilder();

            summary.addTextLine("SITEURLS:", 1);
            foreach (string url in _availableSiteUrls)
            {
                summary.addTextLine(url, 1, 5);
            }

            summary.addTextLine("LISTIDS:", 1);
            foreach (SPSiteListView sl in _siteListViews)
            {
                summary.addTextLine(sl.ListID, 1, 5);
            }



            summary.addTextLine("Server: " + _server, 1);
            summary.addTextLine("SiteName: " + _siteName, 1);
            summary.addTextLine("SiteURL: " + _siteURL, 1);
            summary.addTextLine("SiteID: " + _siteID, 1);
            summary.addTextLine("SiteIDTree: " + _siteIDTree, 1);
            if (_siteListView != null)
            {
                summary.addTextLine("SiteListView: " + _siteListView.SiteUrl + ":" + _siteListView.ListID, 1);
            }
            else
            {
                summary.addTextLine("SiteListView: ", 1);
            }
            summary.addTextLine("ListURL: " + _listURL, 1);
            summary.addTextLine("ListName: " + _listName, 1);
            summary.addTextLine("ItemID: " + _itemID, 1);
            summary.addTextLine("ItemName: " + _itemName, 1);
            summary.addTextLine("ViewName: " + _viewName, 1);
            summary.addTextLine("ListType: " + _listType.ToString(), 1);

            return summary.ToString();
        }
        #endregion

        /// <summary>
        /// Copies the thirteen string fields only. ListType is left at its default, SiteListView
        /// stays null, and the collections are the new instance's own empty ones from its
        /// initializers, so the copy shares no collection with the original.
        /// </summary>
        public object Clone()
        {
            SharePointContext copy = new SharePointContext();

            copy._server = _server;
            copy._siteName = _siteName;
            copy._siteURL = _siteURL;
            copy._siteID = _siteID;
            copy._siteIDTree = _siteIDTree;
            copy._listID = _listID;
            copy._listURL = _listURL;
            copy._listName = _listName;
            copy._viewName = _viewName;
            copy._folderPath = _folderPath;
            copy._itemID = _itemID;
            copy._itemName = _itemName;
            copy._propertyName = _propertyName;

            return copy;
        }
    }
}
