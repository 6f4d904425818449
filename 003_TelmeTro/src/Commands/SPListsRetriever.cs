/*
 * Runs a SharePoint command as a chain of three asynchronous steps: connect, fetch the site's
 * lists, then fetch its members. startExecution creates a connector and waits for its
 * ExecutionFinished event. That handler subscribes to GetListsCompleted and calls GetLists, and
 * the lists handler in turn subscribes to GetMembersCompleted and calls GetMembers. Each
 * completion handler detaches itself before acting, and any failure or exception along the chain
 * goes to handleError. The command ends as Successful only after the members step succeeds, and
 * disconnectGalvomex detaches both site handlers and drops the site.
 */
using System;

using DraraVan.Connectors;
using DraraVan.Utilities;

using TelmeTro.Data;

namespace TelmeTro.Commands
{
    public class SPListsRetriever : SPCommand
    {
        Site _spSite = null;
        SPConnector _spConnector = null;
        /// <summary>
        /// Handlers are kept in fields so the same delegate instances can be attached, detached,
        /// and finally removed in disconnectGalvomex.
        /// </summary>
        BaseConnector.DraraVanSharePointCallback _getListsCompletedHandler = null;
        BaseConnector.DraraVanSharePointCallback _getMembersCompletedHandler = null;

        bool _includeSubSites = false;

        public SPListsRetriever (Site spSite)
        {
            _logCmdNamd = "LISTRET";
            _spSite = spSite;

            // The site's reporter is replaced only when the base class has a sub-reporter;
            // otherwise the site keeps whatever reporter it had.
            if (_galvomexSubReporter != null)
            {
                _spSite.ActivityReporter = _galvomexSubReporter;
            }

            _spContext = new SharePointContext(_spSite);
            _getListsCompletedHandler = new BaseConnector.DraraVanSharePointCallback(_spSite_GetListsCompleted);
            _getMembersCompletedHandler = new BaseConnector.DraraVanSharePointCallback(_spSite_GetMembersCompleted);
            
            // The command name is formatted from a resource string with the site's display name.
            _commandName = Utils.StringFormat(Res.Operation_GetSiteLists, _spSite.DisplayName);
            _operation = CommandErrors.SPOperation.GetLists;
        }

        public Site Site
        {
            get {
                return _spSite;
            }
        }

        public bool IncludeSubSites
        {
            get {
                return _includeSubSites;
            }
            set {
                _includeSubSites = value;
            }
        }

        protected override bool startExecution()
        {
            try
            {
                base.startExecution();

                // The reporter key is the parent path with this command's key appended; _errors is
                // passed by reference so the connector adds to this command's error list.
                _spConnector = new SPConnector(_spSite, NestedActivityReporter.AppendKey(_parentReporterKeyPath, _reporterKey), ref _errors);
                _spConnector.ExecutionFinished += new ExecutionFinishedEventHandler(_spConnector_ExecutionFinished);
                Utils.DebugWriteLine ("TSTCONN - in SPlistretriever.  Callling spConnector.execute");
                // The return value only says whether the connection started; the outcome arrives
                // later through _spConnector_ExecutionFinished.
                return _spConnector.Execute();
            }
            catch (Exception e)
            {
                // The flag passed as true goes with a false return here, so a startup exception
                // counts as a failed start.
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true);
                return false;
            }
        }

        protected override void dispose()
        {
            try
            {
                base.dispose();

                // The null check and reset make a second dispose call do nothing for the
                // connector.
                if (_spConnector != null)
                {
                    _spConnector.Dispose();
                    _spConnector = null;
                }
            }
            catch (Exception e)
            {
                // Disposal errors are logged and swallowed, so dispose does not throw.
                Logging.LogException (e, "Error disposing Lists Retriever");
            }
        }

        protected override void disconnectGalvomex ()
        {
            if (_spSite != null)
            {
                if (_getListsCompletedHandler != null)
                {
                    _spSite.GetListsCompleted -= _getListsCompletedHandler;
                }
                if (_getMembersCompletedHandler != null)
                {
                    _spSite.GetMembersCompleted -= _getMembersCompletedHandler;
                }
            }

            // The fields are cleared after detaching, so the command no longer holds the site or
            // the handlers.
            _spSite = null;
            _getListsCompletedHandler = null;
            _getMembersCompletedHandler = null;
        }

        private void _spConnector_ExecutionFinished(object Sender)
        {
            try
            {
                // Cancellation is checked before Success, so a cancelled connection ends as
                // Cancelled whatever its success flag says.
                if (_spConnector.Cancelled)
                {
                    endExecution(CommandResult.Cancelled);
                }
                else if (_spConnector.Success)
                {
                    // The handler is attached before GetLists is called so that a completion
                    // raised during the call is still received.
                    _spSite.GetListsCompleted += _getListsCompletedHandler;
                    updateMessage ("testconnection", "Site Test Connection Successful");
                    reportMessage ("getlists", "Calling GetLists");
                    _spSite.GetLists();
                }
                else
                {
                    handleError(Res.ErrMsgDetails_UnableToConnect);
                }
            }
            catch (Exception e)
            {
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true);
            }
        }

        private void _spSite_GetListsCompleted(object sender)
        {
            try
            {
                // Detaching first keeps a later GetListsCompleted from the same site from running
                // this step again.
                _spSite.GetListsCompleted -= _getListsCompletedHandler;

                if (!_spSite.Success)
                {
                    updateMessage ("getlists", "SharePoint GetLists Unsuccessful", ReporterMessageType.Error, true);
                    // The detailed site message is reported under the "getlists" child key of this
                    // command's full key.
                    reportMessage (NestedActivityReporter.AppendKey (_fullReporterKey, "getlists"), "error", _spSite.Message, ReporterMessageType.Error);

                    handleError(CommandErrors.SPOperation.GetLists, CommandErrors.ErrorCode.Unknown, "", _spContext, null, true);
                }
                else
                {
                    updateMessage("getlists", "SharePoint GetLists Successful");
                    reportMessage ("getmembers", "Calling GetMembers");

                    _spSite.GetMembersCompleted += _getMembersCompletedHandler;
                    // A false return from GetMembers means the request did not start, so the
                    // handler just attached is removed and the step is reported as failed.
                    if (!_spSite.GetMembers())
                    {
                        _spSite.GetMembersCompleted -= _getMembersCompletedHandler;
                        updateMessage ("getmembers", "SharePoint GetMembers Unsuccessful", ReporterMessageType.Error, true);
                        handleError(CommandErrors.SPOperation.GetMembers, CommandErrors.ErrorCode.Unknown, "", _spContext, null, true);
                    }
                }
            }
            catch (Exception e)
            {
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true);
            }
        }

        private void _spSite_GetMembersCompleted(object sender)
        {
            try
            {
                // As with the lists step, the handler detaches itself so it runs once per request.
                _spSite.GetMembersCompleted -= _getMembersCompletedHandler;

                if (!_spSite.Success)
                {
                    updateMessage ("getmembers", "SharePoint GetMembers Unsuccessful", ReporterMessageType.Error, true);
                    reportMessage(NestedActivityReporter.AppendKey(_fullReporterKey, "getmembers"), "error", _spSite.Message, ReporterMessageType.Error);

                    handleError(CommandErrors.SPOperation.GetMembers, CommandErrors.ErrorCode.Unknown, "", _spContext, null, true);
                }
                else
                {
                    updateMessage("getmembers", "SharePoint GetMembers Successful");
                    // This is the chain's only successful end point; it is reached after
                    // connection, lists, and members have all succeeded.
                    endExecution(CommandResult.Successful);
                }
            }
            catch (Exception e)
            {
                handleError(CommandErrors.ErrorCode.Unknown, e.Message, null, true);
            }
        }
    }
}
