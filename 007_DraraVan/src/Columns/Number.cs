/*
 * Number column that can treat its values as percentages. build reads the Percentage attribute
 * from the column XML after the base attributes, and WriteEndElement writes it back. When
 * Percentage is set, parsing and output round to two decimals, and display also clamps to the 0–1
 * range; otherwise values pass through unrounded. Every text conversion uses the shared en-US
 * culture from NumberBase, so stored strings use '.' as the decimal mark.
 */
using System;
using System.Globalization;
using System.Web;
using System.Xml;

namespace DraraVan.Columns
{
    public class Number : NumberBase
    {
        public const string cPercentage = "Percentage";
        public const string cDefaultType = "Number";

        // Percentage is a Number Column specific attribute.
        public bool Percentage { get; set; }

        public Number(string name): base(name, cDefaultType)
        {
        }

        public Number(XmlNode column): base(column)
        {
        }

        protected override void build(XmlAttributeCollection attributes)
        {
            base.build(attributes);

            var attribute = attributes[cPercentage];

            // The comparison ignores case, so the "True" written by WriteEndElement reads back as
            // true; a missing attribute or any other text gives false.
            Percentage = attribute != null && attribute.Value.ToLower().Equals("true");
        }

        /// <summary>
        /// Percentage columns round the parsed value to two places, so "0.456" gives 0.46;
        /// otherwise the value stays unrounded, and empty or unparsable text gives 0.0.
        /// </summary>
        public double GetValue(string s)
        {
            if (Percentage)
                return SPNumberToDouble(s, 2);

            return SPNumberToDouble(s, -1);
        }

        public override string GetFormattedValue(object theValue)
        {
            string formattedValue;

            // Only double and string inputs are formatted; null or any other type yields an empty
            // string.
            if (theValue is double)
                formattedValue = GetFormattedValue((double) theValue);
            else if (theValue is string)
                formattedValue = GetFormattedValue(theValue as string);
            else
                formattedValue = "";

            return formattedValue;
        }

        public override string GetFormattedValue(string theValue)
        {
            double v = 0.0;

            // TryParse uses the column culture, so "0.5" parses the same on comma-decimal
            // systems; unparsable text formats as empty.
            if (Double.TryParse(theValue, NumberStyles.Float | NumberStyles.AllowThousands, _sCultureInfo, out v))
                return GetFormattedValue(v);

            return "";
        }

        public string GetFormattedValue(double theValue)
        {

            // Percentages are clamped to the 0–1 range before rounding: 1.234 gives "1", -0.2
            // gives "0" and 0.456 gives "0.46".
            if (Percentage)
            {
                if (theValue < 0.0)
                    theValue = 0.0;
                else if (theValue > 1.0)
                    theValue = 1.0;

                return Math.Round(theValue, 2).ToString(_sCultureInfo);
            }

            return theValue.ToString(_sCultureInfo);
        }

        /// <summary>
        /// Non-double values, strings included, produce an empty server value; percentages are
        /// rounded to two places but, unlike the display form, not clamped.
        /// </summary>
        public override string GetServerValue(object theValue)
        {
            if (theValue is double)
            {
                var v = (double) theValue;

                if (Percentage)
                    v = Math.Round(v, 2);

                return v.ToString(_sCultureInfo);
            }

            return "";
        }

        // returns a string that is suitable for setting as the value of a sharepoint number column containing a percentage
        //  value.
        public static string PercentCompleteToSPNumber(double percentComplete)
        {
            return DoubleToSPNumber(percentComplete, 2);
        }

        public static double SPNumberToPercentComplete(string spPercentComplete)
        {
            return SPNumberToDouble(spPercentComplete, 2);
        }

        public override void ToXml(XmlWriter w)
        {
            base.ToXml(w);
        }

        public override void WriteEndElement(XmlWriter w)
        {
            w.WriteAttributeString(cPercentage, Percentage.ToString());

            base.WriteEndElement(w);
        }
    }
}
