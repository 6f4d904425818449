/*
 * Walks the HTML once with a regex that yields either a tag or a run of text, and maps each to RTF
 * after an Arial header. The result is not returned but raised through HtmlConverted.
 */
using System.Text;
using System.Text.RegularExpressions;
using System.Web;

namespace DraraVan.Utilities
{
	/// <summary>
	/// Turns an item's HTML description into RTF: paragraphs, line breaks, bold and italic are
	/// kept, other tags are dropped. HtmlConverted is raised with the result.
	/// </summary>
	public class HTMLToRTFConverter
	{
		public delegate void DraraVanConverterCallback(HTMLToRTFConverter sender, string rtf);

		public event DraraVanConverterCallback HtmlConverted;

		/// <summary>
		/// Group 1 holds a closing slash, group 2 the tag name and group 3 a run of text; any
		/// attributes fall into [^&gt;]*.
		/// </summary>
		private static readonly Regex sTag = new Regex(@"<(/?)\s*([a-zA-Z0-9]+)[^>]*>|([^<]+)");

		public void Convert(string html)
		{
			var sb = new StringBuilder(@"{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\fs20 ");
			foreach (Match m in sTag.Matches(html ?? ""))
			{
				if (m.Groups[3].Success)
				{
					appendText(sb, HttpUtility.HtmlDecode(m.Groups[3].Value));
					continue;
				}
				bool close = m.Groups[1].Value == "/";
				switch (m.Groups[2].Value.ToLower())
				{
					case "b": case "strong": sb.Append(close ? @"\b0 " : @"\b "); break;
					case "i": case "em": sb.Append(close ? @"\i0 " : @"\i "); break;
					case "br": sb.Append(@"\line "); break;
					// Only closing tags end a paragraph, so "<p>a</p><p>b</p>" gives "a\par b\par
					// ".
					case "p": case "div": if (close) sb.Append(@"\par "); break;
				}
			}
			sb.Append("}");

			if (HtmlConverted != null)
				HtmlConverted(this, sb.ToString());
		}

		private static void appendText(StringBuilder sb, string text)
		{
			foreach (char c in text)
			{
				if (c == '\\' || c == '{' || c == '}')
					sb.Append('\\').Append(c);
				else if (c == '\n')
					sb.Append(@"\line ");
				else if (c == '\r')
					continue;
				else if (c > 127)
					sb.Append(@"\u").Append((int)(short)c).Append('?');
				else
					sb.Append(c);
			}
		}
	}
}
