/*
 * Reads a choice column's fill-in flag, display format and CHOICES/CHOICE entries from its Field
 * node. Pass checks a value against those choices, and WriteEndElement writes them back inside the
 * Field element that the base class opens.
 */
using System.Collections.Generic;
using System.Xml;

namespace DraraVan.Columns
{
	/// <summary>
	/// Column whose value is one of a set of choices (several, for a MultiChoice column).
	/// </summary>
	public class Choice : BaseColumn
	{
		public const string cDefaultType = "Choice";
		public const string cMultiChoice = "MultiChoice";
		public const string cChoices = "CHOICES";
		public const string cChoice = "CHOICE";
		public const string cFillInChoice = "FillInChoice";
		public const string cFormat = "Format";

		public enum DisplayOptions
		{
			Dropdown,
			RadioButtons,
			Checkboxes
		}

		/// <summary>
		/// Initialized before the base constructor runs build, so the list already exists when
		/// choices are added during construction.
		/// </summary>
		public List<string> Choices { get; set; } = new List<string>();
		public bool AllowFillIn { get; set; }
		public DisplayOptions DisplayOption { get; set; }

		public override bool IsText { get { return true; } }

		public Choice(string name) : base(name, cDefaultType) {}
		public Choice(XmlNode column) : base(column) {}

		protected override void build(XmlNode column)
		{
			base.build(column);

			var fillIn = column.Attributes[cFillInChoice];
			AllowFillIn = fillIn != null && fillIn.Value.ToUpper() == "TRUE";

			var format = column.Attributes[cFormat];
			// MultiChoice always shows checkboxes. Otherwise only an exact "RadioButtons" format
			// selects radio buttons, and anything else keeps Dropdown, the enum's default.
			if (Type == cMultiChoice)
				DisplayOption = DisplayOptions.Checkboxes;
			else if (format != null && format.Value == DisplayOptions.RadioButtons.ToString())
				DisplayOption = DisplayOptions.RadioButtons;

			foreach (XmlNode child in column)
			{
				if (child.Name != cChoices)
					continue;
				foreach (XmlNode choice in child)
					if (choice.Name == cChoice)
						Choices.Add(choice.InnerText);
			}
		}

		public string GetValue(string s)
		{
			return s == null ? "" : s;
		}

		/// <summary>
		/// An empty value, one of the choices, or anything when fill-in is allowed.
		/// </summary>
		public override bool Pass(string theValue)
		{
			if (!base.Pass(theValue))
				return false;
			// With choices Red and Blue and no fill-in, "Red" and "" pass, while "Green" and "red"
			// fail, since Contains compares case-sensitively.
			return theValue == null || theValue.Length == 0 || AllowFillIn || Choices.Contains(theValue);
		}

		public override void ToXml(XmlWriter w)
		{
			base.ToXml(w);
		}

		public override void WriteEndElement(XmlWriter w)
		{
			// Written here, after base ToXml's attributes and before the CHOICES child starts,
			// since attributes must precede child elements.
			if (AllowFillIn)
				w.WriteAttributeString(cFillInChoice, "TRUE");
			w.WriteStartElement(cChoices);
			foreach (var choice in Choices)
				w.WriteElementString(cChoice, choice);
			w.WriteEndElement();
			// Closes the Field element that base ToXml opened.
			base.WriteEndElement(w);
		}
	}
}
