using System.Xml;

namespace DraraVan.Columns
{
	/// <summary>
	/// Builds the column class that matches a Field node's Type.
	/// </summary>
	public class Factory
	{
		/// <summary>
		/// Returns null for a node without a Name; types without a class of their own get a
		/// BaseColumn.
		/// </summary>
		public static BaseColumn CreateColumn(XmlNode field)
		{
			if (field == null || field.Attributes == null || field.Attributes[BaseColumn.cName] == null)
				return null;

			var type = field.Attributes[BaseColumn.cType];
			switch (type == null ? "" : type.Value)
			{
				case SingleText.cDefaultType: return new SingleText(field);
				case "Note": return new MultipleText(field);
				case MultipleText.cDefaultType: return new MultipleText(field);
				case Choice.cDefaultType: return new Choice(field);
				case Choice.cMultiChoice: return new Choice(field);
				case Number.cDefaultType: return new Number(field);
				case Integer.cDefaultType: return new Integer(field);
				case "Counter": return new Integer(field);
				case Currency.cDefaultType: return new Currency(field);
				case DateAndTime.cDefaultType: return new DateAndTime(field);
				case Lookup.cDefaultType: return new Lookup(field);
				case PersonOrGroup.cDefaultType: return new PersonOrGroup(field);
				case "UserMulti": return new PersonOrGroup(field);
				case YesNo.cDefaultType: return new YesNo(field);
				case HyperlinkOrPicture.cDefaultType: return new HyperlinkOrPicture(field);
				case File.cDefaultType: return new File(field);
				case Attachments.cDefaultType: return new Attachments(field);
				default: return new BaseColumn(field);
			}
		}
	}
}
