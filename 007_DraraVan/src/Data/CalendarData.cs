/*
 * Adds the five calendar columns to those BaseData requires, so an event item is read with its
 * location, start, end, all-day flag and description.
 */
using System.Collections.Generic;

namespace DraraVan.Data
{
	/// <summary>
	/// Calendar event: where and when on top of the base columns.
	/// </summary>
	public class CalendarData : BaseData
	{
		public const string cLocationName = "Location";
		public const string cEventDate = "EventDate";
		public const string cEndDate = "EndDate";
		public const string cAllDayEvent = "fAllDayEvent";
		public const string cEventDescription = "Description";

		public readonly string[] cBaseCalendarColumns = { cLocationName, cEventDate, cEndDate, cAllDayEvent, cEventDescription };

		public override List<string> RequiredColumnNames
		{
			get
			{
				// The base list is copied so that the AddRange below appends to a new list each
				// time and leaves the base's list unchanged.
				var columns = new List<string>(base.RequiredColumnNames);
				columns.AddRange(cBaseCalendarColumns);
				return columns;
			}
		}

		public CalendarData()
		{
		}
	}
}
