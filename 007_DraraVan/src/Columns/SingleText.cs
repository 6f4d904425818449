using System.Xml;

namespace DraraVan.Columns
{
	/// <summary>
	/// Column containing a single line of text.
	/// </summary>
	public class SingleText : BaseColumn
	{
		public const string cDefaultType = "Text";

		public SingleText(string name) : base(name, cDefaultType) {}
		public SingleText(XmlNode column) : base(column) {}

		public override bool IsText { get { return true; } }

		public string GetValue(string s)
		{
			return s == null ? "" : s;
		}
	}
}
