namespace DraraVan.Connectors
{
	/// <summary>
	/// Set options for the queries.
	/// </summary>
	public class QueryOptions
	{
		private bool mDateInUtc = true;

		/// <summary>
		/// Default is true.
		/// </summary>
		public bool DateInUtc
		{
			get { return mDateInUtc; }
		}
		
		/// <summary>
		/// Creates the default query caml.
		/// </summary>
		public string ToCaml()
		{
			return "";
		}
	}
}
