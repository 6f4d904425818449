/*
 * Describes a Boolean column built by name or from an XML node. GetValue counts only the exact,
 * case-sensitive text TRUE as true, so "true" or "1" give false.
 */
using System;
using System.Xml;

namespace DraraVan.Columns
{
	public class YesNo : BaseColumn
	{
		public const string cDefaultType = "Boolean";
		
		public const string cTrue = "TRUE";

		public bool Yes
		{
			get;
			set;
		}

		public YesNo(string name)
			: 
			base(name, cDefaultType)
		{
		}

		public YesNo(XmlNode column)
			:
			base(column)
		{
		}

		public bool GetValue(string s)
		{
			return s == cTrue;
		}

		public override void ToXml(XmlWriter w)
		{
			base.ToXml(w);
		}

		public override void WriteEndElement(XmlWriter w)
		{
			base.WriteEndElement(w);
		}
	}
}
