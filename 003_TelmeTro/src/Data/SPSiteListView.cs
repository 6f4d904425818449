/*
 * Holds one list view on one site: a site connection plus list and view identifiers and their
 * display names, marked serializable so clients can store several of them. Entries are built from
 * a DraraVan list with no view, from explicit IDs, or empty and filled through the setters, and
 * count as complete only once a connection and both IDs are set. The static helpers scan a List of
 * entries by site URL or by list ID.
 */
using System;
using System.Collections.Generic;

using TelmeTro.ErrorsAndReporting;
using TelmeTro.SiteConnections;

namespace TelmeTro.Data {
    // clients can configure this object with multiple lists from potentially multiple sites
    [Serializable]
    public class SPSiteListView {
        private SPSiteConnection _siteConnection = new SPSiteConnection();      // this uniquely identifies the site
        private string _listID = "";
        private string _viewID = "";
        private string _listDisplayName = "";
        private string _viewDisplayName = "";

        public SPSiteListView() {}

        /// <summary>
        /// Looks up the shared connection whose URL matches the list's container site; the view ID
        /// stays blank, so IsComplete is false until ViewID is set.
        /// </summary>
        public SPSiteListView(DraraVan.Connectors.List spList) {
            _siteConnection = AppSiteConnections.Connections.GetSiteConnectionByUrl(
                SPUtils.GetSiteUriString(spList.Container as DraraVan.Connectors.Site));
            _listID = spList.ID;
            _listDisplayName = spList.DisplayName;
        }

        public SPSiteListView(SPSiteConnection siteConnection, string listID, string viewID) {
            _siteConnection = siteConnection;
            _listID = listID;
            _viewID = viewID;
        }

        /// <summary>
        /// Joins the IDs with no separator: list "L1" and view "V9" give "L1V9".
        /// </summary>
        public string Key {
            get { return _listID + _viewID; }
        }

        /// <summary>
        /// True only when a connection is present and neither ID is blank; display names are not
        /// checked.
        /// </summary>
        public bool IsComplete() {
            bool result = false;

            if ((_siteConnection != null) &&
                !(Utils.IsBlank(_listID)) &&
                !(Utils.IsBlank(_viewID))) {
                result = true;
            }

            return result;
        }

        // this contains all the information for a site connection
        public SPSiteConnection SiteConnection {
            get { return _siteConnection; }
            set { _siteConnection = value; }
        }

        // just a convenience so I don't have to get to it through _siteConnection
        public string SiteUrl {
            get { return _siteConnection.SiteUrl; }
        }

        public string ListID {
            get { return _listID; }
            set { _listID = value; }
        }

        public string ViewID {
            get { return _viewID; }
            set { _viewID = value; }
        }

        public string ListDisplayName {
            get { return _listDisplayName; }
            set { _listDisplayName = value; }
        }

        public string ViewDisplayName {
            get { return _viewDisplayName; }
            set { _viewDisplayName = value; }
        }

        /// <summary>
        /// Clearing the list leaves the view ID and name in place, but IsComplete is false
        /// afterwards because the list ID is blank.
        /// </summary>
        public void ClearList() {
            this.ListID = "";
            this.ListDisplayName = "";
        }

        public void ClearView() {
            this.ViewID = "";
            this.ViewDisplayName = "";
        }

        #region static method to get site listViews

        /// <summary>
        /// Each entry's site is resolved through SPUtils before its URI string is compared with
        /// siteURL by exact equality, so every entry up to the first match costs one lookup; an
        /// empty list gives false.
        /// </summary>
        public static bool IncludesSite(List<SPSiteListView> siteListViews, string siteURL) {
            bool result = false;
            DraraVan.Connectors.Site site = null;

            foreach (SPSiteListView siteListView in siteListViews) {
                site = SPUtils.GetGALVOMEXSite(GALVOMEXLogReporter.SubReporter, siteListView.SiteConnection);

                if (SPUtils.GetSiteUriString(site) == siteURL) {
                    result = true;
                    break;
                }
            }

            return result;
        }

        public static bool IncludesSPList(List<SPSiteListView> siteListViews, string listID) {
            bool result = false;

            foreach (SPSiteListView siteListView in siteListViews) {
                if (siteListView.ListID == listID) {
                    result = true;
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// Gathers the view display names of every entry with this list ID, in list order with
        /// duplicates kept; no match gives an empty list.
        /// </summary>
        public static List<string> GetSPListViewNames(List<SPSiteListView> siteListViews, string listID) {
            List<string> viewNames = new List<string>();

            foreach (SPSiteListView siteListView in siteListViews) {
                if (siteListView.ListID == listID) {
                    viewNames.Add(siteListView.ViewDisplayName);
                }
            }

            return viewNames;
        }

        #endregion
    }
}
