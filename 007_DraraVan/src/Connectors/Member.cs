/*
 * Builds a member entry from an XML node's attributes and rejects accounts whose display name
 * matches any of three static filter lists. The static constructor seeds those lists, and callers
 * can extend them through the static properties. Because the lists are shared by every instance,
 * any change affects all later builds. build reads the required name and ID attributes and the
 * optional Email and LoginName attributes, then strips any prefix up to a backslash. DisplayUri
 * joins the base Uri, a fixed page segment and the ID.
 */
#region using
using System;
using System.Collections.Generic;
using System.Web.Services.Protocols;
using System.Xml;
using DraraVan.Utilities;
#endregion
namespace DraraVan.Connectors
{
    /// <summary>
    /// Member is a utility object used by the BaseConnector object's AddItem(Member) method.  
    /// <para>Security.  Note that this object filters out all individuals whose <see cref="BaseConnector.DisplayName"/> property ends in "$" or which contain "nt_authority", "system account",
    /// "administrator", or "srchcrl".</para>
    /// </summary>
    public class Member : BaseConnector
    {
        #region private and protected fields
        public const string cEmail = "Email";
        public const string cLoginName = "LoginName";
        public const string cNTAuthority = "nt_authority";
        public const string cSystemAccount = "system account";
        public const string cSystemAdministrator = "administrator";
        public const string cSrchCtrl = "srchcrl";
        private const string cServerURLSegment = "_layouts/userdisp.aspx?ID=";

        /// <summary>
        /// Entries are compared against the lowercased display name, so they must be lowercase to
        /// match; the starts-with list is empty by default.
        /// </summary>
        private static List<string> sStartsWithFilters = new List<string>();
        private static List<string> sEndsWithFilters = new List<string>();
        private static List<string> sContainsFilters = new List<string>();
        #endregion

        #region initialization and build
        static Member()
        {
            // A name such as "host$" matches this ends-with filter.
            sEndsWithFilters.Add("$");
            sContainsFilters.Add(cNTAuthority);
            sContainsFilters.Add(cSystemAccount);
            sContainsFilters.Add(cSystemAdministrator);
            sContainsFilters.Add(cSrchCtrl);
        }

        public Member(IActivityReporter activityReporter, Uri uri): 
            base(activityReporter, uri)
        {}

        public Member(IActivityReporter activityReporter, BaseConnector container, XmlNode n) : 
            base(activityReporter, container)
        {
            build(n);
        }

        public Member(IActivityReporter activityReporter, BaseConnector container, string id) : 
            base(activityReporter, container, id)
        {}

        protected virtual void build(XmlNode n)
        {
            try
            {
                // If the name or ID attribute is missing, the access throws, and the catch below
                // records the message and logs the exception.
                string dn = n.Attributes[cName].Value;
                if (filtered(dn))
                {
                    // Filtered nodes return here before any field is set.
                    mSuccess = false;
                    return;
                }
                // The original casing is stored; only the filter check works on a lowercased copy.
                mDisplayName = dn;
                mID = n.Attributes[cID].Value;
                // Checking with GetNamedItem first turns an absent optional attribute into ""
                // instead of an exception.
                mEmail = n.Attributes.GetNamedItem(cEmail) == null ? "" : n.Attributes[cEmail].Value;
                mLoginName = n.Attributes.GetNamedItem(cLoginName) == null ? "" : n.Attributes[cLoginName].Value;
                int i = mDisplayName.IndexOf(@"\");
                if (i != -1 && i + 1 < mDisplayName.Length)
                {
                    mDisplayName = mDisplayName.Substring(i + 1);
                }
            }
            catch (Exception ex)
            {
                Message = ex.Message;
                Logger.LogException(ex);
            }
        }

        private bool filtered(string displayName)
        {
            displayName = displayName.ToLower();
            // The checks run as starts-with, then ends-with, then contains, and the first match
            // returns true.
            foreach (string sw in sStartsWithFilters)
                if (displayName.StartsWith(sw))
                    return true;
            foreach (string ew in sEndsWithFilters)
                if (displayName.EndsWith(ew))
                    return true;
            foreach (string c in sContainsFilters)
                if (displayName.Contains(c))
                    return true;
            return false;
        }
        #endregion

        #region public properties
        /// <summary>
        /// These properties return the live shared lists, not copies.
        /// </summary>
        public static List<string> StartsWithFilters { get { return sStartsWithFilters; } }
        public static List<string> EndsWithFilters { get { return sEndsWithFilters; } }
        public static List<string> ContainsFilters { get { return sContainsFilters; } }

        private string mLoginName = "";
        public string LoginName { get { return mLoginName; } }

        private string mEmail = "";
        public string Email { get { return mEmail; } }

        /// <summary>
        /// DisplayUri is a read-only property that returns the <see cref="BaseConnector.Uri"/> with the segment necessary to view the item in the site content.  
        /// If <see cref="BaseConnector.Uri"/> is null, then DisplayUri returns null as well.  
        /// </summary>
        public override Uri DisplayUri
        {
            get
            {
                // The segment and ID are appended as plain text, so a base ending in "/site/" with
                // ID 7 gives ".../site/_layouts/userdisp.aspx?ID=7"; the base therefore needs its
                // trailing slash.
                if (mUri != null)
                    return new Uri(mUri + cServerURLSegment + mID);
                return null;
            }
        }
        #endregion
    }
}
