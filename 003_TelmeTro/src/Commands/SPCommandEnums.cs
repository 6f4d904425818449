/*
 * Declares the result values of a command and the callback signatures that commands use to report
 * start, finish, child-command progress, general errors and per-item errors.
 */
using TelmeTro.Data;

namespace TelmeTro.Commands
{
  public enum CommandResult
  {
    /// <summary>
    /// Unknown is 0, so a CommandResult that was never assigned reads as Unknown.
    /// </summary>
    Unknown = 0,
    Successful = 1,
    Failed = 2,
    Cancelled = 3
  }

  public delegate void ExecutionStartedEventHandler(object Sender);
  public delegate void ExecutionFinishedEventHandler(object Sender);
  /// <summary>
  /// The started child command is passed alongside the sender, so a listener can tell which child
  /// began.
  /// </summary>
  public delegate void ChildCommandStartedEventHandler(object Sender, SPCommand commandStarted);

  public delegate void ChildCommandFinishedEventHandler(object Sender, SPCommand commandCompleted);

  public delegate void HandleErrorCallback(CommandErrors.SPOperation operation,
                                           CommandErrors.ErrorCode error,
                                           string details,
                                           SharePointContext spContext,
                                           object[] errorData,
                                           bool stopExecution,
                                           bool isFatal,
                                           bool showInModeless);

  public delegate void HandleItemErrorCallback(DraraVan.Connectors.Item spItem,
                                               string details);
}
