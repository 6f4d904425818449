/*
 * Defines a column type for free text that may span several lines. GetValue normalises a null
 * input to an empty string and passes any other string through unchanged. IsText reports true so
 * callers can treat the column as text, and the XML output methods defer entirely to BaseColumn.
 */
using System;
using System.Xml;

namespace DraraVan.Columns
{
	/// <summary>
	/// Column containing possibly multi-line text.
	/// </summary>
	public class MultipleText : BaseColumn
    {
        #region public interface

        #region constructors

		public MultipleText(string name) : base(name, cDefaultType) {}
		public MultipleText(XmlNode column) : base(column) {}

        #endregion

        public int NumberOfLines { get; set; }
        public TextTypes TextType { get; set; }
		public bool AppendChanges { get; set; }

        public override bool IsText { get { return true; } }

		/// <summary>
		/// Convert a text value to a string
		/// </summary>
		public string GetValue(string s)
		{
			// Only null is replaced; an empty or whitespace string is returned as given.
			if (s == null) 
			{
				return "";
			} 
			else
			{
				return s;
			}
		}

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

        public enum TextTypes
        {
            Plain,
            Rich,
            EnhancedRich
        }

        /// <summary>
		/// The type from the field node
		/// </summary>
		public const string cDefaultType	= "TEXTAREA";
        #endregion
    }
}
