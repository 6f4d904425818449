/*
 * Holds one filter condition on a column, identified by name and type string, with a comparison
 * and a text value, and renders it as XML, CAML or a SQL fragment. It is built from plain
 * arguments, from a BaseColumn whose name and type it copies, or from a Predicate element whose
 * attributes and optional child column ToXml writes and build reads back. Relative date keywords
 * such as Today stay as text until AsStartTemporal and AsFinishTemporal turn them into new
 * predicates with concrete bounds that together cover the named period. DoesNotContain pairs a
 * match-everything CAML clause with the Excludes check on values read afterwards.
 */
using System;
using System.Xml;
using System.IO;
using DraraVan.Columns;
using DraraVan.Utilities;
using System.Text;

namespace DraraVan.Connectors
{
	public class Predicate
	{
		#region Constants

		private const string cPredicate = "Predicate";
		private const string cComparison = "Comparison";
		private const string cCloseNesting = "CloseNesting";
		private const string cIsNullable = "Nullable";

		#region Sharepoint Date Constants
		/// <summary>
		/// On a User column, ToCaml writes this value as an empty UserID element rather than as
		/// literal text.
		/// </summary>
		public const string cCurrentUser = "Me";
		/// <summary>
		/// Relative date keywords: IsTemporal recognises each of these on a DateTime column, and
		/// the two temporal methods replace them with concrete midnight bounds; matching is exact
		/// and case-sensitive.
		/// </summary>
		public const string cLastMonth = "LastMonth";
		public const string cLastWeek = "LastWeek";
		public const string cYesterday = "Yesterday";
		public const string cToday = "Today";
		public const string cTomorrow = "Tomorrow";
		public const string cThisWeek = "ThisWeek";
		public const string cNextWeek = "NextWeek";
		public const string cThisMonth = "ThisMonth";
		public const string cNextMonth = "NextMonth";
		public const string cBeforeToday = "BeforeToday";
		public const string cAfterToday = "AfterToday";
		public const string cOnOrBeforeToday = "OnOrBeforeToday";
		public const string cOnOrAfterToday = "OnOrAfterToday";
		#endregion
		
		private const string cCurrentUserCAML = "UserID";

		#endregion

		#region ClassMembers

		/// <summary>
		/// Names must match the Comparison attribute text exactly, since build parses it with
		/// Enum.Parse and ToXml writes it with ToString.
		/// </summary>
		public enum Comparisons
		{
			Unknown,
			Equals,
			NotEquals,
			LessThan,
			LessThanOrEqual,
			GreaterThan,
			GreaterThanOrEqual,
			Like,
			BeginsWith,
			IsNull,
			IsNotNull,
			/// <summary>
			/// ToCaml and Excludes test for this directly and ToSQL does so for text types; in
			/// CamlComparison and SQLComparison it falls to the default, Eq or =.
			/// </summary>
			DoesNotContain
		}

		/// <summary>
		/// Start empty; every constructor replaces them, from arguments, from the BaseColumn or
		/// from the XML attributes.
		/// </summary>
		private String mName = "";
		private String mType = "";
		private Comparisons mComparison;
		private string mValue;
		/// <summary>
		/// Set only from the optional CloseNesting attribute or the setter, and written back by
		/// ToXml; it stays false when the attribute is absent.
		/// </summary>
		private bool mCloseNesting;
		/// <summary>
		/// Null unless the predicate was made from a BaseColumn or from XML with a child node;
		/// ToXml embeds it only when present.
		/// </summary>
		private BaseColumn mBaseColumn;

		#endregion

		#region Properties
		/// <summary>
		/// Name for the QIV column.
		/// </summary>
		public String Name
		{
			get { return mName; }
		}

		/// <summary>
		/// Type for the QIV column.
		/// </summary>
		public String Type
		{
			get { return mType; }
		}	

		/// <summary>
		/// Exact, case-sensitive match on four type names; ToSQL uses it to choose a CONTAINS
		/// clause over a plain operator, so types such as DateTime or User get the operator form.
		/// </summary>
		public bool IsText
		{
			get
			{
				if (mType == "Choice")
				{
					return true;
				}
				
				if (mType == "Lookup")
				{
					return true;
				}

				if (mType == "TEXTAREA")
				{
					return true;
				}

				if (mType == "Text")
				{
					return true;
				}

				return false;
			}
		}

		/// <summary>
		/// Only the type string "User" counts; ToCaml relies on it to swap the "Me" keyword for the
		/// current-user element.
		/// </summary>
		public bool IsPersonOrGroup
		{
			get { return mType == "User"; }
		}

		public bool IsDateTime
		{
			get
			{
				return mType == "DateTime";
			}
		}

		/// <summary>
		/// True only when the type is exactly "DateTime" and the value equals one of the thirteen
		/// keywords; a keyword on any other type is plain text.
		/// </summary>
		public bool IsTemporal
		{
			get
			{
				if (!IsDateTime)
					return false;

				if (mValue == cLastMonth)
				{
					return true;
				}

				if (mValue == cLastWeek)
				{
					return true;
				}

				if (mValue == cYesterday)
				{
					return true;
				}

				if (mValue == cToday)
				{
					return true;
				}

				if (mValue == cTomorrow)
				{
					return true;
				}

				if (mValue == cThisWeek)
				{
					return true;
				}

				if (mValue == cNextWeek)
				{
					return true;
				}

				if (mValue == cThisMonth)
				{
					return true;
				}

				if (mValue == cNextMonth)
				{
					return true;
				}

				if (mValue == cBeforeToday)
				{
					return true;
				}

				if (mValue == cAfterToday)
				{
					return true;
				}

				if (mValue == cOnOrBeforeToday)
				{
					return true;
				}

				if (mValue == cOnOrAfterToday)
				{
					return true;
				}

				return false;
			}
		}

		public Comparisons Comparison
		{
			get 
			{ 
				return mComparison;
			}
		}

		public bool CloseNesting
		{
			get
			{
				return mCloseNesting;
			}
			set
			{
				mCloseNesting = value;
			}
		}

		public BaseColumn BaseColumn
		{
			get { return mBaseColumn; }
		}
		
		/// <summary>
		/// Maps to CAML element names; Like becomes Contains, and Unknown and DoesNotContain fall
		/// to the default Eq, though ToCaml handles DoesNotContain before reading this.
		/// </summary>
		public string CamlComparison
		{
			get
			{
				switch (mComparison)
				{
					case Comparisons.Equals:
						return "Eq";
					
					case Comparisons.NotEquals:
						return "Neq";

					case Comparisons.GreaterThan:
						return "Gt";

					case Comparisons.GreaterThanOrEqual:
						return "Geq";

					case Comparisons.LessThan:
						return "Lt";

					case Comparisons.LessThanOrEqual:
						return "Leq";

					case Comparisons.Like:
						return "Contains";

					case Comparisons.BeginsWith:
						return "BeginsWith";

					case Comparisons.IsNull:
						return "IsNull";

					case Comparisons.IsNotNull:
						return "IsNotNull";

					default:
						return "Eq";
				}
			}
		}

		/// <summary>
		/// Used by ToSQL only for non-text types; the four pattern and null tests throw instead of
		/// returning an operator, and Unknown and DoesNotContain yield =.
		/// </summary>
		public string SQLComparison
		{
			get
			{
				switch (mComparison)
				{
					case Comparisons.Equals:
						return "=";
					
					case Comparisons.NotEquals:
						return "<>";

					case Comparisons.GreaterThan:
						return ">";

					case Comparisons.GreaterThanOrEqual:
						return ">=";

					case Comparisons.LessThan:
						return "<";

					case Comparisons.LessThanOrEqual:
						return "<=";

					case Comparisons.Like:
						throw new Exception("SQLComparison does not support Comparisons.Like");

					case Comparisons.BeginsWith:
						throw new Exception("SQLComparison does not support Comparisons.BeginsWith");

					case Comparisons.IsNull:
						throw new Exception("SQLComparison does not support Comparisons.IsNull");

					case Comparisons.IsNotNull:
						throw new Exception("SQLComparison does not support Comparisons.IsNotNull");

					default:
						return "=";
				}
			}
		}

		/// <summary>
		/// Settable after construction; ToCaml, ToSQL and ToXml read it at call time, so a change
		/// shows up in the next output.
		/// </summary>
		public String Value
		{
			get { return mValue; }
			set { mValue = value; }
		}

		#endregion

		#region Construction

		/// <summary>
		/// Construct a Predicate object.
		/// </summary>
		/// <param name="name">Name for the QIV column.</param>
		/// <param name="theType">Type for the QIV column.</param>
		/// <param name="comparison">Comparison to use.</param>
		/// <param name="theValue">Value to use.</param>
		public Predicate(String name, String theType, Comparisons comparison, String theValue)
		{
			mName = name;
			mType = theType;
			mComparison = comparison;
			mValue = theValue;
		}

		/// <summary>
		/// Construct from XML.
		/// </summary>
		/// <param name="node"></param>
		public Predicate(XmlNode node)
		{
			build(node);
		}

		public Predicate(string name, string theType, Comparisons comparison, DateTime theValue)
		{
			mName = name;
			mType = theType;
			mComparison = comparison;
			// Stores the date as ISO 8601 UTC text through getValue; ToCaml later parses that text
			// back and converts it again.
			mValue = getValue(theValue);
		}

		public Predicate(BaseColumn baseColumn, Comparisons comparison, string theValue)
		{
			// Copies the column's name and type at construction and keeps the column so ToXml can
			// embed it; a null column throws here.
			mName = baseColumn.Name;
			mType = baseColumn.Type;
			mComparison = comparison;
			mValue = theValue;
			mBaseColumn = baseColumn;
		}

		public Predicate(BaseColumn baseColumn, Comparisons comparison, DateTime theValue)
		{
			mName = baseColumn.Name;
			mType = baseColumn.Type;
			mComparison = comparison;
			mValue = getValue(theValue);
			mBaseColumn = baseColumn;
		}

		#endregion

		#region Construction Informational Private Methods
		private void build(XmlNode node)
		{
			// Reads the scalar attributes first, then turns the first child node, if any, into the
			// column through the factory.
			build(node.Attributes);

			XmlNode child = node.FirstChild;
			if (child != null)
			{
				mBaseColumn = Columns.Factory.CreateColumn(child);
			}
		}

		private void build(XmlAttributeCollection attributes)
		{
			// Name, Type, Comparison and Value are required: a missing attribute makes the indexer
			// return null and .Value throws, and Enum.Parse throws on any name not in Comparisons,
			// matching case.
			mName = attributes["Name"].Value;
			mType = attributes["Type"].Value;
			mComparison = (Comparisons)Enum.Parse(typeof(Comparisons), attributes[cComparison].Value);
			mValue = attributes["Value"].Value;
			XmlNode closeNode = attributes[cCloseNesting];

			if (closeNode != null)
			{
				// bool.TryParse accepts True or False in any case; on unparsable text it sets the
				// field to false rather than throwing.
				bool.TryParse(closeNode.Value, out mCloseNesting);
			}
		}
		#endregion

		#region Temporal Queries

		/// <summary>
		/// A Local or Unspecified input is shifted by the machine's offset before formatting; a Utc
		/// input is formatted as is.
		/// </summary>
		private string getValue(DateTime dateTime)
		{
			ISODateTime dt = new ISODateTime(dateTime);
			return dt.ToZuluString();
		}

        /// <summary>
        /// Gets today in today time in universal time.
        /// </summary>
        /// <remarks>
        /// Why? Well 8AM on the 18th is the 18th in Eastern Time, but in UTC 8PM on 18th is also the 18th, and 
        /// likewise 4AM is the 19th in UTC and the 18th in EST.  Now how do you return the today as assumed by 
        /// the user 8AM (America) being the 18th (Eastern) and in still in the 18th (UTC)? You have to ask for 
        /// the time this way.
        /// </remarks>
        private DateTime initialDateTime()
        {
            // Example: at 23:30 local time on the 18th the result is the 18th at 00:00 with Kind
            // Utc, so the calendar day is the local one whatever the UTC time is.
            DateTime result = DateTime.Now;
            result = new DateTime(result.Year, result.Month, result.Day, 0, 0, 0, DateTimeKind.Utc);
            return result;
        }

		/// <summary>
		/// Modifies the Predicate to handle a starting temporal constant.
		/// </summary>
		/// <returns></returns>
		public Predicate AsStartTemporal()
		{
			// Each keyword returns a new predicate with the same name and type, a concrete
			// comparison and the bound written by DateTime.ToString in the current culture; ToCaml
			// later reads it back with DateTime.TryParse. The new DateTime(year, month, 1) forms
			// drop the Utc kind from initialDateTime.
			if (mValue == cLastMonth)
			{
				DateTime dt = initialDateTime();
				// LastMonth ends before the first of the current month; AsFinishTemporal supplies
				// its start.
				dt = new DateTime(dt.Year, dt.Month, 1);
				return new Predicate(mName, mType, Comparisons.LessThan, dt.ToString());
			}

			if (mValue == cLastWeek)
			{
				DateTime dt = initialDateTime();
				// Steps back one day at a time to the most recent Sunday, staying put on a Sunday;
				// from a Wednesday the 18th it reaches Sunday the 15th, and LastWeek ends before
				// it.
				for (; dt.DayOfWeek != DayOfWeek.Sunday; dt = dt.AddDays(-1.0));
				return new Predicate(mName, mType, Comparisons.LessThan, dt.ToString());
			}

			if (mValue == cYesterday)
			{
				DateTime dt = initialDateTime();
				// Yesterday ends before today's midnight; its start comes from AsFinishTemporal.
				return new Predicate(mName, mType, Comparisons.LessThan, dt.ToString());
			}

			if (mValue == cToday)
			{
				DateTime dt = initialDateTime();
				return new Predicate(mName, mType, Comparisons.GreaterThanOrEqual, dt.ToString());
			}

			if (mValue == cTomorrow)
			{
				DateTime dt = initialDateTime().AddDays(1.0);
				return new Predicate(mName, mType, Comparisons.GreaterThanOrEqual, dt.ToString());
			}

			if (mValue == cThisWeek)
			{
				DateTime dt = initialDateTime();
				// ThisWeek starts on the most recent Sunday, found by the same walk as LastWeek.
				for (; dt.DayOfWeek != DayOfWeek.Sunday; dt = dt.AddDays(-1.0));
				return new Predicate(mName, mType, Comparisons.GreaterThanOrEqual, dt.ToString());
			}

			if (mValue == cNextWeek)
			{
				DateTime dt = initialDateTime();
				// From a Wednesday the 18th, adding seven days gives the 25th and the walk back
				// lands on Sunday the 22nd, the start of next week.
				dt = dt.AddDays(7.0);
				for (; dt.DayOfWeek != DayOfWeek.Sunday; dt = dt.AddDays(-1.0));
				return new Predicate(mName, mType, Comparisons.GreaterThanOrEqual, dt.ToString());
			}

			if (mValue == cThisMonth)
			{
				DateTime dt = initialDateTime();
				dt = new DateTime(dt.Year, dt.Month, 1);
				return new Predicate(mName, mType, Comparisons.GreaterThanOrEqual, dt.ToString());
			}

			if (mValue == cNextMonth)
			{
				DateTime dt = initialDateTime();
				// AddMonths clamps the day, so the 31st becomes the last day of the shorter month
				// before day 1 is forced; December rolls into January of the next year.
				dt = dt.AddMonths(1);
				dt = new DateTime(dt.Year, dt.Month, 1);
				return new Predicate(mName, mType, Comparisons.GreaterThanOrEqual, dt.ToString());
			}

			if (mValue == cBeforeToday)
			{
				DateTime dt = initialDateTime();
				// BeforeToday, AfterToday and the two OnOr forms compare against today's midnight
				// alone and have no second bound.
				return new Predicate(mName, mType, Comparisons.LessThan, dt.ToString());
			}

			if (mValue == cAfterToday)
			{
				DateTime dt = initialDateTime();
				return new Predicate(mName, mType, Comparisons.GreaterThan, dt.ToString());
			}

			if (mValue == cOnOrBeforeToday)
			{
				DateTime dt = initialDateTime();
				return new Predicate(mName, mType, Comparisons.LessThanOrEqual, dt.ToString());
			}

			if (mValue == cOnOrAfterToday)
			{
				DateTime dt = initialDateTime();
				return new Predicate(mName, mType, Comparisons.GreaterThanOrEqual, dt.ToString());
			}

			// Any value that is not a keyword returns this same instance, not a copy.
			return this;
		}

		/// <summary>
		/// Modifies the Predicate to handle a ending temporal constant.
		/// </summary>
		/// <returns></returns>
		public Predicate AsFinishTemporal()
		{
			// For LastMonth, LastWeek and Yesterday this gives the lower bound (>=) because
			// AsStartTemporal gave the upper one; for Today through NextMonth it gives the upper
			// bound (<).
			if (mValue == cLastMonth)
			{
				// On the 18th of a month this yields the first of the previous month, pairing with
				// < first of the current month from AsStartTemporal.
				DateTime dt = initialDateTime().AddMonths(-1);
				dt = new DateTime(dt.Year, dt.Month, 1);
				return new Predicate(mName, mType, Comparisons.GreaterThanOrEqual, dt.ToString());
			}

			if (mValue == cLastWeek)
			{
				DateTime dt = initialDateTime();
				// From a Wednesday the 18th, minus seven is the 11th and the walk back reaches
				// Sunday the 8th, a week before the Sunday that ends LastWeek.
				dt = dt.AddDays(-7.0);
				for (; dt.DayOfWeek != DayOfWeek.Sunday; dt = dt.AddDays(-1.0));
				return new Predicate(mName, mType, Comparisons.GreaterThanOrEqual, dt.ToString());
			}

			if (mValue == cYesterday)
			{
				DateTime dt = initialDateTime();
				dt = dt.AddDays(-1.0);
				return new Predicate(mName, mType, Comparisons.GreaterThanOrEqual, dt.ToString());
			}

			if (mValue == cToday)
			{
				DateTime dt = initialDateTime();
				// Today runs up to, but not including, the next midnight; Tomorrow below ends a
				// day later.
				dt = dt.AddDays(1.0);
				return new Predicate(mName, mType, Comparisons.LessThan, dt.ToString());
			}

			if (mValue == cTomorrow)
			{
				DateTime dt = initialDateTime();
				dt = dt.AddDays(2.0);
				return new Predicate(mName, mType, Comparisons.LessThan, dt.ToString());
			}

			if (mValue == cThisWeek)
			{
				DateTime dt = initialDateTime();
				// Walks forward to Saturday, staying put on a Saturday, then adds a day; from a
				// Wednesday the 18th this gives Sunday the 22nd, the exclusive end of the week
				// that started Sunday the 15th.
				for (; dt.DayOfWeek != DayOfWeek.Saturday; dt = dt.AddDays(1.0));
				dt = dt.AddDays(1.0);
				return new Predicate(mName, mType, Comparisons.LessThan, dt.ToString());
			}

			if (mValue == cNextWeek)
			{
				DateTime dt = initialDateTime();
				dt = dt.AddDays(7.0);
				// From a Wednesday the 18th: the 25th, forward to Saturday the 28th, plus one
				// gives Sunday the 29th, closing the week AsStartTemporal opens on the 22nd.
				for (; dt.DayOfWeek != DayOfWeek.Saturday; dt = dt.AddDays(1.0));
				dt = dt.AddDays(1.0);
				return new Predicate(mName, mType, Comparisons.LessThan, dt.ToString());
			}

			if (mValue == cThisMonth)
			{
				DateTime dt = initialDateTime();
				dt = dt.AddMonths(1);
				// The first day of next month is the exclusive end of ThisMonth; NextMonth below
				// uses the month after.
				dt = new DateTime(dt.Year, dt.Month, 1);
				return new Predicate(mName, mType, Comparisons.LessThan, dt.ToString());
			}

			if (mValue == cNextMonth)
			{
				DateTime dt = initialDateTime();
				dt = dt.AddMonths(2);
				dt = new DateTime(dt.Year, dt.Month, 1);
				return new Predicate(mName, mType, Comparisons.LessThan, dt.ToString());
			}

			if (mValue == cBeforeToday)
			{
				// Open-ended keywords have no second bound and return null, so callers must test
				// the result before using it.
				return null;
			}

			if (mValue == cAfterToday)
			{
				return null;
			}

			if (mValue == cOnOrBeforeToday)
			{
				return null;
			}

			if (mValue == cOnOrAfterToday)
			{
				return null;
			}

			return this;
		}
		#endregion
		
		/// <summary>
		/// True when a DoesNotContain predicate finds its text in the value (ignoring case).
		/// </summary>
		public bool Excludes(string theValue)
		{
			// Example: with value "draft", "Old DRAFT notes" gives index 4 and returns true; any
			// other comparison or a null argument returns false, and a null own value becomes "",
			// which every non-null string contains.
			return mComparison == Comparisons.DoesNotContain && theValue != null
				&& theValue.IndexOf(mValue ?? "", StringComparison.OrdinalIgnoreCase) >= 0;
		}

		#region Output Utility

		public string ToXml()
		{
			StringWriter strWriter = new StringWriter();
			XmlWriter w = new XmlTextWriter(strWriter);

			w.WriteStartElement(cPredicate);
			// Attribute names match those build reads, so ToXml output can be passed back to the
			// XML constructor; CloseNesting is written as True or False, which TryParse accepts.
			w.WriteAttributeString("Name", mName);
			w.WriteAttributeString("Type", mType);
			w.WriteAttributeString(cComparison, mComparison.ToString());
			w.WriteAttributeString("Value", mValue);
			w.WriteAttributeString(cCloseNesting, mCloseNesting.ToString());

			if (mBaseColumn != null)
			{
				// The column's XML text is inserted unescaped as the child node that build later
				// reads through FirstChild.
				w.WriteRaw(mBaseColumn.ToXml());
			}

			w.WriteEndElement();

			return strWriter.ToString();
		}

		public string ToCaml()
		{
			StringWriter strWriter = new StringWriter();
			XmlWriter w = new XmlTextWriter(strWriter);

			// CAML has no negated Contains: the server is asked for every value of the column
			// and the list drops the items that contain the text (Excludes) once they are read.
			if (mComparison == Comparisons.DoesNotContain)
			{
				// Produces <Or><IsNull><FieldRef Name="X"/></IsNull><IsNotNull><FieldRef
				// Name="X"/></IsNotNull></Or>, which every item satisfies.
				w.WriteStartElement("Or");
				foreach (string op in new[] { "IsNull", "IsNotNull" })
				{
					w.WriteStartElement(op);
					w.WriteStartElement("FieldRef");
					w.WriteAttributeString("Name", mName == "BaseName" ? "FileLeafRef" : mName);
					w.WriteEndElement();
					w.WriteEndElement();
				}
				w.WriteEndElement();
				return strWriter.ToString();
			}

			// For Title Equals abc with type Text the whole output is <Eq><FieldRef Name="Title"
			// /><Value Type="Text">abc</Value></Eq>.
			w.WriteStartElement(this.CamlComparison);

			w.WriteStartElement("FieldRef");
			// BaseName is sent as FileLeafRef; every other name is written as given.
			if (mName == "BaseName")
			{
				w.WriteAttributeString("Name", "FileLeafRef");
			}
			else
			{
				w.WriteAttributeString("Name", mName);
			}
			w.WriteEndElement();

			// Null tests take no Value element, so only the comparison element is closed here.
			if ((this.mComparison == Comparisons.IsNull) || (this.mComparison == Comparisons.IsNotNull))
			{
				w.WriteEndElement();
			}
			else
			{
				w.WriteStartElement("Value");

				w.WriteAttributeString("Type", mType);

				// "Me" on a User column becomes an empty UserID element; on other types it is
				// written as literal text.
				if (IsPersonOrGroup && mValue == cCurrentUser)
				{
					w.WriteStartElement(cCurrentUserCAML);
					w.WriteEndElement();
				}
				else if (IsDateTime)
				{
					DateTime dt = DateTime.MinValue;
					// Text that parses in the current culture, such as the bounds from the
					// temporal methods, is rewritten as ISO UTC, with an Unspecified parse treated
					// as local; unparsed text, including an unresolved keyword, is written as is.
					if (DateTime.TryParse(mValue, out dt))
					{
						ISODateTime iso = new ISODateTime(dt);
						w.WriteValue(iso.ToZuluString());
					}
					else
					{
						w.WriteValue(mValue);
					}
				}
				else
				{
					w.WriteValue(mValue);
				}

				// Closes Value, then the comparison element.
				w.WriteEndElement();
				w.WriteEndElement();
			}

			return strWriter.ToString();
		}
		#endregion

		#region SQL
		/// <summary>
		/// Example: red car gives true; "red car" already in double quotes gives false, as does the
		/// single word red.
		/// </summary>
		private bool needsDoubleQuotes(string test)
		{
			if (test.StartsWith("\"") && test.EndsWith("\""))
				return false;
			
			if (test.IndexOf(' ') == -1)
				return false;
			
			return true;
		}

		public string ToSQL()
		{
			StringBuilder sbSQLResult = new StringBuilder();
			
			if (IsText)
			{
				// On text types NotEquals and DoesNotContain both become NOT CONTAINS, and every
				// other comparison becomes CONTAINS.
				if (mComparison == Comparisons.DoesNotContain || mComparison == Comparisons.NotEquals)
					sbSQLResult.Append(" NOT");
				// Single quotes are doubled for the SQL literal; the quoting test below still
				// looks at the raw value.
				string escapedValue = Value.Replace("'", "''");
				if (needsDoubleQuotes(Value))
				{
					// Example: Title with red car gives CONTAINS(Title, '"red car"'), the phrase
					// wrapped in double quotes inside the literal.
					sbSQLResult.AppendFormat(" CONTAINS({0}, '\"{1}\"')", Name, escapedValue);
				}
				else
				{
					sbSQLResult.AppendFormat(" CONTAINS({0}, '{1}')", Name, escapedValue);
				}
			}
			else
			{
				 // Non-text values are inserted as is; Count with GreaterThan and 5 gives " Count
				 // > 5". Each fragment starts with a space.
				 sbSQLResult.AppendFormat(" {0} {1} {2}", Name, SQLComparison, Value);
			}

            return sbSQLResult.ToString();
		}
		#endregion
	}
}
