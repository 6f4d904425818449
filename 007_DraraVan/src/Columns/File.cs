/*
 * Declares a column type named "File", constructed either from a column name or from an XML column
 * node, with all of its XML writing passed straight through to the base column.
 */
using System;
using System.Xml;
using System.Xml.XPath;

namespace DraraVan.Columns
{
	public class File : BaseColumn
	{
		public const string cDefaultType = "File";

		public File(string name)
			: base(name, cDefaultType)
		{
		}

		public File(XmlNode column)
			: base(column)
		{
		}

		public Uri GetValue(string s)
		{
			if (s == null || s.Length == 0)
				return null;
			
			return null;
		}

		public override void ToXml(System.Xml.XmlWriter w)
		{
			base.ToXml(w);
		}

		public override void WriteEndElement(XmlWriter w)
		{
			base.WriteEndElement(w);
		}
	}
}
