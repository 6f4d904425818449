/*
 * Tests the connection to one SharePoint site as a command and records the outcome in the app's
 * site-connection store. startExecution records the attempt time, subscribes the completion
 * handler and calls Site.TestConnection; a false return is handled at once, while a started call
 * finishes in _spSite_TestConnectionCompleted. The handler updates the last attempt date for every
 * outcome. It then ends the command as cancelled, reports the error, or on success updates the
 * last success date and may register the site connection.
 */
using System;
using TelmeTro.Data;
using TelmeTro.ErrorsAndReporting;
using TelmeTro.SiteConnections;
using DraraVan.Connectors;
using DraraVan.Utilities;
using Timer = System.Timers.Timer;

namespace TelmeTro.Commands
{
    public class SPConnector : SPCommand
    {
        #region private fields

        private Site _spSite;
        private DateTime _connectionAttemptDate;
        /// <summary>
        /// Kept in a field so disconnectGalvomex can unsubscribe the same delegate instance.
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _testConnectionCompletedHandler;

        #endregion

        #region public constructors and initialization

        public SPConnector(Site site,
                           string reporterKeyPath,
                           ref CommandErrors errors)
            : base(reporterKeyPath, ref errors)
        {
            _logCmdNamd = "SPCONN";
            _spSite = site;

            // The site's activity reporter is replaced only when a sub-reporter exists.
            if (_galvomexSubReporter != null)
            {
                _spSite.ActivityReporter = _galvomexSubReporter;
            }

            _spContext = new SharePointContext(site);

            _testConnectionCompletedHandler = _spSite_TestConnectionCompleted;

            _commandName = Utils.StringFormat(Res.Operation_TestConnection, _spSite.DisplayName);
            _operation = CommandErrors.SPOperation.TestConnection;
        }

        #endregion

        #region public properties

        public Site Site
        {
            get { return _spSite; }
        }

        #endregion

        #region protected methods

        /// <summary>
        /// The handler is attached before TestConnection is called, so it is in place for any
        /// completion event the call raises. Returns false when TestConnection returns false or an
        /// exception occurs; in the false case the command has already been ended as cancelled or
        /// passed to handleError together with the site.
        /// </summary>
        protected override bool startExecution()
        {
            bool callStarted = true;

            try
            {
                // hold off updating DB until test success or failure
                _connectionAttemptDate = DateTime.Now;

                base.startExecution();

                _spSite.TestConnectionCompleted += _testConnectionCompletedHandler;
                reportMessage("testconnection",
                              "Calling Site.TestConnection", true);

                if (_spSite.TestConnection() == false)
                {
                    callStarted = false;
                    updateMessage("testconnection",
                                  "Site.TestConnection returned false", true);

                    if (_spSite.Cancelled)
                    {
                        reportMessage("Site operation cancelled.", ReporterMessageType.Cancelled);
                        endExecution(CommandResult.Cancelled);
                    }
                    else
                    {
                        reportMessage("Updating LastAttemptDate for site connection.", ReporterMessageType.Error);
                        AppSiteConnections.UpdateLastAttemptDate(SPUtils.GetSiteUriString(_spSite), _connectionAttemptDate);
                        reportMessage("Calling handleError.", ReporterMessageType.Error);
                        handleError(_spSite, null, true, false);
                    }
                }
            }
            catch (Exception gex)
            {
                handleError(CommandErrors.ErrorCode.Unknown, gex.Message, null, true, false);
                callStarted = false;
            }

            return callStarted;
        }

        /// <summary>
        /// Unsubscribes the handler and drops both references; the null checks let a second call
        /// pass without error.
        /// </summary>
        protected override void disconnectGalvomex()
        {
            if (_spSite != null && _testConnectionCompletedHandler != null)
            {
                _spSite.TestConnectionCompleted -= _testConnectionCompletedHandler;
            }

            _spSite = null;
            _testConnectionCompletedHandler = null;
        }

        #endregion

        #region event handlers

        private void _spSite_TestConnectionCompleted(object sender)
        {
            try
            {
                // update the last attempt
                AppSiteConnections.UpdateLastAttemptDate(SPUtils.GetSiteUriString(_spSite), _connectionAttemptDate);

                // The event's sender replaces _spSite, and the later steps read status, message
                // and URI from it.
                _spSite = sender as Site;
                if (_spSite.Cancelled)
                {
                    reportMessage("Site operation cancelled.", ReporterMessageType.Cancelled);
                    endExecution(CommandResult.Cancelled);
                }
                else if (_spSite.Success == false)
                {
                    string specificErrMsg = "";
                   
                    // Only the maximum-login-attempts code gets a specific message; other failures
                    // pass an empty string to handleError.
                    if (_spSite.ErrorCode == BaseConnector.ErrorCodes.MaximumLoginAttempts)
                    {
                        specificErrMsg = Res.ErrMsgDetails_MaxLoginsReached;
                    }
                    updateMessage("testconnection",
                                  "SharePoint Test Connection Unsuccessful", ReporterMessageType.Error, true, false);
                    reportMessage(NestedActivityReporter.AppendKey(_fullReporterKey, "testconnection"),
                                  "error", _spSite.Message, ReporterMessageType.Error, false);
                    handleError(specificErrMsg);
                }
                else
                {
                    updateMessage("testconnection",
                                  "Site Test Connection Successful", true);
                    reportDetailsMsg("Updating LastSuccessDate for site connection.");

                    // A false return from UpdateLastSuccessDate leads to adding a new
                    // SPSiteConnection, but only when no connection with this site URI is stored
                    // yet.
                    if (!AppSiteConnections.UpdateLastSuccessDate(SPUtils.GetSiteUriString(_spSite), _connectionAttemptDate))
                    {
                        if (!AppSiteConnections.Connections.ContainsSiteConnectionUrl(_spSite.Uri.ToString()))
                        {
                            AppSiteConnections.Connections.AddSiteConnection(new TelmeTro.SiteConnections.SPSiteConnection(_spSite));
                        }
                    }

                    reportDetailsMsg("Calling endExecution.");
                    endExecution(CommandResult.Successful);
                }
            }
            catch (Exception ex)
            {
                handleError(CommandErrors.ErrorCode.Unknown, ex.Message, null, true, false);
            }
        }

        #endregion
    }
}
