/*
 * Declares a column type named "Attachments", built from a name or an XML node, whose XML output
 * comes entirely from the base column.
 */
using System.Xml;

namespace DraraVan.Columns
{
	public class Attachments : BaseColumn
	{
		public const string cDefaultType = "Attachments";

		public Attachments(string name)
			: base(name, cDefaultType)
		{
		}

		public Attachments(XmlNode column)
			: base(column)
		{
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
