using System;
using System.Xml;

namespace DraraVan.Columns {
  public class DateAndTime : BaseColumn {
    /// <summary>
    /// The Type to which values stored within the server will conform.
    /// </summary>
    public const string cDefaultType = "DateTime";
    public const string cCheckedOutOn = "CheckoutDate";
    public const string cToday = "TODAY"; // the SharePoint way of identifying now locally

    /// <summary>
    /// When assigning the server value to ArrayOfXXX column should the Date and Time part be sent?
    /// </summary>
    public bool DisplayDateAndTime { get; set; }

    public string DefaultValue { get; set; }

    /// <summary>
    /// A brand new name with no values.
    /// </summary>
    /// <param name="name"></param>
    public DateAndTime(string name) : base(name, cDefaultType) {
    }

    /// <summary>
    ///3rd party construction from an XmlNode.  Must have the "Type" and "Name" attributes.
    /// </summary>
    /// <param name="column"></param>
    public DateAndTime(XmlNode column) : base(column) {
    }

    /// <summary>
    /// An empty or unparsable value gives DateTime.MinValue, so a real MinValue cannot be told
    /// apart from a failure. Parsing follows the current culture.
    /// </summary>
    public DateTime GetValue(string s) {
      if (s == null || s.Length == 0) {
        return DateTime.MinValue;
      }

      DateTime time = DateTime.MinValue;
      DateTime.TryParse(s, out time);
      return time;
    }

    public override string GetServerValue(Object theValue) {
      // Only DateTime instances get the server date format. A string such as cToday is passed to
      // the base conversion unchanged.
      if (theValue is DateTime) {
        return Utilities.SharePoint.ToDateFormat((DateTime)theValue);
      }
      return base.GetServerValue(theValue);
    }

    public override String GetFormattedValue(Object theValue) {
      return base.GetFormattedValue(theValue);
    }

    public override String GetFormattedValue(String theValue) {
      return base.GetFormattedValue(theValue);
    }

    public override void ToXml(XmlWriter w) {
      base.ToXml(w);
    }

    public override void WriteEndElement(XmlWriter w) {
      base.WriteEndElement(w);
    }
  }
}
