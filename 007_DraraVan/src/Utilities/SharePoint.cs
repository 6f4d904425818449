using System;

namespace DraraVan.Utilities
{
	/// <summary>
	/// Conversions of the server's value formats.
	/// </summary>
	public class SharePoint
	{
		public const string cIDSeparator = ";#";
		public const string cFolderContentTypeId = "0x0120";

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

		/// <summary>
		/// The list's create form for a new item, or a new folder, in the folder at folderPath
		/// (blank: the list's root), e.g. ".../NewForm.aspx?RootFolder=%2Fsites%2Fx%2FLists%2FT%2FA".
		/// </summary>
		public static Uri BuildCreateUri(Uri createUri, string folderPath, bool isFolder)
		{
			var query = new System.Collections.Generic.List<string>();
			if (!string.IsNullOrEmpty(folderPath))
				query.Add("RootFolder=" + Uri.EscapeDataString(folderPath));
			if (isFolder)
				query.Add("ContentTypeId=" + cFolderContentTypeId);
			var builder = new UriBuilder(createUri);
			builder.Query = string.Join("&", query.ToArray());
			return builder.Uri;
		}
	}
}
