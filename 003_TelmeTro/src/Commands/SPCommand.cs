/*
 * Gives commands a shared lifecycle. Execute optionally turns on the wait cursor and calls
 * startExecution, which resets the result, raises ExecutionStarted, reports the start and marks
 * the command as executing. Subclasses later finish through endExecution, cancelOperation or
 * handleError. endExecution acts only while _isExecuting is true, so a started command is finished
 * once: it stores the result, calls finishExecution, reports completion, raises ExecutionFinished
 * and clears the wait cursor. Errors gather in _errors, and progress messages go to a nested
 * activity reporter under a key built from the parent key path and this command's own key.
 */
using System;
using TelmeTro.Data;
using TelmeTro.Properties;
using GalvomexConnectors = DraraVan.Connectors;
using TelmeTro.Commands;
using TelmeTro.ErrorsAndReporting;


namespace TelmeTro.Commands
{
  /// <summary>
  /// Subclasses start their real work in an override of startExecution and must end it through
  /// endExecution or handleError, because only those raise ExecutionFinished.
  /// </summary>
  public abstract class SPCommand : ISPCommand, IDisposable
  {
    /// <summary>
    /// Set by endExecution from the final result; the Cancelled property also checks _result, which
    /// a queue can set to Cancelled before it has ended.
    /// </summary>
    protected bool _cancelled = false;
    protected bool _fatalError = false;
    /// <summary>
    /// Guard for endExecution: true from the end of startExecution until the first endExecution, so
    /// a second end call only clears the wait cursor.
    /// </summary>
    protected bool _isExecuting = false;
    /// <summary>
    /// Remembered from Execute so endExecution can turn Application.UseWaitCursor back off.
    /// </summary>
    protected bool _useWaitCursor = false;
    protected CommandErrors _errors;
    protected CommandErrors.SPOperation _operation;
    protected CommandResult _result = CommandResult.Unknown;
    protected int _reporterKeyCounter = 0;
    /// <summary>
    /// Every report and update helper does nothing while this is null, as it is after the
    /// parameterless constructor.
    /// </summary>
    protected INestedActivityReporter _nestedReporter = null;
    protected SubReporter _galvomexSubReporter = null;

    #region Events

    public event ExecutionStartedEventHandler ExecutionStarted;
    public event ExecutionFinishedEventHandler ExecutionFinished;

    #endregion

    /// <summary>
    /// Prefix put in front of each reported message, giving for example "SPCom: Cancel".
    /// </summary>
    protected string _logCmdNamd = "SPCom";
    /// <summary>
    /// Separator used when splitting qualified keys of the form "parent:child".
    /// </summary>
    protected readonly string _keyDelimiter = ":";
    protected string _errorSummary = "";
    protected string _title = "";
    protected string _key = "";
    protected string _commandName = "";
    /// <summary>
    /// When false, the start and completion entries are not written, though the events still fire.
    /// </summary>
    protected bool _reportStartAndCompletion = true;
    /// <summary>
    /// Defaults to true, so reportError writes only to the reporter and log and shows no message
    /// box unless a caller clears it.
    /// </summary>
    protected bool _isSilent = true;
    /// <summary>
    /// Live context that is copied into each recorded CommandError; handleItemError writes the item
    /// ID and name into it, and those values stay for later errors.
    /// </summary>
    protected SharePointContext _spContext = new SharePointContext();
    protected string _parentReporterKeyPath = "";
    protected string _reporterKey = "";
    protected string _fullReporterKey = "";
    /// <summary>
    /// Holds the key used by the latest reportMessage, including keys the reporter generated for
    /// blank input.
    /// </summary>
    protected string _currentReporterKey = "";

    /// <summary>
    /// Takes the add-in reporter from the application context and a fresh key for this command.
    /// Both sub-reporter callbacks are routed to galvomexReportMessage, so connector output nests
    /// under this command's full key. That full key is computed here and again whenever
    /// ReporterKeyPath or ReporterKey is set.
    /// </summary>
    public SPCommand(string parentReporterKey, ref CommandErrors errors)
    {
      _nestedReporter = MMAppContext.Instance.AddInReporter;
      _reporterKey = _nestedReporter.GetReporterKey();
      _parentReporterKeyPath = parentReporterKey;
      _galvomexSubReporter = new SubReporter(new SubReporter.AddStepCallback(galvomexReportMessage), new SubReporter.SetMessageCallback(galvomexReportMessage));
      calculateFullReporterKey();
      _errors = errors;
    }

    /// <summary>
    /// Leaves the reporter, sub-reporter and keys unset, so messages are dropped until
    /// NestedReporter is assigned.
    /// </summary>
    public SPCommand()
    {
    }

    /// <summary>
    /// Routes finalization through Dispose, whose dispose step calls SuppressFinalize at the end.
    /// </summary>
    ~SPCommand()
    {
      string extremedebug = this.GetType().ToString() + "  " + _key;
      this.Dispose();
    }

    /// <summary>
    /// Any exception from dispose is logged here and not rethrown, so callers and the finalizer
    /// never see it.
    /// </summary>
    public void Dispose()
    {
      try
      {
        dispose();
      }
      catch (Exception ex)
      {
        Logging.LogException(ex, "Error disposing command object.  " + ex.Message);
      }
    }

    /// <summary>
    /// Exceptions during disposal are swallowed here so the finally always runs. Overrides should
    /// call this base so the sub-reporter is disposed and disconnectGalvomex runs.
    /// </summary>
    protected virtual void dispose()
    {
      try
      {
        reportDetailsMsg("Disposing " + this.GetType().ToString() + ":  " +_key);
        // The field is nulled after disposal, so a second Dispose call skips the sub-reporter.
        if(_galvomexSubReporter != null)
        {
          _galvomexSubReporter.Dispose();
          _galvomexSubReporter = null;
        }
        // Empty in this class; subclasses override it to drop their connector.
        disconnectGalvomex();
      }
      catch (Exception ex)
      {
      }
      finally
      {
        // Runs even when disposal threw, so an explicitly disposed command is not finalized and
        // disposed again.
        System.GC.SuppressFinalize(this);
      }
    }

    #region Interface members

    public CommandErrors Errors
    {
      get { return _errors; }
      set { _errors = value; }
    }
    
    public string ErrorSummary
    {
      get { return _errorSummary; }
    }

    public string Key
    {
      get { return _key; }
      set{ _key = value; }
    }

    /// <summary>
    /// Setting the parent path recomputes _fullReporterKey, so later messages nest under the new
    /// parent.
    /// </summary>
    public string ReporterKeyPath
    {
      get { return _parentReporterKeyPath; }
      set 
      { 
        _parentReporterKeyPath = value;
        calculateFullReporterKey();
      }
    }

    public string ReporterKey
    {
      get { return _reporterKey; }
      set 
      { 
        _reporterKey = value;
        calculateFullReporterKey();
      }
    }

    public bool IsSilent
    {
      get { return _isSilent; }
      set { _isSilent = value; }
    }

    public bool Cancelled
    {
      // True either when endExecution recorded a cancel or when _result was set to Cancelled while
      // the command is still running.
      get {return _cancelled || _result == CommandResult.Cancelled;}
    }

    public bool Failed
    {
      // Failed and Success both read _result, so both are false while the result is still Unknown.
      get { return _result == CommandResult.Failed; }
    }

    public bool IsExecuting
    {
      get { return _isExecuting; }
    }

    public bool FatalError
    {
      get { return _fatalError; }
    }

    public bool Success
    {
      get { return _result == CommandResult.Successful; }
    }

    public CommandResult Result
    {
      get { return _result; }
    }

    public INestedActivityReporter NestedReporter
    {
      get { return _nestedReporter; }
      set{ _nestedReporter = value; }
    }

    /// <summary>
    /// Executes the command.
    /// </summary>
    /// <returns>true if successfully executed, false otherwise</returns>
    public bool Execute()
    {
      // In this base class a true return means the command has started; the outcome is known only
      // later through Result or the ExecutionFinished event.
      return Execute(false);
    }

    public bool Execute(bool useWaitCursor)
    {
      bool executed = false;
      try
      {
        _useWaitCursor = useWaitCursor;
        if (_useWaitCursor)
        {
          System.Windows.Forms.Application.UseWaitCursor = true;
        }
        // If startExecution throws, handleError records the error and calls endExecution, whose
        // finally clears the wait cursor even when _isExecuting was never set.
        executed = startExecution();
      }
      catch (Exception ex)
      {
        handleError(ex.Message);
      }
      return executed;
    }

    /// <summary>
    /// Used to cancel a command.
    /// </summary>
    /// <returns>true if the command was cancelled, false otherwise</returns>
    public bool Cancel()
    {
      // Reports failures through handleError, which also ends the command as Failed.
      return Cancel(false);
    }

    public bool Cancel(bool silent)
    {
      bool result = true;
      try
      {
        reportDetailsMsg("Cancel");
        // A false return from cancelOperation only yields a warning and a false result; no error
        // is recorded.
        if(!cancelOperation())
        {
          reportMessage("Cancel: cancelOperation returned false for command with key " + this.Key, ReporterMessageType.Warning);
          result = false;
        }
        else
        {
          reportDetailsMsg("Cancel: cancelOperation returned true;");
        }
      }
      catch (Exception ex)
      {
        // When silent, a thrown exception is only logged; otherwise it is recorded and ends the
        // command as Failed.
        if (silent)
        {
          Logging.LogException(ex, Utils.StringFormat(Res.ErrMsg_CancelCommand, this._commandName, ex.Message));
        }
        else
        {
          handleError(CommandErrors.ErrorCode.Cancel, ex.Message, null, true, true);
        }
        result = false;
      }
      return result;
    }

    #endregion


    #region Virtual methods

    protected virtual bool startExecution()
    {
      // Reset before the event so handlers see Unknown. _isExecuting is set last, so an
      // endExecution reached from a start handler or the start report finds nothing to end.
      _result = CommandResult.Unknown;
      reportDetailsMsg("startExecution called.");
      fireExecutionStarted();
      if(_reportStartAndCompletion)
      {
        reportCommandStart();
      }
      _isExecuting = true;
      return true;
    }

    protected virtual bool cancelOperation()
    {
      reportDetailsMsg("cancelOperation called.");
      // The base cancel ends the command at once, which sets _cancelled, reports "Canceled" and
      // raises ExecutionFinished.
      endExecution(CommandResult.Cancelled);
      return true;
    }

    protected virtual void endExecution(CommandResult result)
    {
      try
      {
        reportDetailsMsg("endExecution called.  result is " + result.ToString());
        // For example, a handleError after a cancel finds _isExecuting false and only reaches the
        // finally block, so the first end result stands.
        if (_isExecuting)
        {
          _isExecuting = false;
          _result = result;
          _cancelled = _result == CommandResult.Cancelled;
          reportDetailsMsg("calling finishExecution");
          // finishExecution runs before completion reporting and the event, so listeners see
          // whatever state it leaves.
          finishExecution(_result);
          if(_reportStartAndCompletion)
          {
            reportCommandCompletion(_result);
          }
          fireExecutionFinished();
        }
        else
        {
          reportDetailsMsg("_isExecuting is false.  Nothing to end.");
        }
      }
      finally
      {
        // Runs even when nothing was executing or finishExecution threw, so the wait cursor is
        // cleared on every end call.
        if (_useWaitCursor)
        {
          System.Windows.Forms.Application.UseWaitCursor = false;
        }
      }
    }

    protected void fireExecutionStarted()
    {
      reportDetailsMsg("calling fireExecutionStarted.");
      if (this.ExecutionStarted != null)
      {
        // Handlers receive this command as their only argument and run synchronously on the
        // caller's thread.
        this.ExecutionStarted(this);
      }
    }

    protected void fireExecutionFinished()
    {
      reportDetailsMsg("calling fireExecutionFinished.");
      if (this.ExecutionFinished != null)
      {
        this.ExecutionFinished(this);
      }
    }

    /// <summary>
    /// Hook for subclasses, called once per finished run with the final result.
    /// </summary>
    protected virtual void finishExecution(CommandResult result)
    {
    }

    protected virtual void disconnectGalvomex()
    {
    }

    private void calculateFullReporterKey()
    {
      // Messages with no explicit parent are filed under this combined key.
      _fullReporterKey = NestedActivityReporter.AppendKey(_parentReporterKeyPath, _reporterKey);
    }

    /// <summary>
    /// Records the error with an Unknown operation.
    /// </summary>
    protected virtual void handleError(string details, SharePointContext spContext, bool stopExecution, bool isFatal)
    {
      handleError(CommandErrors.SPOperation.Unknown, CommandErrors.ErrorCode.Unknown, details, spContext, null, stopExecution, isFatal);
    }

    /// <summary>
    /// Default path: Unknown error code, stops execution, not fatal.
    /// </summary>
    protected virtual void handleError(string details)
    {
      handleError(_operation, CommandErrors.ErrorCode.Unknown, details, _spContext, null, true, false);
    }

    protected virtual void handleError(string details, bool stopExecution, bool isFatal)
    {
      handleError(_operation, CommandErrors.ErrorCode.Unknown, details, _spContext, null, stopExecution, isFatal);
    }

    protected virtual void handleError(GalvomexConnectors.BaseConnector GalvomexConnector, object[] errorData, bool stopExecution, bool isFatal)
    {
      // The details text is taken from the connector by SPUtils.GetGALVOMEXErrorMessage.
      string details = SPUtils.GetGALVOMEXErrorMessage(GalvomexConnector);
      handleError(_operation, CommandErrors.ErrorCode.Unknown, details, _spContext, errorData, stopExecution, isFatal);
    }

    protected virtual void handleError(CommandErrors.ErrorCode error, string details = "", object[] errorData = null, bool stopExecution = true, bool isFatal = false)
    {
      handleError(_operation, error, details, _spContext, errorData, stopExecution, isFatal);
    }

    protected virtual void handleError(CommandErrors.SPOperation operation, CommandErrors.ErrorCode error, string details, SharePointContext spContext, object[] errorData = null, bool stopExecution = true, bool isFatal = false)
    {
      handleError(_operation, error, details, _spContext, errorData, stopExecution, isFatal, false);
    }

    protected virtual void handleError(CommandErrors.SPOperation operation, CommandErrors.ErrorCode error,  string details, SharePointContext spContext, object[] errorData, bool stopExecution, bool isFatal, bool showInModeless)
    {
      // The error receives a clone of _spContext, not the live field that handleItemError keeps
      // changing.
      SharePointContext errorContext = (SharePointContext)_spContext.Clone();
      CommandError cmdError = new CommandError(operation, error, details, errorContext, errorData);
      // Creates a fresh collection when none was passed in, so errors are recorded even for the
      // parameterless constructor.
      if (_errors == null)
      {
        _errors = new CommandErrors();
      }
      _errors.Add(cmdError);
      Logging.Log(cmdError.ToLogString());
      // Passed as silent, so recording an error shows no message box here.
      reportError(cmdError, true);
      // The queue's checkForEndExecution reads this flag to end with Failed.
      _fatalError = isFatal;

      if(showInModeless)
      {
        string msg = ErrorHandling.GetModelessErrorMessage(error, errorData);
        UIMessaging.ShowInModelessMessage(msg);
      }

      // A fatal error ends the command even when stopExecution is false.
      if (stopExecution || isFatal)
      {
        endExecution(CommandResult.Failed);
      }
    }
    #endregion

    #region Protected methods

    private string createCommandErrorSummary()
    {
      // Example: with three recorded errors, the Failed text formatted with _commandName is
      // followed by OperationErrorCount formatted with "3".
      string summary = Res.OperationSummary_Failed;
      summary = Utils.StringFormat(summary, _commandName);
      if (_errors != null && _errors.Count > 0)
      {
        summary += Utils.StringFormat(Res.OperationErrorCount, _errors.Count.ToString());
      }
      return summary;
    }


    protected void handleItemError(GalvomexConnectors.Item spItem, string details)
    {
      // A null item is recorded with an empty name and ID.
      if (spItem != null)
      {
        handleItemError(spItem.DisplayName, spItem.ID, details);
      }
      else
      {
        handleItemError("", "", details);
      }
    }

    protected void handleItemError(string itemName, string itemID, string details)
    {
      _spContext.ItemID = itemID;
      _spContext.ItemName = itemName;
      // Item errors are recorded without stopping the command and with an Unknown operation.
      handleError(details, _spContext, false, false);
    }

    private void reportCommandStart()
    {
      // Creates the command's entry under its parent, keyed by _reporterKey with timing started;
      // reportCommandCompletion later appends to this same entry.
      reportMessage(_parentReporterKeyPath, _reporterKey, _commandName + " | Started", ReporterMessageType.Starting, true);
      reportMessage("Execution Started: " + DateTime.Now.ToLocalTime().ToLongTimeString());
    }

    private void reportCommandDisposal()
    {
      updateMessage(_parentReporterKeyPath, _reporterKey, _commandName + " | Disposed", ReporterMessageType.ObjectDisposal, true, true);
      reportMessage("Object Disposed: " + DateTime.Now.ToLocalTime().ToLongTimeString());
    }

    protected void reportError(string userMessage, string logOnlyInformation = "")
    {
      reportError(userMessage, logOnlyInformation, _isSilent);
    }

    protected void reportError(string userMessage, string logOnlyInformation, bool isSilent)
    {
      // The user sees a message box only when not silent; the reporter entry, _errorSummary and
      // the log are always written.
      if (!isSilent)
      {
        UIMessaging.ShowMsg(userMessage); 
      }
      reportMessage(userMessage, ReporterMessageType.Error);
      // Each call overwrites the summary, so ErrorSummary holds the latest error.
      _errorSummary = userMessage;
      Logging.LogError(userMessage + " " + logOnlyInformation);
    }

    protected void reportError(CommandError cmdError)
    {
      reportError(cmdError, _isSilent);
    }

    protected void reportError(CommandError cmdError, bool isSilent)
    {
      string message = cmdError.ToString();
      if (!isSilent)
      {
        UIMessaging.ShowMsg(message);
      }
      reportMessage(message, ReporterMessageType.Error);
      _errorSummary = message;
    }

    protected void reportCommandCreation()
    {
      // Meant to be called by subclasses after setting _commandName.
      reportMessage(_parentReporterKeyPath, _reporterKey, _commandName + ": Created", ReporterMessageType.ObjectCreation, true);
      reportMessage("Object Created: " + DateTime.Now.ToLocalTime().ToLongTimeString());
    }

    protected void reportCommandCompletion(CommandResult result)
    {
      try
      {
        // Passed to updateMessage's timing flag so the timed entry from reportCommandStart is
        // closed.
        bool startTimed = true;
        bool append = true;
        reportMessage("Execution Completed: " + DateTime.Now.ToLocalTime().ToLongTimeString());
        if (result == CommandResult.Successful)
        {
          updateMessage(_parentReporterKeyPath, _reporterKey, " | Completed : Successful", ReporterMessageType.Completed, append, startTimed);
        }
        else if (result == CommandResult.Cancelled)
        {
          updateMessage(_parentReporterKeyPath, _reporterKey, " | Completed : Canceled", ReporterMessageType.Cancelled, append, startTimed);
        }
        else
        {
          reportMessage(createCommandErrorSummary(), ReporterMessageType.Error);
          updateMessage(_parentReporterKeyPath, _reporterKey, " | Completed : Error", ReporterMessageType.Error, append, startTimed);
        }
      }
      catch(Exception ex)
      {
        // A reporting failure is only logged, so endExecution still goes on to raise
        // ExecutionFinished.
        Logging.LogException(ex, "Error reporting command completion.");
      }
    }

    protected void galvomexReportMessage(string message)
    {
      message = "GALVOMEX: " + message;
      // Used for both sub-reporter callbacks; each message becomes its own entry under the full
      // key.
      reportMessage(_fullReporterKey, "", message, ReporterMessageType.DraraVanands, false);
    }

    protected void reportDetailsMsg(string message)
    {
      // Dropped by shouldReportMessage unless the LogVerbose setting is on.
      reportMessage(message, ReporterMessageType.Details);
    }

    protected void reportMessage(string message)
    {
      reportMessage(_fullReporterKey, "", message, ReporterMessageType.Standard, false);
    }

    protected void reportMessage(string message, ReporterMessageType messageType)
    {
      reportMessage(_fullReporterKey, "", message, messageType, false);
    }

    protected void reportMessage(string subKey, string message, bool startTimed = false)
    {
      reportMessage(_fullReporterKey, subKey, message, ReporterMessageType.Standard, startTimed);
    }

    protected void reportMessage(string parentKey, string key, string message, ReporterMessageType messageType, bool startTimed = false)
    {
      try
      {
        if (shouldReportMessage(messageType) && _nestedReporter != null)
        {
          // A blank key is replaced by a new reporter key, so each such message becomes a new
          // child entry under parentKey.
          if (Utils.IsBlank(key))
          {
            key = _nestedReporter.GetReporterKey();
          }
          _currentReporterKey = key;
          _nestedReporter.AddMessage(parentKey, key, _logCmdNamd + ": " + message, messageType, startTimed);
        }
      }
      catch
      {
      }
    }

    protected void updateMessage(string subkey, string message, bool endTimed = false)
    {
      updateMessage(subkey, message, ReporterMessageType.Standard, endTimed, false);
    }

    protected void updateMessage(string subkey, string message, ReporterMessageType messageType, bool endTimed = false, bool append = false)
    {
      // Always targets an entry under this command's full key.
      updateMessage(_fullReporterKey, subkey, message, ReporterMessageType.Standard, endTimed, false);
    }

    protected void updateMessage(string parentKey, string subkey, string message, ReporterMessageType messageType, bool endTimed, bool append)
    {
      try
      {
        if (shouldReportMessage(messageType) && _nestedReporter != null)
        {
          // A blank subkey names no entry to update, so nothing is sent.
          if (Utils.IsBlank(subkey))
          {
            return;
          }

          // Only replacement text is prefixed; appended text such as " | Completed : Successful"
          // is added as given.
          if (!append)
          {
            message = _logCmdNamd + ": " + message;
          }

          _nestedReporter.UpdateMessage(parentKey, subkey, message, messageType, endTimed, append);
        }
      }
      catch
      {
      }
    }

    private bool shouldReportMessage(ReporterMessageType type)
    {
      bool result = true;
      // Only Details messages are filtered; every other type is reported.
      if(type == ReporterMessageType.Details && !Settings.Default.LogVerbose)
      {
        result = false;
      }
      return result;
    }

    #endregion
  }
}
