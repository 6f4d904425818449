using System.Xml;

namespace DraraVan.Columns
{
	/// <summary>
	/// Column whose value points at an item of another list, sent by the server as "id;#text".
	/// </summary>
	public class Lookup : BaseColumn
	{
		public const string cDefaultType = "Lookup";
		public const string cSeparator = ";#";

		public Lookup(string name) : base(name, cDefaultType) {}
		public Lookup(XmlNode column) : base(column) {}

		public override bool IsText { get { return true; } }

		/// <summary>
		/// The text part of a lookup value: "3;#Design" gives "Design"; a value without an id is
		/// returned as it is.
		/// </summary>
		public static string ParseValue(string s)
		{
			if (s == null)
				return "";
			int i = s.IndexOf(cSeparator);
			return i == -1 ? s : s.Substring(i + cSeparator.Length);
		}

		public string GetValue(string s)
		{
			return ParseValue(s);
		}

		public override string GetFormattedValue(string theValue)
		{
			return ParseValue(theValue);
		}
	}
}
