namespace DraraVan.Data
{
	/// <summary>
	/// Data type that adds nothing beyond the base columns.
	/// </summary>
	public class HyperlinksData : BaseData
	{
		#region Constructors
		/// <summary>
		/// Default constructor. (for factory)
		/// </summary>
		public HyperlinksData()
		{
		}
		#endregion
	}
}
