/*
 * Currency column type on top of NumberBase that turns values into text rounded to two decimal
 * places in the column culture. It passes two as the precision to the base class's SP-number
 * conversions. Formatting accepts doubles or parseable strings, and any other value yields an
 * empty string.
 */
using System;
using System.Globalization;
using System.Xml;

namespace DraraVan.Columns
{
    public class Currency : NumberBase
    {
        public const string cDefaultType = "Currency";

        public string Format { get; set; }

        public Currency(string name) : base(name, cDefaultType)
        {
        }

        public Currency(XmlNode column) : base(column)
        {
        }

        public double GetValue(string s)
        {
            return SPNumberToDouble(s, 2);
        }

        public override string GetFormattedValue(object theValue)
        {
            // Dispatches on the runtime type, so an int or decimal is neither double nor string
            // and formats to an empty string.
            if (theValue is double)
            {
                return GetFormattedValue((double)theValue);
            }
            else if (theValue is string)
            {
                return GetFormattedValue(theValue as string);
            }
            else
            {
                return "";
            }
        }

        public override string GetFormattedValue(string theValue)
        {
            double val;
            // Parsed with the column culture, like Number; text that does not parse formats to an
            // empty string rather than throwing.
            if ( double.TryParse(theValue, NumberStyles.Float | NumberStyles.AllowThousands, _sCultureInfo, out val))
            {
                return GetFormattedValue(val);
            }
            else
            {
                return "";
            }
        }

        public string GetFormattedValue(double theValue)
        {
            // Math.Round rounds half to even by default, so 0.125, which is exact in binary,
            // becomes 0.12 rather than 0.13, and 3.14159 becomes 3.14.
            return Math.Round(theValue, 2).ToString(_sCultureInfo);
        }

        public override string GetServerValue(object theValue)
        {
            // Unlike GetFormattedValue, a string is not parsed here and gives an empty string.
            if (theValue is double)
            {
                double currencyValue = (double)theValue;
                currencyValue = Math.Round(currencyValue, 2);
                return currencyValue.ToString(_sCultureInfo);
            }
            else
            {
                return "";
            }
        }

        public static string CurrencyToSPNumber(double currency)
        {
            return DoubleToSPNumber(currency, 2); 
        }

        public static double SPNumberToCurrency(string spCurrency)
        {
            return SPNumberToDouble(spCurrency, 2);
        }



        /// <summary>
        /// Adds nothing to the base XML output and only delegates.
        /// </summary>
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
