// Stand-in for a SharePoint (WSS 3.0) server: evaluates a CAML Where clause against a stored item.
using System;
using System.Globalization;
using System.Linq;
using System.Xml;

namespace SharePointStub
{
    /// <summary>
    /// And/Or, Eq, Neq, Gt, Geq, Lt, Leq, Contains, BeginsWith, IsNull and IsNotNull over a
    /// FieldRef and a typed Value. Numbers, dates and yes/no compare as such; person and lookup
    /// values ("3;#Ann") compare by their text; text compares ignoring case.
    /// </summary>
    public class Caml
    {
        private readonly XmlElement mUser;

        /// <param name="user">The user a &lt;UserID/&gt; value stands for.</param>
        public Caml(XmlElement user)
        {
            mUser = user;
        }

        public bool Matches(XmlElement where, XmlElement item)
        {
            var condition = where.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            return condition == null || eval(condition, item);
        }

        private bool eval(XmlElement e, XmlElement item)
        {
            var parts = e.ChildNodes.OfType<XmlElement>().ToList();
            if (e.Name == "And")
                return parts.All(p => eval(p, item));
            if (e.Name == "Or")
                return parts.Any(p => eval(p, item));

            var fieldRef = parts.First(p => p.Name == "FieldRef");
            string name = fieldRef.GetAttribute("Name");
            string actual = item.HasAttribute(name) ? item.GetAttribute(name) : null;
            if (e.Name == "IsNull")
                return string.IsNullOrEmpty(actual);
            if (e.Name == "IsNotNull")
                return !string.IsNullOrEmpty(actual);

            var value = parts.First(p => p.Name == "Value");
            string type = value.GetAttribute("Type");
            string expected = value["UserID"] != null ? (mUser == null ? "" : mUser.GetAttribute("Name")) : value.InnerText;
            if (actual == null)
                return e.Name == "Neq";

            actual = text(actual);
            if (fieldRef.GetAttribute("LookupId") == "TRUE")
                actual = item.GetAttribute(name).Split(';')[0];

            int? order = compare(type, actual, expected);
            switch (e.Name)
            {
                case "Eq": return order == 0;
                case "Neq": return order != 0;
                case "Gt": return order > 0;
                case "Geq": return order >= 0;
                case "Lt": return order < 0;
                case "Leq": return order <= 0;
                case "Contains": return actual.IndexOf(expected, StringComparison.OrdinalIgnoreCase) >= 0;
                case "BeginsWith": return actual.StartsWith(expected, StringComparison.OrdinalIgnoreCase);
                default: throw new Exception("CAML element not answered: " + e.Name);
            }
        }

        /// <summary>
        /// The text of a person or lookup value ("3;#Ann"), else the value itself.
        /// </summary>
        private static string text(string value)
        {
            return value.Contains(";#") ? value.Substring(value.IndexOf(";#") + 2) : value;
        }

        /// <summary>
        /// The order of two stored values of a field of the given type, as OrderBy sorts them:
        /// empty values first.
        /// </summary>
        public static int Order(string type, string a, string b)
        {
            a = text(a);
            b = text(b);
            if (a.Length == 0 || b.Length == 0)
                return a.Length.CompareTo(b.Length);
            return compare(type, a, b) ?? string.Compare(a, b, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Null when the two values cannot be compared as the type says.
        /// </summary>
        private static int? compare(string type, string actual, string expected)
        {
            switch (type)
            {
                case "Number":
                case "Integer":
                case "Counter":
                case "Currency":
                    double a, b;
                    if (double.TryParse(actual, NumberStyles.Float, CultureInfo.InvariantCulture, out a) &&
                        double.TryParse(expected, NumberStyles.Float, CultureInfo.InvariantCulture, out b))
                        return a.CompareTo(b);
                    return null;
                case "DateTime":
                    DateTime da, db;
                    if (DateTime.TryParse(actual, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal, out da) &&
                        DateTime.TryParse(expected, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal, out db))
                        return da.CompareTo(db);
                    return null;
                case "Boolean":
                    return (actual == "1" || actual.ToUpper() == "TRUE").CompareTo(expected == "1" || expected.ToUpper() == "TRUE");
                default:
                    return string.Compare(actual, expected, StringComparison.OrdinalIgnoreCase);
            }
        }
    }
}
