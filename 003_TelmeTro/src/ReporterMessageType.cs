/*
 * Message kinds whose values are distinct powers of two, so they can be combined as bit flags.
 */
namespace TelmeTro
{
  public enum ReporterMessageType
  {
    Unknown = 0,
    Standard = 1,
    Details = 2,
    Starting = 4,
    Completed = 8,
    Warning = 16,
    Error = 32,
    Cancelled = 64,
    ObjectCreation = 128,
    ObjectDisposal = 256,
    DraraVanands = 512,
  }

}
