/*
 * Contract for a reporter that adds, updates and removes messages by key, each placed under a
 * parent key path.
 */
namespace TelmeTro
{
  public interface INestedActivityReporter
  {
    void AddMessage(string parentKeyPath, string key, string message, ReporterMessageType messageType, bool startTimed);
    void UpdateMessage(string parentKeyPath, string key, string message, ReporterMessageType messageType, bool endTimed, bool append);
    void RemoveMessage(string key);
    string GetReporterKey();
  }
}
