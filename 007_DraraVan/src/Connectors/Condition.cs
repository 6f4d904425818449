using System;
using System.Xml;
using System.IO;
using DraraVan.Columns;
using DraraVan.Utilities;

namespace DraraVan.Connectors
{
	/// <summary>
	/// Contains a single predicate and conjunction.
	/// </summary>
	internal class Condition
	{
		#region Constants

		private const string cCondition = "Condition";
		private const string cConjunction = "Conjunction";
		
		#endregion

		#region ClassMembers

		private Query.Conjunctions mConjunction;
		private Predicate mPredicate;

		#endregion

		#region Static Methods
		public static string GetConjunctionString(Query.Conjunctions conjunction)
		{
			if (conjunction == Query.Conjunctions.And || conjunction == Query.Conjunctions.NestedAnd)
			{
				return "And";
			}

			if (conjunction == Query.Conjunctions.Or || conjunction == Query.Conjunctions.NestedOr)
			{
				return "Or";
			}

			return "";
		}
		#endregion

		#region Properties

		/// <summary>
		/// The conjunction.
		/// </summary>
		public Query.Conjunctions Conjunction
		{
			get { return mConjunction; }
		}

		/// <summary>
		/// The predicate.  
		/// </summary>
		public Predicate Predicate
		{
			get { return mPredicate; }
		}

        /// <summary>
        /// Determines if a predicate needs a conjunction.
        /// </summary>
		public bool NeedsConjunction
		{
			get { return mConjunction == Query.Conjunctions.And || mConjunction == Query.Conjunctions.Or; }
		}

		public string CamlConjunction
		{
			get { return GetConjunctionString(mConjunction); }
		}

		/// <summary>
		/// Determines if an email address has been used in a predicate.
		/// </summary>
		public bool EmailInPredicate
		{
			get
			{
				return mPredicate.IsPersonOrGroup && General.IsEmail(mPredicate.Value);
			}
		}

		#endregion

		#region Construction

		/// <summary>
		/// Construct from a node.
		/// </summary>
		/// <param name="node"></param>
		public Condition(XmlNode node)
		{
			build(node);
		}

		/// <summary>
		/// Construct a Condition node.
		/// </summary>
		/// <param name="conjunction"></param>
		/// <param name="predicate"></param>
		public Condition(Query.Conjunctions conjunction, Predicate predicate)
		{
			mConjunction = conjunction;
			mPredicate = predicate;
		}

		#endregion

		#region Construction Informational Private Methods
		private void build(XmlNode node)
		{
			build(node.Attributes);

			XmlNode predicate = node.FirstChild;
			mPredicate = new Predicate(predicate);
		}

		private void build(XmlAttributeCollection attributes)
		{
			string con = attributes[cConjunction].Value;
			mConjunction = (Query.Conjunctions)Enum.Parse(typeof(Query.Conjunctions), con);
		}
		#endregion

		#region Utility

		public string ToXml()
		{
			StringWriter strWriter = new StringWriter();
			XmlWriter w = new XmlTextWriter(strWriter);

			w.WriteStartElement(cCondition);
			w.WriteAttributeString(cConjunction, mConjunction.ToString());

			w.WriteRaw(mPredicate.ToXml());
			
			w.WriteEndElement();

			return strWriter.ToString();
		}

        public string ToInnerCaml()
        {
            return mPredicate.ToCaml();
        }

		#endregion
	}
}
