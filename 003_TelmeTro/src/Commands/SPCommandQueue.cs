/*
 * Runs a set of child commands stored by key, either all at once or one after another, and ends
 * itself when they are done. addToCommandQueue wires each child's ExecutionFinished to
 * aSyncCommand_ExecutionFinished. For a successful child, that handler lowers
 * _galvomexUnfinishedCommandCount. In serial mode it then disposes and removes the child, when
 * _disposeOnSerialEndExecution is set, and starts the next; in parallel mode it checks whether
 * everything has finished. A cancelled or unsuccessful child ends the whole queue with that
 * outcome. Subclasses fill the queue, then call executeSubCommands.
 */
using System;
using System.Collections.Generic;
using System.Text;
using DraraVan;
using TelmeTro.Data;
using System.Linq;
using TelmeTro.Commands;

namespace TelmeTro.Commands
{
  public abstract class SPCommandQueue : SPCommand
  {
    #region Events

    public event ChildCommandStartedEventHandler ChildCommandStarted;
    public event ChildCommandFinishedEventHandler ChildCommandFinished;

    #endregion

    /// <summary>
    /// Serial mode picks children by their position in Keys, so positions shift when finished
    /// children are removed.
    /// </summary>
    protected Dictionary<string, ISPCommand> _commands = new Dictionary<string, ISPCommand>();
    /// <summary>
    /// Raised before each child's Execute and lowered only when a child finishes successfully.
    /// </summary>
    protected int _galvomexUnfinishedCommandCount = 0;
    /// <summary>
    /// Used only when finished children are kept; starts at -1 so the first increment selects
    /// position 0.
    /// </summary>
    protected int _currentOperationIndex = -1;
    protected string _commandTitle = "";
    protected bool _childrenExecuting = false;
    /// <summary>
    /// Set by executeAll; parallel completion waits for it together with a zero count.
    /// </summary>
    protected bool _allCommandsExecuted = false;
    /// <summary>
    /// When true, serial mode disposes and removes each finished child, so the next child is always
    /// the first key.
    /// </summary>
    protected bool _disposeOnSerialEndExecution = true;
    protected bool _serialExecution = false;
    protected bool _endOnChildCancel = true;
    protected bool _endOnChildError = false;


    public SPCommandQueue()
    {
    }

    public SPCommandQueue(string reporterKeyPath, ref CommandErrors errors)
      : base(reporterKeyPath, ref errors )
    { 
    }
    
    ~SPCommandQueue()
    {
      this.Dispose();
    }

    protected override void dispose()
    {
      try
      {
        // The base runs first, then each child is disposed using a copy of the keys, so a child
        // that changes the dictionary does not break the loop.
        base.dispose();
        if (_commands != null)
        {
          List<string> keys = new List<string>(_commands.Keys);
          foreach (string key in keys)
          {
            if (_commands.ContainsKey(key))
            {
              _commands[key].Dispose();
            }
          }
        }
        // CommandCount returns 0 after this.
        _commands = null;
      }
      finally
      {
        System.GC.SuppressFinalize(this);
      }
    }

    public bool SerialExecution
    {
      get{return _serialExecution; }
      set{_serialExecution = value;}
    }
    public int CommandCount
    {
      get
      {
        if (_commands == null)
        {
          return 0;
        }
        else
        {
          return _commands.Count;
        }
      }
    }

    public bool ContainsKey(string key)
    {
      return _commands.ContainsKey(key);
    }

    protected bool executeSubCommand(string key)
    {
      reportDetailsMsg("executeSubCommand.  key = " + key);
      bool result = false;
      // Returns false for an unknown key or a child that is already running; neither case records
      // an error.
      if (_commands.ContainsKey(key))
      {
        reportDetailsMsg("executeSubCommand.  key = " + key);
        ISPCommand command = _commands[key];
        if (!command.IsExecuting)
        {
          result = executeSubCommand(command);
        }
        else
        {
          reportMessage("subcommand " + key + " is already executing.");
        }
      }
      else
      {
        reportMessage("key + " + key + " does not exist in command queue.", ReporterMessageType.Warning);
      }
      return result;
    }

    protected bool executeSubCommand(ISPCommand command)
    {
      bool result = true;
      try
      {
        reportDetailsMsg("executeSubCommand with command object.  Incrementing unfinished count and callin Execure.");
        // Counted before Execute, so a child that finishes inside Execute lowers a count that
        // already includes it, for example 0 to 1, then back to 0.
        _galvomexUnfinishedCommandCount++;
        result = command.Execute();
        // Raised after Execute returns, so for a child that finishes synchronously this event
        // follows its finished event; a child that is not an SPCommand is passed as null.
        fireChildCommandStarted(command as SPCommand);
      }
      catch (Exception ex)
      {
        result = false;
        reportMessage("CommandQueue Error executing sub command. " + ex.Message);
        // A thrown Execute fails the whole queue.
        endExecution(CommandResult.Failed);
      }
      return result;
    }

    protected void checkForEndExecution()
    {
      // A fatal error ends the queue as Failed in either mode.
      if (this.FatalError)
      {
        this.endExecution(CommandResult.Failed);
      }
      else if (_serialExecution)
      {
        reportDetailsMsg("_galvomexUnfinishedCommandCount= " + _galvomexUnfinishedCommandCount.ToString() + ", _commands.Count= " + _commands.Count.ToString());
        // Serial runs end once no child is outstanding or the queue is empty, as Failed if any
        // error was recorded, otherwise as Successful.
        if (_galvomexUnfinishedCommandCount == 0 || _commands.Count == 0)
        {
          if (this.Errors != null && this.Errors.Count > 0)
          {
            endExecution(CommandResult.Failed);
          }
          else
          {
            endExecution(CommandResult.Successful);
          }
        }
      }
      else
      {
        // A child that finished before executeAll started the last child produces this warning;
        // the queue does not end yet.
        if (_galvomexUnfinishedCommandCount == 0 && !_allCommandsExecuted)
        {
          reportMessage("_galvomexUnfinishedCommandCount is 0, but _allCommandsExecuted is false.", ReporterMessageType.Warning);
        }

        // Parallel runs end only after every child was started and none is outstanding; recorded
        // errors give Failed, a pending cancel gives Cancelled, otherwise Successful.
        if (_allCommandsExecuted && _galvomexUnfinishedCommandCount <= 0)
        {
          if (this.Errors != null && this.Errors.Count > 0)
          {
            endExecution(CommandResult.Failed);
          }
          else if (_result == CommandResult.Cancelled)
          {
            endExecution(CommandResult.Cancelled);
          }
          else
          {
            endExecution(CommandResult.Successful);
          }
        }
      }
    }


    #region protected methods

    protected override void endExecution(CommandResult result)
    {
      // Cleared so that a later executeSubCommands can start a new serial run.
      _childrenExecuting = false; 
      base.endExecution(result);
    }

    /// <summary>
    /// Hook called for every finished child before the queue checks its result.
    /// </summary>
    protected virtual void childCommandCompleted(string key)
    {
    }

    protected void resetCommands()
    {
      // Replaces the collection without disposing the previous children or removing their event
      // handlers.
      _commands = new Dictionary<string, ISPCommand>();
    }

    protected override bool cancelOperation()
    {
      // Unlike the base, this does not end the queue; the cancelled child's finished event ends it
      // as Cancelled.
      reportDetailsMsg("CommandQueue cancelOperation.  Cancelling all suboperations");
      cancelAllSubOperations();
      _result = CommandResult.Cancelled;
      return true;
    }

    protected void addToCommandQueue(ISPCommand aSyncCommand)
    {
      reportDetailsMsg("In addToCommandQueue.");
      // For a duplicate key the new command is disposed and the existing one is kept.
      if (!_commands.ContainsKey(aSyncCommand.Key))
      {
        _reporterKeyCounter++;
        // The handler is attached before the child is stored, so every stored child reports back
        // to this queue.
        aSyncCommand.ExecutionFinished += new ExecutionFinishedEventHandler(aSyncCommand_ExecutionFinished);
        _commands.Add(aSyncCommand.Key, aSyncCommand);
        reportMessage("CREATION: " + aSyncCommand.Key + " not part of command collection.  Successfully added.");
      }
      else
      {
        reportMessage("CREATION: Cannot add " + aSyncCommand.Key + " a command with that key already exists.");
        aSyncCommand.Dispose();
      }
    }

    /// <summary>
    /// This method loops through all commands and executes them.
    /// </summary>
    protected void executeSubCommands()
    {
      if (_serialExecution)
      {
        reportDetailsMsg("Executing sub commands.  _serialExecution is true.");
        // A serial run already in progress is not restarted.
        if (!_childrenExecuting)
        {
          startSerialExecution();
        }
        else
        {
          reportMessage("_childrenExecuting is true. No need to start sub command execution.");
        }
      }
      else
      {
        reportDetailsMsg("Executing sub commands.  _serialExecution is false.");
        executeAll();
      }
    }

    protected void startSerialExecution()
    {
      // An empty queue goes straight to checkForEndExecution, which ends it as Successful unless
      // errors were recorded.
      _currentOperationIndex = -1;
      if (_commands.Count > 0)
      {
        reportDetailsMsg("startSerialExecution.  _commands.Count > 0");
        _childrenExecuting = true;
        executeNext();
      }
      else
      {
        reportDetailsMsg("startSerialExecution.  _commands.Count <= 0.  Calling checkForEndExecution");
        checkForEndExecution();
      }
    }

    /// <summary>
    /// Starts executing all loaded commands.
    /// </summary>
    protected void executeAll()
    {
      // Keys a, b and c: the flag turns true at i = 2, before c starts, so if c finishes inside
      // Execute its handler can already end the queue. An empty queue ends at once as Successful.
      if (_commands.Keys != null && _commands.Keys.Count > 0)
      {
        reportDetailsMsg("executeAll.  _commands.Keys != null && _commands.Keys.Count > 0");
        List<string> keys = new List<string>(_commands.Keys);
        for (int i = 0; i < keys.Count; i++)
        {
          if (i == (keys.Count - 1))
          {
            _allCommandsExecuted = true;
          }
          executeSubCommand(keys[i]);
        }
        _allCommandsExecuted = true;
      }
      else
      {
        reportDetailsMsg("executeAll.  No commands to execute.  Calling endExecution.");
        endExecution(CommandResult.Successful);
      }
    }

    // get the next command key
    protected string getNextCommandKey()
    {
      string result = "";
      // With disposal on, finished children are removed, so the first key is next. Otherwise the
      // index advances: with three children it gives positions 0, 1 and 2, then an empty key that
      // ends the run.
      if (_disposeOnSerialEndExecution)
      {
        if (_commands.Count > 0)
        {
          result = _commands.Keys.ElementAt(0);
        }
      }
      else
      {
        _currentOperationIndex++;
        if (_commands.Count > _currentOperationIndex)
        {
          result = _commands.Keys.ElementAt(_currentOperationIndex);
        }
      }
      return result;
    }

    protected virtual void executeNext()
    {
      reportDetailsMsg("executeNext: , _commands.Count = " + _commands.Count.ToString() + ", _disposeOnSerialEndExecution=  " + _disposeOnSerialEndExecution.ToString());
      string nextCmdKey = getNextCommandKey();
      reportDetailsMsg("executeNext: nextCmdKey = " + nextCmdKey);
      ISPCommand nextCmd = null;
      // A blank or missing key means nothing is left, so the queue checks whether to end.
      if (!Utils.IsBlank(nextCmdKey) && _commands.ContainsKey(nextCmdKey))
      {
        nextCmd = _commands[nextCmdKey];
      }

      if (nextCmd != null)
      {
        executeSubCommand(nextCmd);
      }
      else
      {
        reportDetailsMsg("executeNext: No Command to execute. Checking for endExecution.");
        checkForEndExecution();
      }
    }

    protected virtual void removeCommand(string commandKey)
    {
      // Unknown keys are ignored.
      if (_commands.ContainsKey(commandKey))
      {
        _commands.Remove(commandKey);
      }
    }

    #endregion


    #region Events

    private bool cancelAllSubOperations()
    {
      reportDetailsMsg("cancelAllSubOperations");
      bool result = true;
      try
      {
        if (_commands != null)
        {
          // Keys are copied because a child's cancel can trigger its finished handler, which may
          // remove it from the dictionary.
          List<string> keys = new List<string>(_commands.Keys);
          reportMessage("cancelAllSubOperations: key count is " + keys.Count.ToString());
          foreach (string key in keys)
          {
            if (_commands.ContainsKey(key))
            {
              if (!_commands[key].Cancel())
              {
                result = false;
              }
            }
          }
        }
      }
      catch (Exception ex)
      {
        // An exception while cancelling is recorded as an error that stops the queue.
        handleError(CommandErrors.SPOperation.CancelCommand, CommandErrors.ErrorCode.Unknown, ex.Message, _spContext, null, true, false);
        result = false;
      }
      return result;
    }

    private void aSyncCommand_ExecutionFinished(object Sender)
    {
      try
      {
        reportDetailsMsg("ExecutionFinished");
        ISPCommand command = Sender as ISPCommand;
        // Listeners are told before the queue acts on the child's result.
        fireChildCommandFinished(command as SPCommand);
        string key = command.Key;
        reportDetailsMsg("ExecutionFinished:  Calling childCommandCompleted");
        childCommandCompleted(key);

        // A cancelled child cancels the whole queue; it is disposed after the queue's own finished
        // event has fired.
        if (command.Cancelled)
        {
          reportDetailsMsg("ExecutionFinished:  command was cancelled and endOnChildCancelled = true.  Ending execution.");
          _cancelled = true;
          endExecution(CommandResult.Cancelled);
          checkForCommandDisposal(command);
        }
        else if (!command.Success)
        {
          // An error occurred.
          reportMessage("ExecutionFinished:  command not successful,  _endOnChildError is true.  Ending execution.");
          // Any child that is neither cancelled nor successful fails the queue; the unfinished
          // count is not lowered, because the queue has already ended.
          endExecution(CommandResult.Failed);
          checkForCommandDisposal(command);
        }
        else
        {
          reportDetailsMsg("ExecutionFinished: command.Success = " + command.Success.ToString() + ", _fatalError = " + _fatalError.ToString() + ", _serialExecution = " + _serialExecution.ToString() + ", _galvomexUnfinishedCommandCount = " + _galvomexUnfinishedCommandCount.ToString());
          // Only successful children lower the count checked by checkForEndExecution.
          _galvomexUnfinishedCommandCount--;
          if (_serialExecution)
          {
            checkForCommandDisposal(command);
            // After a fatal error the next child is not started.
            if (!_fatalError)
            {
              executeNext();
            }
          }
          else
          {
            checkForEndExecution();
          }
        }
      }
      catch (Exception ex)
      {
        // Any exception in this handler, including one thrown by a listener, ends the queue as
        // Failed.
        handleError(CommandErrors.ErrorCode.Unknown, ex.Message, null, true, false);
      }
    }

    private void fireChildCommandStarted(SPCommand commandStarted)
    {
      reportDetailsMsg("raising ChildCommandStarted event.");
      if (this.ChildCommandStarted != null)
      {
        this.ChildCommandStarted(this, commandStarted);
      }
    }

    private void fireChildCommandFinished(SPCommand commandCompleted)
    {
      reportDetailsMsg("raising ChildCommandFinished event.");
      if (this.ChildCommandFinished != null)
      {
        this.ChildCommandFinished(this, commandCompleted);
      }
    }

    private void checkForCommandDisposal(ISPCommand command)
    {
      reportDetailsMsg("checkForCommandDisposal: _serialExecution = " + _serialExecution.ToString() + ", _disposeOnSerialEndExecution = " + _disposeOnSerialEndExecution.ToString());
      // Children are disposed and removed only in serial mode with _disposeOnSerialEndExecution
      // set; in parallel mode they stay until the queue is disposed.
      if (_serialExecution && _disposeOnSerialEndExecution)
      {
        reportDetailsMsg("checkForCommandDisposal: Disposing command " + command.Key);
        command.Dispose();
        reportDetailsMsg("checkForCommandDisposal: Removing command " + command.Key);
        removeCommand(command.Key);
      }
    }

    #endregion


    #region Private methods

    /// <summary>
    /// Example: "a:b:c" gives currentKey "a" and subKeys "b:c"; a key without the delimiter gives
    /// itself and an empty subKeys; a blank key gives two empty strings.
    /// </summary>
    private void parseQualifiedKey(string qualifiedKey, out string currentKey, out string subKeys)
    {
      currentKey = "";
      subKeys = "";
      if (Utils.IsBlank(qualifiedKey))
      {
        return;
      }
      else
      {
        if (qualifiedKey.Contains(_keyDelimiter))
        {
          string[] keys = qualifiedKey.Split(_keyDelimiter.ToCharArray());
          if (keys.Length > 0)
          {
            currentKey = keys[0];
          }
          StringBuilder keyBuilder = new StringBuilder();
          for (int i = 1; i < keys.Length; i++)
          {
            if (keyBuilder.Length == 0)
            {
              keyBuilder.Append(keys[i]);
            }
            else
            {
              keyBuilder.Append(_keyDelimiter + keys[i]);
            }
          }
          subKeys = keyBuilder.ToString();
        }
        else
        {
          currentKey = qualifiedKey;
        }
      }
    }

    #endregion
  }
}
