namespace DraraVan.Utilities
{
	/// <summary>
	/// Receives the progress of a connector: the current message and the steps taken.
	/// </summary>
	public interface IActivityReporter
	{
		string Message { get; set; }

		void AddStep(string message);
	}
}
