/*
 * Lists the columns an announcement list needs: the base required names plus Title, Body and
 * Expires.
 */
using System.Collections.Generic;

namespace DraraVan.Data
{
	public class AnnouncementData : BaseData
	{
		public const string cTitle = "Title";
		public const string cDescription = "Body";
		public const string cExpires = "Expires";

		public readonly string[] cBaseCalendarColumns = new string[] { cTitle, cDescription, cExpires };

		public override List<string> RequiredColumnNames
		{
			get
			{
				// Copying the base list on each read keeps these additions out of the base's own
				// list.
				List<string> requiredColumnNames = new List<string>(base.RequiredColumnNames);

				foreach (string column in cBaseCalendarColumns)
				{
					requiredColumnNames.Add(column);
				}
				return requiredColumnNames;
			}
		}

	}
}
