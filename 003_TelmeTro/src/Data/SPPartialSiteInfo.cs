/*
 * Serializable holder for one site's ID, name and URL, with no logic beyond getting and setting
 * them.
 */
using System;

namespace TelmeTro.Data
{
    [Serializable]
    public class SPPartialSiteInfo
    {
        #region private fields

        private string _siteName = "";
        private string _siteURL = "";
        private string _siteID = "";

        #endregion

        #region constructor and initialization

        /// <summary>
        /// Parameters come in the order ID, name, URL, which differs from the field order above.
        /// </summary>
        public SPPartialSiteInfo(string siteID,
                                 string siteName,
                                 string siteURL)
        {
            _siteName = siteName;
            _siteURL = siteURL;
            _siteID = siteID;
        }

        #endregion

        #region Public Properties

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

        #endregion
    }
}
