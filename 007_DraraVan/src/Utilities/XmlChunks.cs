/*
 * Text templates for building list update batches and full-text search requests; the {n}
 * placeholders are filled with string.Format-style arguments.
 */
namespace DraraVan.Utilities
{
	public class XmlChunks
	{
		public const string cXMLMarker = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
		/// <summary>
		/// {0} is the view name; the RootFolder variant adds the folder path as {1}.
		/// </summary>
		public const string cCAMLOpenBatch = "<Batch OnError=\"Continue\" PreCalc=\"TRUE\" ListVersion=\"0\" ViewName=\"{0}\">";
		public const string cCAMLOpenBatchPath = "<Batch OnError=\"Continue\" PreCalc=\"TRUE\" ListVersion=\"0\" ViewName=\"{0}\" RootFolder=\"{1}\">";
        /// <summary>
        /// {0} is the method ID and {1} is one of the New, Delete or Update commands below.
        /// </summary>
        public const string cCAMLOpenMethod = "<Method ID=\"{0}\" Cmd=\"{1}\">";
		public const string cCAMLCloseMethod = "</Method>";
		public const string cCAMLCloseBatch = "</Batch>";
		public const string cCAMLCreate = "New";
		public const string cCAMLDelete = "Delete";
		public const string cCAMLUpdate = "Update";
		/// <summary>
		/// The value in {1} is inserted as is, so any XML escaping falls to the caller.
		/// </summary>
		public const string cCAMLUpdateField = "<Field Name=\"{0}\">{1}</Field>";
        public const string cCAMLField = "<FieldRef Name='{0}' />";
        public const string cCAMLGetItem = "<Where><Eq><FieldRef Name='ID' /><Value Type='Integer'>{0}</Value></Eq></Where>";
		public const string cUserEmail = "<User Email='{0}'/>";
		public const string cDefaultProperties = "DEFAULTPROPERTIES";

        /// <summary>
        /// Each Begin text ends with WHERE, so the condition goes between it and the matching End;
        /// the first End orders results by rank, descending.
        /// </summary>
        public const string cMSSQLFTBegin = "SELECT Size, Rank, Path, ContentType, Title, Description, Write FROM portal..scope() WHERE";
        public const string cMSSQLFT2010Begin = "SELECT Size, Rank, Path, Title, Description from Scope() WHERE";
        public const string cMSSQLFTEnd = " ORDER BY \"RANK\" DESC --";
        public const string cMSSQLFT2010End = "";

        public const string cMicrosoftSearchReponse = "urn:Microsoft.Search.Response";
        public const string cMicrosoftSearchResponseDocument = "urn:Microsoft.Search.Response.Document";

	    /// <summary>
	    /// Requests seven properties and sorts results by Rank, descending.
	    /// </summary>
	    public const string cPresetPropertiesAndSort =
            "<Properties>" +
            "<Property name=\"ContentType\" />" +
            "<Property name=\"Rank\" />" +
            "<Property name=\"Title\" />" +
            "<Property name=\"Author\" />" +
            "<Property name=\"Size\" />" +
            "<Property name=\"Path\" />" +
            "<Property name=\"Description\" />" +
            "</Properties>" +
            "<SortByProperties>" +
            "<SortByProperty name=\"Rank\" direction=\"Descending\" order=\"1\"/>" +
            "</SortByProperties>";
	}
}
