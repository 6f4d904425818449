namespace DraraVan.Data
{
	/// <summary>
	/// Picture library item: files like a document library, so nothing is added to DocumentData.
	/// </summary>
	public class ImagingData : DocumentData
	{
		public ImagingData()
		{
		}
	}
}
