/*
 * Lenient string conversions that log any conversion exception and return a fallback value instead
 * of throwing.
 */
using System;
using System.Windows.Forms ;

namespace DraraVan.Utilities
{
    public class Conversions
    {
        public static DateTime ToDateTime(string s)
        {
            try
            {
                // Parsed with the current thread culture; any failure yields DateTime.MinValue.
                return Convert.ToDateTime(s);
            }
            catch (Exception e)
            {
                Logger.LogException(e);
                return DateTime.MinValue;
            }
        }

        public static double ToDouble(string s)
        {
            try
            {
                // Uses the invariant culture, so "1.5" parses as 1.5 whatever the machine locale;
                // failures return 0.
                return Convert.ToDouble(s, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception e)
            {
                Logger.LogException(e);
                return 0;
            }
        }

    }
}
