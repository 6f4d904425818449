using System.Collections.Generic;

namespace DraraVan.Data
{
	/// <summary>
	/// Document library item: its file reference, folder and name on top of the base columns.
	/// </summary>
	public class DocumentData : BaseData
	{
		public const string cIDSeparator = ";#";

		public readonly string[] cBaseDocumentColumns = { cLocation, cDirectory, cObjType, cBaseName };

		public override List<string> RequiredColumnNames
		{
			get
			{
				var columns = new List<string>(base.RequiredColumnNames);
				columns.AddRange(cBaseDocumentColumns);
				return columns;
			}
		}

		public DocumentData()
		{
		}

		/// <summary>
		/// "5;#sites/a/Docs/f.doc" gives "sites/a/Docs/f.doc"; a missing value gives "".
		/// </summary>
		private static string withoutID(Connectors.Item item, string columnName)
		{
			string s = item.GetAttributeValue(columnName);
			if (s == null)
				return "";
			int i = s.IndexOf(cIDSeparator);
			return i == -1 ? s : s.Substring(i + cIDSeparator.Length);
		}

		public static string GetFileReference(Connectors.Item item)
		{
			return withoutID(item, cLocation);
		}

		public static string GetParentFileReference(Connectors.Item item)
		{
			return withoutID(item, cDirectory);
		}

		/// <summary>
		/// The last segment of the file reference without its extension.
		/// </summary>
		public static string GetFileName(Connectors.Item item)
		{
			string s = GetFileReference(item);
			s = s.Substring(s.LastIndexOf('/') + 1);
			int i = s.LastIndexOf('.');
			return i == -1 ? s : s.Substring(0, i);
		}

		public static string GetFileExtension(Connectors.Item item)
		{
			string s = GetFileReference(item);
			s = s.Substring(s.LastIndexOf('/') + 1);
			int i = s.LastIndexOf('.');
			return i == -1 ? "" : s.Substring(i + 1);
		}
	}
}
