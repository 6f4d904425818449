/*
 * Describes a people-picker column, built by name with type User or from an XML column node. It
 * records whether the column accepts several people and turns a stored value that pairs ids with
 * '#'-prefixed names into a readable list of names.
 */
using System;
using System.Text;
using System.Xml;

namespace DraraVan.Columns
{
	public class PersonOrGroup : BaseColumn
	{
		public const string cDefaultType = "User";
		public const string cCheckedOutTo = "CheckoutUser";
		public const string cMultiType = "UserMulti";
		public const string cMult = "Mult";

		/// <summary>
		/// True for a column that takes several people (type UserMulti, or Mult="TRUE").
		/// </summary>
		public bool SupportsMultipleAssignments { get; set; }

		public PersonOrGroup(string name) : base(name, cDefaultType)
		{

		}

		public PersonOrGroup(XmlNode column)
			: 
			base(column)
		{
		}

		protected override void build(XmlNode column)
		{
			base.build(column);
			var mult = column.Attributes[cMult];
			// The column takes several people when the Type set by the base build is UserMulti, or
			// when the Mult attribute reads TRUE in any letter case. base.build must run first so
			// that Type is filled.
			SupportsMultipleAssignments = Type == cMultiType || (mult != null && mult.Value.ToUpper() == "TRUE");
		}

		public string GetValue(string s)
		{
			// Null maps to an empty string, and any other text is returned unchanged.
			if (s == null)
			{
				return "";
			}
			else
			{
				return s;
			}
		}

		public override string GetFormattedValue(string theValue)
		{
			//format 3;#Name;#5;#Other to Name; Other, dropping the ids and the leading '#' of each name
            if (theValue == null)
            {
                return "";
            }
            else
            {
                var formattedValue = new StringBuilder();
                // Entries alternate id then name, so the flag flips on each entry:
                // "3;#Name;#5;#Other" splits to 3, #Name, 5, #Other and yields "Name; Other".
                var splitContent = theValue.Split(new[] { ';' });
                var isNumberValue = true;
                foreach (var item in splitContent)
                {
                    if (isNumberValue)
                    {
                        isNumberValue = false;
                    }
                    else
                    {
                        isNumberValue = true;
                        var appendedValue = item;
                        // A name entry without a leading '#', or one that is only '#', is dropped,
                        // but the id/name alternation still advances past it.
                        if (appendedValue.StartsWith("#") && appendedValue.Length != 1)
                        {
                            appendedValue = appendedValue.Substring(1);
                            if (formattedValue.Length == 0)
                            {
                                formattedValue.Append(appendedValue);
                            }
                            else
                            {
                                formattedValue.AppendFormat("; {0}", appendedValue);
                            }
                        }
                    }
                }
                return formattedValue.ToString();
            }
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
