/*
 * Represents a length of time, stored internally as hours, together with the unit it should be
 * shown in. ParseDisplayString reads text such as "3w", converts the number to hours using the
 * unit letter, and builds a Duration with the matching DisplayFormat. Seconds is derived from the
 * stored hours on each read.
 */
using System;

namespace DraraVan.Utilities
{
	public class Duration
	{
        #region public interface

        #region constructors
        public Duration() { }
		public Duration(double hours)
		{
			buildFromHours(hours);
		}
		public Duration(double hours, DisplayFormats df)
		{
			buildFromHours(hours);
			mDisplayFormat = df;
		}

		private Duration.DisplayFormats mDisplayFormat = DisplayFormats.Days;
		public Duration.DisplayFormats DisplayFormat
		{
			get { return mDisplayFormat;  }
			set { mDisplayFormat = value;  } 
		}
		private double mHours = 0;
		/// <summary>
		/// For example, 1.5 hours gives 1.5 * 3600 = 5400 seconds.
		/// </summary>
		public double Seconds { get { return mHours * 60 * 60; } }
		public double Hours { get { return mHours; } }

        #endregion

		public bool IsZero { get { return this.mHours == 0; } }

		#region private members

		private void buildFromHours(double hours)
		{
			this.mHours = hours;
		}

		public string ToDisplayString()
		{
            return "";
		}

        /// <summary>
		/// Parse a duration string that may contain a letter denoting the 
		/// durations representation in days, years, etc.
		/// </summary>
		/// <param name="displayString">Display string.</param>
		/// <returns></returns>
		public static Duration ParseDisplayString(string displayString)
		{
			// Null or empty input yields null rather than a zero duration.
			if (displayString == null || displayString.Length == 0) return null;

			int endingLength	= 1;
			string numberString = null;
			string code			= null;

			// Only input that General.IsNumber rejects is split; its last character is taken as
			// the unit code.
			if (General.IsNumber(displayString))
			{
				numberString = displayString;
			} 
			else
			{
				numberString = displayString.Substring(0, displayString.Length - endingLength);
				code = displayString.Substring(displayString.Length - endingLength, 1);
			}
		
			double value = 0;
			try
			{
				value = Convert.ToDouble(numberString);
			}
			catch (Exception e)
			{
				Logger.LogException(e);
				return null;
			}
		
			double hours = 0;
			Duration.DisplayFormats newDf = DisplayFormats.Unknown;
			// A bare number means days, so "2" becomes 48 hours.
			if (code == null) code = "d";
			switch (Convert.ToChar(code))
			{
				// A percentage is not a time; the value is stored unchanged in the hours field.
				case '%':
					hours = value;
					newDf = DisplayFormats.Percentage;
					break;
				case 's':
					hours = value / 3600;
					newDf = DisplayFormats.Seconds;
					break;
				case 'm':
					hours = value/ (60);
					newDf = DisplayFormats.Minutes;
					break;
				case 'h':
					hours = value;
					newDf = DisplayFormats.Hours;
					break;
				case 'd':
					hours = value * 24;
					newDf = DisplayFormats.Days;
					break;
                case 'w':
                    hours = value * 24 * 7;
					newDf = DisplayFormats.Weeks;
					break;
				// Codes are case-sensitive: 'm' is minutes while 'M' is a month of four weeks (672
				// hours); a quarter is three such months (2016 hours) and a year is 52 weeks (8736
				// hours).
				case 'M':
					hours = value * 24 * 7 * 4;
					newDf = DisplayFormats.Months;
					break;
				case 'Q':
					hours = value * 24 * 7 * 4 * 3;
					newDf = DisplayFormats.Quarters;
					break;
				case 'Y':
					hours = value * 24 * 7 * 52;
					newDf = DisplayFormats.Years;
					break;
				// An unrecognised letter, as in "5x", makes the whole parse return null.
				default:
					return null;
			}
			return new Duration(hours, newDf);
		}

		public enum DisplayFormats
		{
			Unknown		= 0,
			Percentage	= 1,
			Seconds		= 2,
			Minutes		= 3,
            Hours		= 4,
			Days		= 5,
			Weeks		= 6,
			Months		= 7,
			Quarters	= 8,
			Years		= 9
		}
        #endregion
        #endregion
    }
}
