/*
 * Shared base for numeric columns. It holds the optional minimum, maximum and default as strings,
 * and converts between doubles and column text through one static en-US culture. The two static
 * helpers are the conversion pair that the subclasses and the typed accessors use, where a digits
 * value of -1 means no rounding.
 */
using System;
using System.Globalization;
using System.Web;
using System.Xml;

namespace DraraVan.Columns
{
    public class NumberBase : BaseColumn
    {
        public const string cDefaultType = "Number";

        // MinValue is a Number Column specific attribute.
        public string MinValue { get; set; }

        public string MaxValue { get; set; }

        public int NumberOfDecimalPlaces { get; set; }

        /// <summary>
        /// A null or empty bound counts as absent; ActualMinValue then returns 0.0, so check this
        /// flag to tell a missing bound from a real zero.
        /// </summary>
        public bool MinValueActive
        {
            get { return MinValue != null && MinValue.Length > 0; }
        }
        
        public bool MaxValueActive
        {
            get { return MaxValue != null && MaxValue.Length > 0; }
        }
        
        public double ActualMinValue
        {
            get
            {
                if (!MinValueActive)
                    return 0.0;

                return SPNumberToDouble(MinValue, -1);
            }
            set
            {
                MinValue = value.ToString(_sCultureInfo);
            }
        }

        public double ActualMaxValue
        {
            get
            {
                if (!MaxValueActive)
                    return 0.0;

                return SPNumberToDouble(MaxValue, -1);
            }
            set
            {
                MaxValue = value.ToString(_sCultureInfo);
            }
        }

        public string DefaultNumber { get; set; }

        public double ActualDefaultNumber
        {
            get { return SPNumberToDouble(DefaultNumber, -1); }
            // Like the min and max setters this uses en-US formatting, so the stored string
            // parses back the same way on any desktop culture.
            set { DefaultNumber = value.ToString(_sCultureInfo); }
        }

        public NumberBase(string name): base(name, cDefaultType)
        {
        }

        public NumberBase(string name, string type): base(name, type)
        {
        }

        public NumberBase(XmlNode column): base(column)
        {
        }

        /// <summary>
        /// Rounds only when digits is zero or more, so (3.14159, 2) gives "3.14" and (3.14159, -1)
        /// keeps every digit.
        /// </summary>
        public static string DoubleToSPNumber(double theValue, int digits)
        {
            return (digits >= 0 ? Math.Round(theValue, digits) : theValue).ToString(_sCultureInfo);
        }

        public static double SPNumberToDouble(string theValue, int digits)
        {
            // Null or empty text is treated as zero rather than as an error.
            if (theValue == null || theValue.Length == 0)
                return 0.0;

            try
            {
                // With en-US both parses accept thousands separators, so "1,234.5" gives 1234.5;
                // text that neither accepts falls through to 0.0.
                var result = Convert.ToDouble(theValue, _sCultureInfo);   // Need cultural support.
                return digits == -1 ? result : Math.Round(result, digits);
            }
            catch (Exception)
            {
            }

            try
            {
                var result = Double.Parse(theValue, _sCultureInfo);       // Need cultural support.
                return digits == -1 ? result : Math.Round(result, digits);
            }
            catch (Exception)
            {
            }

            return 0.0;
        }

        /// <summary>
        /// Shared by every column instance and subclass, so formatting never depends on the
        /// machine's culture.
        /// </summary>
        protected static CultureInfo _sCultureInfo = new CultureInfo(1033);     // en-US
    }
}
