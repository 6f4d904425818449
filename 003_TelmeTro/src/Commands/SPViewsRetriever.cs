/*
 * Reads the views of one SharePoint list as an asynchronous command. The constructor stores the
 * list and builds its context, the handler delegate, the display name and the operation kind.
 * startExecution subscribes the handler and then starts the read. The completion handler either
 * ends the command as successful or reports an error. disconnectGalvomex removes the subscription
 * and drops the list reference.
 */
using System;
using System.Collections.Generic;
using DraraVan;
using TelmeTro.Data;
using DraraVan.Connectors;

namespace TelmeTro.Commands
{
    public class SPViewsRetriever : SPCommand
    {
        private List _spList;
        private BaseConnector.DraraVanSharePointCallback _readViewsCompleteHandler;

        public SPViewsRetriever(List spList)
        {
            _logCmdNamd = "VIEWRET";
            this._spList = spList;
            if (_galvomexSubReporter != null)
            {
                _spList.ActivityReporter = _galvomexSubReporter;
            }

            _spContext = new SharePointContext(_spList);
            // The delegate is kept in a field so that disconnectGalvomex can remove this same
            // instance from the event.
            _readViewsCompleteHandler = new BaseConnector.DraraVanSharePointCallback(_spList_ReadViewsCompleted);
            this._commandName = Utils.StringFormat(Res.Operation_RetrievingSPViews, _spList.DisplayName);
            this._operation = CommandErrors.SPOperation.ReadViews;
        }

        public List SPList
        {
            get { return _spList; }
        }

        protected override bool startExecution()
        {
            try
            {
                base.startExecution();

                // The handler is attached before ReadViews, so a completion raised during that
                // call still reaches it.
                _spList.ReadViewsCompleted += _readViewsCompleteHandler;
                if (!_spList.ReadViews())
                {
                    // When ReadViews returns false, the command is marked cancelled but still
                    // returns true, so it is not counted as a failed start.
                    _cancelled = true;
                }

                return true;
            }
            catch (Exception e)
            {
                handleError(CommandErrors.SPOperation.ReadViews,
                            CommandErrors.ErrorCode.Unknown,
                            e.Message,
                            _spContext,
                            null,
                            true);
                // A thrown exception is reported as an Unknown ReadViews error against the list
                // context, and the start returns false.
                return false;
            }
        }

        protected override void dispose()
        {
            try
            {
                base.dispose();
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error disposing Views Retriever.");
            }
        } // dispose

        protected override void disconnectGalvomex()
        {
            if (_spList != null && _readViewsCompleteHandler != null)
            {
                _spList.ReadViewsCompleted -= _readViewsCompleteHandler;
            }

            // The fields are cleared, so a second call skips the unsubscribe.
            _readViewsCompleteHandler = null;
            _spList = null;
        }

        private void _spList_ReadViewsCompleted(object sender)
        {
            // A sender that is not a List is ignored, and the command is neither ended nor failed.
            if (sender is List)
            {
                List list = sender as List;
                if (!list.Success)
                {
                    handleError(CommandErrors.ErrorCode.Unknown, "");
                    return;
                }

                endExecution(CommandResult.Successful);
            }
        }
    }
}
