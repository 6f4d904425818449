using System;

namespace DraraVan.Utilities
{
	/// <summary>
	/// Conversions of the server's value formats.
	/// </summary>
	public class SharePoint
	{
		public const string cIDSeparator = ";#";

		/// <summary>
		/// The date format the server takes in UpdateListItems, e.g. 2024-05-01T08:00:00Z.
		/// </summary>
		public static string ToDateFormat(DateTime dateTime)
		{
			return new ISODateTime(dateTime).ToZuluString();
		}

		/// <summary>
		/// "1;#Ann Smith" gives "Ann Smith"; a value without an id is returned as it is.
		/// </summary>
		public static string ParseSPMemberToDisplayName(string member)
		{
			if (member == null)
				return "";
			int i = member.IndexOf(cIDSeparator);
			return i == -1 ? member : member.Substring(i + cIDSeparator.Length);
		}
	}
}
