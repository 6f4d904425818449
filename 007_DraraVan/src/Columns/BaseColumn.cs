using System;
using System.IO;
using System.Xml;

namespace DraraVan.Columns
{
	/// <summary>
	/// A list column read from a Field node of the list schema. Columns compare by Name, so a
	/// newly built column of the same name finds its entry in a sorted list.
	/// </summary>
	public class BaseColumn : IComparable<BaseColumn>, IComparable
	{
		public const string cField = "Field";
		public const string cName = "Name";
		public const string cDisplayName = "DisplayName";
		public const string cType = "Type";
		public const string cRequired = "Required";

		public string Name { get; set; }
		public string DisplayName { get; set; }
		public string Type { get; set; }
		public bool Required { get; set; }

		/// <summary>
		/// Text columns are searched for keywords and always read.
		/// </summary>
		public virtual bool IsText { get { return false; } }

		public BaseColumn(string name, string type)
		{
			Name = name;
			DisplayName = name;
			Type = type;
		}

		public BaseColumn(XmlNode column)
		{
			build(column);
		}

		protected virtual void build(XmlNode column)
		{
			build(column.Attributes);
		}

		protected virtual void build(XmlAttributeCollection attributes)
		{
			var name = attributes[cName];
			var displayName = attributes[cDisplayName];
			var type = attributes[cType];
			var required = attributes[cRequired];

			Name = name == null ? "" : name.Value;
			DisplayName = displayName == null ? Name : displayName.Value;
			Type = type == null ? "" : type.Value;
			Required = required != null && required.Value.ToUpper() == "TRUE";
		}

		/// <summary>
		/// A required column refuses an empty value.
		/// </summary>
		public virtual bool Pass(string theValue)
		{
			return !(Required && (theValue == null || theValue.Length == 0));
		}

		public virtual string GetFormattedValue(object theValue)
		{
			return theValue == null ? "" : GetFormattedValue(theValue.ToString());
		}

		public virtual string GetFormattedValue(string theValue)
		{
			return theValue == null ? "" : theValue;
		}

		/// <summary>
		/// The text sent to the server for a value.
		/// </summary>
		public virtual string GetServerValue(object theValue)
		{
			return theValue == null ? "" : theValue.ToString();
		}

		public virtual void ToXml(XmlWriter w)
		{
			w.WriteStartElement(cField);
			w.WriteAttributeString(cName, Name);
			w.WriteAttributeString(cDisplayName, DisplayName);
			w.WriteAttributeString(cType, Type);
			if (Required)
				w.WriteAttributeString(cRequired, "TRUE");
		}

		public virtual void WriteEndElement(XmlWriter w)
		{
			w.WriteEndElement();
		}

		/// <summary>
		/// The column as a Field element, which Factory.CreateColumn reads back.
		/// </summary>
		public string ToXml()
		{
			var sw = new StringWriter();
			var w = new XmlTextWriter(sw);
			ToXml(w);
			WriteEndElement(w);
			w.Flush();
			return sw.ToString();
		}

		public int CompareTo(BaseColumn other)
		{
			return other == null ? 1 : string.CompareOrdinal(Name, other.Name);
		}

		public int CompareTo(object obj)
		{
			return CompareTo(obj as BaseColumn);
		}

		public override string ToString()
		{
			return DisplayName;
		}
	}
}
