/*
 * Finishes a map-part refresh: it turns a synchronizer's state, or a given result, into a
 * CommandResult, finds the map-part topic by the target topic's GUID, adds or removes the 'No
 * Matches' topic, and then writes the topic's final variation, error details and refresh stamps.
 * Execute drives the flow; endExecution runs finishExecution once, and that calls wrapUpTopic.
 * When a dialog is open in the host application, the topic cannot be written, so wrapUpTopic
 * starts a one-second Windows Forms timer whose ticks call it again. The topic COM reference and
 * the timer live in fields and are released in dispose or after the final properties are written.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Elnerex.MindManager.Interop;
using TelmeTro.Data;
using Application = System.Windows.Forms.Application;

namespace TelmeTro.Commands
{
    public class MapPartFinisher : SPCommandQueue
    {
        #region private fields

        /// <summary>
        /// Supplies the target topic GUID at construction and, in finishExecution, whether the
        /// content search found items.
        /// </summary>
        private MMRefreshContext _refreshContext = null;
        /// <summary>
        /// COM reference to the map-part topic, looked up in Execute; disposeSpaiMapPart releases
        /// it and sets it to null.
        /// </summary>
        private Topic _spaiMapPart = null;
        /// <summary>
        /// Created only when a dialog blocks the wrap-up; each tick retries wrapUpTopic.
        /// </summary>
        private Timer _wrapUpTimer = null;
        private string _parentGuid = "";
        /// <summary>
        /// Decided at construction, either from the synchronizer or passed in, and handed to
        /// endExecution by Execute.
        /// </summary>
        private CommandResult _finalResult;

        #endregion

        #region public constructor and initialization

        /// <summary>
        /// Derives the result from the synchronizer through getResult. Any exception, including a
        /// null refreshContext or TargetTopic, goes to handleError, and fields assigned after the
        /// failing line keep their defaults, e.g. _parentGuid stays empty.
        /// </summary>
        public MapPartFinisher(SPSynchronizer spSynchronizer,
                               MMRefreshContext refreshContext,
                               string reporterKeyPath,
                               ref CommandErrors errors)
            : base(reporterKeyPath, ref errors)
        {
            try
            {
                _logCmdNamd = "MPFIN";
                _refreshContext = refreshContext;
                _finalResult = getResult(spSynchronizer);

                _parentGuid = refreshContext.TargetTopic.Guid;
                _operation = CommandErrors.SPOperation.UpdateMapPartTopics;
            }
            catch(Exception lx)
            {
                handleError(
                    string.Concat(Res.ErrMsg_UpdatingTopicsFromSP, "  ", lx.Message),
                    (SharePointContext) null, true, false);
            }
        }

        /// <summary>
        /// Same setup as the other constructor, but the caller supplies the final result directly
        /// instead of a synchronizer.
        /// </summary>
        public MapPartFinisher(CommandResult finalResult,
                               MMRefreshContext refreshContext,
                               string reporterKeyPath,
                               ref CommandErrors errors)
            : base(reporterKeyPath, ref errors)
        {
            try
            {
                _logCmdNamd = "MPFIN";
                _refreshContext = refreshContext;
                _finalResult = finalResult;

                _parentGuid = refreshContext.TargetTopic.Guid;
                _operation = CommandErrors.SPOperation.UpdateMapPartTopics;
            }
            catch (Exception lx)
            {
                handleError(
                    string.Concat(Res.ErrMsg_UpdatingTopicsFromSP, "  ", lx.Message),
                    (SharePointContext) null, true, false);
            }
        }

        /// <summary>
        /// Looks the map part up by GUID across all topics of the document. When it is not found
        /// the method returns before endExecution, so neither finishExecution nor wrapUpTopic runs.
        /// Otherwise only a successful result removes the existing 'No Matches' topic; failed and
        /// cancelled results are just reported before endExecution.
        /// </summary>
        public void Execute(IDocument doc)
        {
            try
            {
                startExecution();

                reportMessage("Executing topic updater");
                    
                reportMessage("getbump",
                              "Finding map Part", true);
                    
                // FindByGuid yields null when no topic has this GUID, which the check below treats
                // as not found.
                _spaiMapPart = (Topic)doc.Range(MmRange.mmRangeAllTopics, true).FindByGuid(_parentGuid);

                if (_spaiMapPart == null)
                {
                    reportMessage("Unable to find SPAI Map Part!", ReporterMessageType.Warning);
                    updateMessage("getbump",
                                  "Finding map Part - Unsuccessful", true);
                    return;
                }

                if (_finalResult == CommandResult.Failed)
                {
                    reportMessage("Ending execution for Map Part Finished.  SPSynchronizer is null or has has a fatal error", ReporterMessageType.Error);
                }
                else if (_finalResult == CommandResult.Cancelled)
                {
                    reportDetailsMsg("Item retriever was cancelled.  Ending execution of Finished with status of cancelled.");
                }
                else
                {
                    reportMessage("Removing the 'No Matches' entry.");
                    MMUtils.RemoveNoMatchesTopic(_spaiMapPart);
                    reportDetailsMsg("Ending Finished with status of Successful.");
                }

                endExecution(_finalResult);
            }
            catch (Exception lx)
            {
                handleError(
                    string.Concat(Res.ErrMsg_UpdatingTopicsFromSP, "  ", lx.Message),
                    (SharePointContext) null, true, false);
            }


        }

        #endregion

        #region private / protected methods


        /// <summary>
        /// On success with no content-search hits, checkForNoMatches may add a 'No Matches' topic;
        /// wrapUpTopic runs for every result.
        /// </summary>
        protected override void finishExecution(CommandResult result)
        {
            reportDetailsMsg("In finishExecution");

            if (result == CommandResult.Successful)
            {
                reportMessage("Checking for No Matches");
                if (_refreshContext.ContentSearchFoundItems == false)
                {
                    checkForNoMatches();
                }
            }

            reportMessage("Calling wrap up topic");
            wrapUpTopic();
        }

        /// <summary>
        /// Clearing _isExecuting first makes a second call do nothing, so finishExecution runs at
        /// most once per execution. Exceptions from the finishing steps are shown to the user
        /// rather than propagated.
        /// </summary>
        protected override void endExecution(CommandResult result)
        {
            try
            {
                if (_isExecuting)
                {
                    _isExecuting = false;
                    // preserve the last result for reporting later
                    _result = result;
                    _cancelled = (_result == CommandResult.Cancelled);
                    finishExecution(_result);
                }
            }
            catch (Exception exc)
            {
                UIMessaging.ShowErrorMsg(
                    string.Concat(Res.ErrMsg_RefreshingMapPartGeneral, exc.Message));
            }
        }

        /// <summary>
        /// Releases the map-part reference and the retry timer after the base cleanup.
        /// </summary>
        protected override void dispose()
        {
            base.dispose();

            disposeSpaiMapPart();
            cleanupTimer();
        }

        /// <summary>
        /// Null or fatal is checked before cancellation, so a synchronizer that is both fatal and
        /// cancelled gives Failed; only a non-null, non-fatal, non-cancelled one gives Successful.
        /// </summary>
        private CommandResult getResult(SPSynchronizer spSync)
        {
            CommandResult result = CommandResult.Failed;

            if (spSync == null || spSync.FatalError)
            {
                result = CommandResult.Failed;
            }
            else if (spSync.Cancelled)
            {
                result = CommandResult.Cancelled;
            }
            else
            {
                result = CommandResult.Successful;
            }


            return result;
        }

        /// <summary>
        /// Releases the COM reference through ComUtilities and nulls the field, so repeat calls do
        /// nothing.
        /// </summary>
        private void disposeSpaiMapPart()
        {
            if (_spaiMapPart != null)
            {
                ComUtilities.Release(_spaiMapPart);
                _spaiMapPart = null;
            }
        }

        /// <summary>
        /// Adds the 'No Matches' topic when MMUtils.CreateSPTopicLists returns zero topic lists for
        /// the map part. Errors are logged and not rethrown, so the wrap-up still runs afterwards.
        /// </summary>
        private void checkForNoMatches()
        {
            try
            {
                Hashtable matchedTopicLists = MMUtils.CreateSPTopicLists(_spaiMapPart);

                if (matchedTopicLists.Count == 0)
                {
                    MMUtils.AddNoMatchesTopic(_spaiMapPart);
                }
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error checking for / adding the 'No Matches' topic");
            }
        }

        /// <summary>
        /// Reads the GUID before the try so the finally block can re-enable topic events for it,
        /// including after the early return for an open dialog. When the topic is invalid or its
        /// properties are written, it tears down the timer, reports completion if asked, saves an
        /// XML error log when errors exist, re-enables events, clears the wait cursor and fires
        /// ExecutionFinished. If an exception occurs, the error is shown and the timer cleaned up,
        /// but fireExecutionFinished is not reached.
        /// </summary>
        private void wrapUpTopic()
        {
            string guid = _spaiMapPart.Guid;

            try
            {
                // Recomputed from _result on every pass, including timer retries.
                _cancelled = (_result == CommandResult.Cancelled);
                reportDetailsMsg("_cancelled is " + _cancelled.ToString());

                // A timer tick re-enters here, so the timer is stopped before anything else; it
                // restarts only if the dialog is still open.
                if (_wrapUpTimer != null)
                {
                    reportMessage("Stopping wrapUpTimer.");
                    _wrapUpTimer.Stop();
                }

                // An invalid topic skips the property updates but still goes through the
                // completion steps below.
                if (_spaiMapPart.IsValid == false)
                {
                    reportMessage("The SPAI Map Part Topic is invalid.  It may have been deleted during the refresh.");
                }
                else
                {
                    reportMessage("Disabling topic events for " + guid);
                    MMAppContext.Instance.EventHandlers.DisableTopicEvents(guid);

                    reportDetailsMsg("Checking to see if a dialog is open.");
                    // Topic events for this GUID stay disabled while the properties are written;
                    // the finally block re-enables them on every path, including this retry
                    // return.
                    if (isMMDialogOpen())
                    {
                        reportMessage("Dialog is open.  Starting wrapUpTimer", ReporterMessageType.Warning);
                        startWrapUpTimer();
                        return;
                    }
                    reportMessage("Setting final topic properties");
                    setFinalTopicProperties();
                }

                cleanupTimer();

                if (_reportStartAndCompletion)
                {
                    reportCommandCompletion(_result);
                }

                if (_errors != null && _errors.Count > 0)
                {
                    MMUtils.SaveXMLErrorLog();
                }

                // Turns event handling back on; the finally block below separately re-enables this
                // topic's events that were disabled above.
                MMAppContext.Instance.EventHandlers.ForceEventsEnabled(true);
                if (_useWaitCursor)
                {
                    Application.UseWaitCursor = false;
                }

                fireExecutionFinished();
            }
            catch (Exception wrapupEx)
            {
                UIMessaging.ShowErrorMsg(
                    string.Concat(Res.ErrMsg_RefreshingMapPartGeneral, "  ", wrapupEx.Message));
                cleanupTimer();
            }
            finally
            {
                MMAppContext.Instance.EventHandlers.EnableTopicEvents(guid);
            }
        }

        /// <summary>
        /// Cancellation wins over errors: a cancelled run gets the Cancel variation even when
        /// errors were recorded. Otherwise any recorded error gives the Error variation plus a
        /// summary of the first error, and no errors gives Normal.
        /// </summary>
        private void setFinalTopicVariation()
        {
            if (_cancelled)
            {
                MMHelpers.TopicVariation.SetVariation(_spaiMapPart,
                                                      MMUtils.SPMapPartVariation.Cancel,
                                                      false);
                return;
            }

            if (_errors != null && _errors.Count > 0)
            {
                MMHelpers.TopicVariation.SetVariation(_spaiMapPart,
                                                      MMUtils.SPMapPartVariation.Error,
                                                      false);

                string errSummary = createSPAISyncErrSummary();
                MMHelpers.MMTopic.SetErrorDetails(_spaiMapPart, errSummary);
            }
            else
            {
                MMHelpers.TopicVariation.SetVariation(_spaiMapPart,
                                                      MMUtils.SPMapPartVariation.Normal,
                                                      false);
            }
        }

        /// <summary>
        /// Clears the first-refresh flag and stamps the local time as the last refresh.
        /// </summary>
        private void setRefreshProperties()
        {
            MMHelpers.MMTopic.SetInFirstRefresh(_spaiMapPart, false);

            DateTime refreshTime = DateTime.Now;
            MMHelpers.MMTopic.SetLastRefreshed(_spaiMapPart, refreshTime);
        }

        /// <summary>
        /// Writes the title back to itself as a probe. If that write throws,
        /// MMUtils.IsDialogOpenException decides whether the exception means a dialog is open; a
        /// successful write yields false.
        /// </summary>
        private bool isMMDialogOpen()
        {
            bool isOpen = false;

            try
            {
                _spaiMapPart.Title.Text = _spaiMapPart.Title.Text;
            }
            catch (Exception comex)
            {
                isOpen = MMUtils.IsDialogOpenException(comex);
            }

            return isOpen;
        }

        /// <summary>
        /// Failures are reported and shown to the user with a message that depends on whether the
        /// document is still editable. The finally block releases the topic, so _spaiMapPart is
        /// null once this returns.
        /// </summary>
        private void setFinalTopicProperties()
        {
            try
            {
                reportDetailsMsg("Calling setFinalTopicVariation");
                setFinalTopicVariation();

                reportDetailsMsg("Calling setRefreshProperties");
                setRefreshProperties();

    
            }
            catch (Exception updateProps)
            {
                if (_spaiMapPart.Document.IsEditable == false)
                {
                    reportMessage("Error encounter in 'setFinalTopicProperties'.  The map part doc is not editable.  " + updateProps.Message, ReporterMessageType.Error);
                    UIMessaging.ShowErrorMsg(Utils.StringFormat("Unable to finish the refresh of the {0} map part.  You no longer have access to the map.", Utils.GetAppName()));
                }
                else
                {
                    reportMessage("Error encounter in 'setFinalTopicProperties'.  " + updateProps.Message, ReporterMessageType.Error);
                    UIMessaging.ShowErrorMsg(
                        Utils.StringFormat("Unable to finish the refresh of the {0} map part. {1}",
                                           Utils.GetAppName(),
                                           updateProps.Message));
                }
            }
            finally
            {
                disposeSpaiMapPart();
            }
        }

        /// <summary>
        /// Uses only the first recorded error; a failure while building it is logged and replaced
        /// by the general refresh error message. With no errors it returns an empty string.
        /// </summary>
        private string createSPAISyncErrSummary()
        {
            string summary = "";
            try
            {
                if (_errors != null && _errors.Count > 0)
                {
                    CommandError firstError = _errors.Items[0];
                    summary = ErrorHandling.GetErrorSummary(firstError);
                }
            }
            catch (Exception summExc)
            {
                Logging.LogException(summExc, "error creating sync error summary");
                summary = Res.ErrMsg_RefreshingMapPartGeneral;
            }

            return summary;
        }

        /// <summary>
        /// Stops, disposes and clears the timer; with no timer it does nothing.
        /// </summary>
        private void cleanupTimer()
        {
            if (_wrapUpTimer != null)
            {
                _wrapUpTimer.Stop();
                _wrapUpTimer.Dispose();
                _wrapUpTimer = null;
            }
        }

        /// <summary>
        /// Creates the timer once with a 1000 ms interval and reuses it on later calls. A Windows
        /// Forms timer raises Tick through the UI thread's message loop, so the retries run on that
        /// thread.
        /// </summary>
        private void startWrapUpTimer()
        {
            if (_wrapUpTimer == null)
            {
                _wrapUpTimer = new Timer();
                _wrapUpTimer.Tick += wrapUpTimer_Tick;
                _wrapUpTimer.Interval = 1000;
            }

            _wrapUpTimer.Start();
        }

        #endregion

        #region event handlers

        private void wrapUpTimer_Tick(object sender, EventArgs e)
        {
            wrapUpTopic();
        }

        #endregion
    }
}
