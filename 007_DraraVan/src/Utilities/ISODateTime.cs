/*
 * Wraps a DateTime and writes it as ISO 8601 text, yyyy-MM-ddTHH:mm:ss plus Z or a signed hh:mm
 * offset from the local time zone. ToZuluString converts to UTC before formatting, which is how
 * Predicate emits dates; the operators compare wrapped values and add or subtract Duration hours.
 */
using System;
using System.Text;

namespace DraraVan.Utilities
{
	public class ISODateTime
	{
		/// <summary>
		/// Defaults to the local current time, which the parameterless constructor keeps.
		/// </summary>
		private DateTime mDateTime = DateTime.Now;

		public DateTime DateTime
		{
			get { return mDateTime; }
			set { mDateTime = value; }
		}

		public int UTCHours
		{
			get { return 0; }
			set { }
		}

		public int Second
		{
			get { return mDateTime.Second; }
		}

		public int Minute
		{
			get { return mDateTime.Minute; }
		}

		public int Hour
		{
			get { return mDateTime.Hour; }
		}

		public int Week
		{
			// Integer division of the day of year: days 1 to 6 give 0, day 7 gives 1, day 365
			// gives 52.
			get { return mDateTime.DayOfYear / 7; }
		}

		public int UTCMinutes
		{
			get { return 0; }
			set { }
		}

		public bool IsValid
		{
			get { return mDateTime != DateTime.MinValue && 
				mDateTime != DateTime.MaxValue; }
			// Only false has an effect: it stores MinValue, which the getter then reports as
			// invalid; true leaves the value alone.
			set
			{
				if (!value)
				{
					mDateTime = DateTime.MinValue;
				}
			}
		}

		public bool IsMidnight
		{
			get
			{
				return ((mDateTime.Hour == 0) &&
						(mDateTime.Minute == 0) &&
						(mDateTime.Second == 0));
			}
		}

		public bool IsNoon
		{
			get
			{
				return ((mDateTime.Hour == 12) &&
						(mDateTime.Minute == 0) &&
						(mDateTime.Second == 0));
			}
		}

		public ISODateTime()
		{
		}

		public ISODateTime(bool useUTC)
		{
			if (useUTC)
			{
				mDateTime = DateTime.Now.ToUniversalTime();
			}
			else
			{
				mDateTime = DateTime.Now;
			}
		}

		public ISODateTime(string isodt)
		{
			if ((isodt == null) || (isodt.Length == 0))
			{
				mDateTime = DateTime.MinValue;
			}
		}

		public ISODateTime(DateTime dt)
		{
			mDateTime = dt;
		}

		public void AddMinutes(double minutes)
		{
			mDateTime = mDateTime.AddMinutes(minutes);
		}

		public void AddHours(double hours)
		{
			mDateTime = mDateTime.AddHours(hours);
		}

		public void ClearUTC()
		{
		}

		public DateTime ToDateTime()
		{
			return mDateTime;
		}

		public ISODateTime ToNextWeek()
		{
			// DayOfWeek runs Sunday 0 to Saturday 6, so the loop advances while the number rises
			// and stops at the first Sunday after the current day: a Wednesday goes Thursday,
			// Friday, Saturday, Sunday, and a Sunday moves seven days. Time of day is kept.
			DateTime dt = mDateTime.AddDays(1);

			while (dt.DayOfWeek > mDateTime.DayOfWeek)
			{
				dt = dt.AddDays(1);
			}

			return new ISODateTime(dt);
		}

		public override bool Equals(object obj)
		{
			if (obj is ISODateTime)
			{
				// Accepts either another ISODateTime or a plain DateTime; the hash comes from the
				// same DateTime, so equal values hash alike.
				return mDateTime.Equals((obj as ISODateTime).DateTime);
			}

			if (obj is DateTime)
			{
				return mDateTime.Equals((DateTime)obj);
			}

			return false;
		}

		public override int GetHashCode()
		{
			return mDateTime.GetHashCode();
		}

		public override string ToString()
		{
			// Builds the text by hand, padding each part under 10 with a zero: month 3, day 7 at
			// 9:05:00 gives -03-07T09:05:00 after the year, which is not padded.
			StringBuilder sbIso = new StringBuilder();

			// year
			sbIso.Append(mDateTime.Year);

			// seperator
			sbIso.Append("-");

			// month
			if (mDateTime.Month < 10)
			{
				sbIso.Append("0");
			}
			sbIso.Append(mDateTime.Month);

			// seperator
			sbIso.Append("-");

			if (mDateTime.Day < 10)
			{
				sbIso.Append("0");
			}
			sbIso.Append(mDateTime.Day);

			// seperator
			sbIso.Append("T");

			if (mDateTime.Hour < 10)
			{
				sbIso.Append("0");
			}
			sbIso.Append(mDateTime.Hour);

			// seperator
			sbIso.Append(":");

			if (mDateTime.Minute < 10)
			{
				sbIso.Append("0");
			}
			sbIso.Append(mDateTime.Minute);

			// seperator
			sbIso.Append(":");

			if (mDateTime.Second < 10)
			{
				sbIso.Append("0");
			}
			sbIso.Append(mDateTime.Second);

			// The offset comes from the machine's local time zone for this value, whatever its
			// Kind; a zero offset is written as Z.
			TimeSpan ofs = TimeZone.CurrentTimeZone.GetUtcOffset(mDateTime);

			if (ofs.Hours == 0 && ofs.Minutes == 0)
			{
				sbIso.Append('Z');
			}
			else
			{
				// Example: an offset of minus five hours gives -05:00, one of plus five and a half
				// hours gives +05:30.
				sbIso.Append(ofs.Hours < 0 ? "-" : "+");
				int hh = Math.Abs(ofs.Hours);
				int mm = Math.Abs(ofs.Minutes);
				if (hh < 10)
				{
					sbIso.Append("0");
				}
				sbIso.Append(hh);

				// seperator
				sbIso.Append(":");

				if (mm < 10)
				{
					sbIso.Append("0");
				}
				sbIso.Append(mm);
			}

			return sbIso.ToString();
		}

		public string ToZuluString()
		{
			// ToUniversalTime leaves a Utc value as is and shifts Local or Unspecified ones by the
			// local offset before formatting.
			ISODateTime dt = new ISODateTime(mDateTime.ToUniversalTime());
			return dt.ToString();
		}

		public static bool operator ==(ISODateTime p1, ISODateTime p2)
		{
			// Casts to object so the null checks don't call this operator again; two nulls are
			// equal, one null is not.
			if ((object)p1 == null && (object)p2 == null)
				return true;

			if ((object)p1 == null)
				return false;

			if ((object)p2 == null)
				return false;

			return (p1.DateTime == p2.DateTime);
		}

		public static bool operator !=(ISODateTime p1, ISODateTime p2)
		{
			return (!(p1 == p2));
		}

		public static Duration operator -(ISODateTime p1, ISODateTime p2)
		{
			// The difference is passed to Duration as total hours, so values 90 minutes apart give
			// 1.5.
			return new Duration((p1.DateTime - p2.DateTime).TotalHours);
		}

		public static Duration operator -(ISODateTime p1, DateTime p2)
		{
			return new Duration((p1.DateTime - p2).TotalHours);
		}

		public static ISODateTime operator -(ISODateTime p1, Duration p2)
		{
			return new ISODateTime(p1.DateTime.AddHours(-p2.Hours));
		}

		public static ISODateTime operator +(ISODateTime p1, Duration p2)
		{
			return new ISODateTime(p1.DateTime.AddHours(p2.Hours));
		}

		public static bool operator >(ISODateTime p1, ISODateTime p2)
		{
			// The relational operators read p1.DateTime and p2.DateTime directly, so both operands
			// must be non-null.
			return (p1.DateTime > p2.DateTime);
		}

		public static bool operator >=(ISODateTime p1, ISODateTime p2)
		{
			return (p1.DateTime >= p2.DateTime);
		}

		public static bool operator >(ISODateTime p1, DateTime p2)
		{
			return (p1.DateTime > p2);
		}

		public static bool operator >(DateTime p1, ISODateTime p2)
		{
			return (p1 > p2.DateTime);
		}

		public static bool operator <(ISODateTime p1, ISODateTime p2)
		{
			return (p1.DateTime < p2.DateTime);
		}

		public static bool operator <=(ISODateTime p1, ISODateTime p2)
		{
			return (p1.DateTime <= p2.DateTime);
		}

		public static bool operator <(ISODateTime p1, DateTime p2)
		{
			return (p1.DateTime < p2);
		}

		public static bool operator <(DateTime p1, ISODateTime p2)
		{
			return (p1 < p2.DateTime);
		}
	}
}
