using System;

namespace TelmeTro.Commands
{
    /// <summary>
    /// Implementation of an interface
    /// that provides commands
    /// to execute against
    /// SharePoint.
    /// </summary>
    public interface ISPCommand : IDisposable
    {
        /// <summary>
        /// Event fires when the command is 
        /// done executing.
        /// </summary>
        event ExecutionFinishedEventHandler ExecutionFinished;

        /// <summary>
        /// Executes the local command against the SharePoint site.
        /// </summary>
        /// <returns>True if successful.</returns>
        bool Execute();

        /// <summary>
        /// Executes the local command against the SharePoint site.
        /// </summary>
        /// <param name="useWaitCursor">If true, command is executed asynchronously.</param>
        /// <returns>True if successful.</returns>
        bool Execute(bool useWaitCursor);

        /// <summary>
        /// Cancels execution, but maintains sync data
        /// that was completed before the cancellation
        /// so that user can try again by calling
        /// ISPCommand.Execute().
        /// </summary>
        /// <returns>True if cancellation successful.</returns>
        bool Cancel();

        /// <summary>
        /// Soft cancel to prevent any messages from being displayed.
        /// </summary>
        bool Cancel(bool silent);

        /// <summary>
        /// Determines if the command
        /// is currently being executed.
        /// </summary>
        bool IsExecuting { get; }

        /// <summary>
        /// Gets / sets if the command is silent
        /// regarding user permissions.  If set to false, exceptions will not be thrown
        /// if the user does not have appropriate permissions to perform
        /// the command.
        /// </summary>
        bool IsSilent { get; set; }
        /// <summary>
        /// These four flags report the outcome of the last execution and are read alongside Result.
        /// </summary>
        bool FatalError { get; }
        bool Cancelled { get; }
        bool Failed { get; }
        bool Success { get; }

        /// <summary>
        /// Gets / sets the key that will be used
        /// to make the item distinct from other items
        /// passed to / from MindManager.
        /// </summary>
        string Key { get; set; }

        /// <summary>
        /// Path of parent reporter keys under which this command's reporter is nested.
        /// </summary>
        string ReporterKeyPath { get; set; }

        /// <summary>
        /// Gets / sets the activity key
        /// to use for creating nested activity
        /// reporters.
        /// </summary>
        string ReporterKey { get; set; }

        /// <summary>
        /// Gets the status code of the synchronization.
        /// </summary>
        CommandResult Result { get; }

        /// <summary>
        /// Gets / sets a nested objective or task reporter.
        /// </summary>
        INestedActivityReporter NestedReporter { get; set; }
        /// <summary>
        /// Errors collected during execution, settable so a caller can share one collection across
        /// commands.
        /// </summary>
        CommandErrors Errors { get; set; }
    }

    /// <summary>
    /// Callback used to pass status text from a running command to the UI.
    /// </summary>
    public delegate void ReportMessageCallback(string message);
}
