/*
 * Fetches the member list of a SharePoint site as a command. The site comes either as a Site
 * object or as a URL, which the SiteUrl setter parses into a new Site. startExecution subscribes
 * _spSite_GetMembersCompleted and calls GetMembers; the handler ends the command successfully or
 * reports an Unknown error, and Members then reads the site's member list.
 */
#region using statements

using System;
using System.Collections.Generic;
using TelmeTro.Data;
using TelmeTro.ErrorsAndReporting;
using DraraVan.Connectors;
using DraraVan.Utilities;

#endregion

namespace TelmeTro.Commands
{
    public class SPMembersRetriever : SPCommand
    {
        #region private fields

        private Site _spSite;
        private string _siteUrl = "";
        private BaseConnector.DraraVanSharePointCallback _getMembersCompleteHandler;

        #endregion

        #region constructors and initialization

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="siteUrl">The url to the SharePoint Site</param>
        public SPMembersRetriever(string siteUrl)
        {
            // SiteUrl must be set before the lines below: its setter creates _spSite, which the
            // context and the command name read. A URL that is not an absolute URI makes new Uri
            // throw during construction.
            _logCmdNamd = "MEMRET";
            this.SiteUrl = siteUrl;

            _spContext = new SharePointContext(_spSite);

            _getMembersCompleteHandler = _spSite_GetMembersCompleted;

            _commandName = Utils.StringFormat(Res.Operation_RetrieveMembers, _spSite.DisplayName);
            _operation = CommandErrors.SPOperation.GetMembers;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="spSite">The SharePoint Site</param>
        public SPMembersRetriever(Site spSite)
        {
            _logCmdNamd = "MEMRET";
            _spSite = spSite;

            _spContext = new SharePointContext(_spSite);

            _getMembersCompleteHandler = _spSite_GetMembersCompleted;

            _commandName = Utils.StringFormat(Res.Operation_RetrieveMembers, _spSite.DisplayName);
            _operation = CommandErrors.SPOperation.GetMembers;
        }

        #endregion

        #region public properties

        /// <summary>
        /// The SharePoint Site
        /// </summary>
        public Site SPSite
        {
            get { return _spSite; }
        }

        /// <summary>
        /// The (nullable) url to the SharePoint Site
        /// </summary>
        public string SiteUrl
        {
            get { return _siteUrl; }
            // Each assignment replaces _spSite with a new Site built from the URL.
            set
            {
                _siteUrl = value;
                createSite();
            }
        }

        /// <summary>
        /// (nullable) The SharePoint Members for the Site
        /// </summary>
        public List<Member> Members
        {
            // Returns null when no site was set or after disconnectGalvomex has cleared it.
            get
            {
                if (_spSite == null)
                {
                    return null;
                }
                return _spSite.Members;
            }
        }

        #endregion

        #region protected methods

        /// <summary>
        /// A false return from GetMembers only marks the command cancelled; the method still
        /// returns true. Any exception is reported as an Unknown error and returns false.
        /// </summary>
        protected override bool startExecution()
        {
            try
            {
                base.startExecution();

                _spSite.GetMembersCompleted += _getMembersCompleteHandler;
                if (_spSite.GetMembers() == false)
                {
                    _cancelled = true;
                }

                return true;
            }
            catch (Exception gex)
            {
                handleError(CommandErrors.ErrorCode.Unknown, gex.Message, null, true, false);
                return false;
            }
        }

        /// <summary>
        /// Unsubscribes the stored delegate and clears the site, so Members returns null
        /// afterwards; any failure here is only logged.
        /// </summary>
        protected override void disconnectGalvomex()
        {
            try
            {
                if (_spSite != null && _getMembersCompleteHandler != null)
                {
                    _spSite.GetMembersCompleted -= _getMembersCompleteHandler;
                }

                _spSite = null;
                _getMembersCompleteHandler = null;
            }
            catch (Exception dce)
            {
                Logging.LogException(dce, "Error disconnecting GALVOMEX in SPMembersRetriever");
            }
        }

        /// <summary>
        /// The new site reports through GALVOMEXLogReporter.SubReporter.
        /// </summary>
        private void createSite()
        {
            Uri siteUri = new Uri(_siteUrl);
            _spSite = new Site(GALVOMEXLogReporter.SubReporter, siteUri);
        }

        #endregion

        #region event handlers

        /// <summary>
        /// A failed site result goes to handleError with an empty detail string; an exception in
        /// here is logged and ends the command as Failed.
        /// </summary>
        private void _spSite_GetMembersCompleted(object sender)
        {
            try
            {
                Site site = sender as Site;
                if (site.Success == false)
                {
                    handleError(CommandErrors.ErrorCode.Unknown, "", null, true, false);
                }
                else
                {
	                endExecution(CommandResult.Successful);
                }
            }
            catch (Exception le)
            {
                Logging.LogException(le, "Error getting Site members.");
                endExecution(CommandResult.Failed);
            }
        }

        #endregion
    }
}
