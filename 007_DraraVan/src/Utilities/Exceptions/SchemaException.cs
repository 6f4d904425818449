using System;
using DraraVan.Columns;

namespace DraraVan.Utilities.Exceptions
{
	/// <summary>
	/// A value that a column of the list schema does not accept.
	/// </summary>
	public class SchemaException : Exception
	{
		public BaseColumn Column { get; private set; }
		public string Value { get; private set; }

		public SchemaException(BaseColumn column, string theValue)
			: base(string.Format("The value '{0}' is not valid for column '{1}'", theValue, column.DisplayName))
		{
			Column = column;
			Value = theValue;
		}
	}
}
