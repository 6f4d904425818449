/*
 * Passes each message assigned to Message, and each step prefixed with "Step: ", to
 * Logger.LogMessage.
 */
namespace DraraVan.Utilities
{
	public class ActivityReporter : IActivityReporter
	{
		public string Message
		{
			get
			{
				return null;
			}
			set
			{
				Logger.LogMessage(value);
			}
		}

		public void AddStep(string message)
		{
			Logger.LogMessage("Step: " + message);
		}
	}
}
