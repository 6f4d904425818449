using System;
using System.Xml;

namespace DraraVan.Columns
{
	/// <summary>
	/// Column holding an address and its description, sent by the server as "url, description".
	/// </summary>
	public class HyperlinkOrPicture : BaseColumn
	{
		public const string cDefaultType = "URL";

		public HyperlinkOrPicture(string name) : base(name, cDefaultType) {}
		public HyperlinkOrPicture(XmlNode column) : base(column) {}

		/// <summary>
		/// The address part, or null when there is none.
		/// </summary>
		public Uri GetValue(string s)
		{
			if (s == null || s.Length == 0)
				return null;
			int i = s.IndexOf(", ");
			Uri uri;
			return Uri.TryCreate(i == -1 ? s : s.Substring(0, i), UriKind.Absolute, out uri) ? uri : null;
		}
	}
}
