using System;
using System.Xml;

namespace DraraVan.Columns
{
	/// <summary>
	/// Column containing an integer.
	/// </summary>
	public class Integer : NumberBase
    {
        #region public interface

        #region constructors

        public Integer(string name) : base(name, cDefaultType) { }
		public Integer(XmlNode column) : base(column) { }

        #endregion
        #region generic column functions

        public override void ToXml(System.Xml.XmlWriter w)
        {
            base.ToXml(w);
        }
        public override void WriteEndElement(XmlWriter w)
        {
            base.WriteEndElement (w);
        }

        #endregion

        /// <summary>
		/// Convert a text value to an integer
		/// </summary>
		public int GetValue(string s)
		{
            // Null, empty and unparsable text all yield 0, so a stored 0 and a missing value
            // cannot be told apart here.
            if (s == null || s.Length == 0)
            {
                return 0;
            }
            else
            {
                int result = 0;
                // TryParse leaves result at 0 when the text is not a whole number, for example
                // "12.5" or "abc".
                int.TryParse(s, out result);
                return result;
            }
		}

		/// <summary>
		/// The type from the field node
		/// </summary>
		public const string cDefaultType	= "Integer";
        #endregion
    }
}
