/*
 * Task item model layered on BaseData. build copies each task field (start, due, percent complete,
 * priority, status, assignee) from the item's raw values into editable properties, so every
 * Modified flag starts false. Callers change those properties. buildDataColumns then adds only the
 * fields whose value now differs from the raw one, keyed by the schema's column or, when the
 * schema lacks it, by a new column of the matching kind. The Raw getters all read through
 * mSPItem.Schema and KeyValuePairs, so they need an item to be present.
 */
using System;
using System.Collections.Generic;
using DraraVan.Columns;
using DraraVan.Utilities;

namespace DraraVan.Data
{
	public class TaskData : BaseData
	{
		/// <summary>
		/// Internal column names, used as keys in both the item's schema and its value pairs.
		/// </summary>
		public const string cStartDate          = "StartDate";
		public const string cDueDate            = "DueDate";
		public const string cPercentComplete    = "PercentComplete";
		public const string cStatus             = "Status";
		public const string cPriority           = "Priority";
		public const string cAssignedTo         = "AssignedTo";

		// All tasks will have the following columns.
		private readonly string[] cBaseTaskColumns =
		{
			cStartDate,
			cDueDate,
			cAssignedTo,
			cPercentComplete,
			cStatus,
			cPriority
		};
		
		/// <summary>
		/// These defaults match the fallbacks of RawStartDateTime and RawFinishDateTime: MinValue
		/// for no start, MaxValue for no due date.
		/// </summary>
		private DateTime mStartDateTime = DateTime.MinValue;
		private DateTime mFinishDateTime = DateTime.MaxValue;

		#region base
		public override List<string> RequiredColumnNames
		{
			get
			{
				// The base builds a fresh list on each call, so appending here touches no shared
				// state; the result holds the eight base names followed by these six.
				var requiredColumns = base.RequiredColumnNames;
				
				foreach (string columnName in cBaseTaskColumns)
					requiredColumns.Add(columnName);
				
				return requiredColumns;
			}
		}

		/// <summary>
		/// Checks only that the item carries a start value; the schema is not consulted.
		/// </summary>
		public bool HasStartDateTime
		{
			get
			{
				if (mSPItem == null)
					return false;
					
				if (mSPItem.KeyValuePairs == null)
					return false;
					
				if (!mSPItem.KeyValuePairs.ContainsKey(cStartDate))
					return false;

				return true;
			}
		}
		public bool StartDateTimeModified { get { return StartDateTime != RawStartDateTime; } }
		public DateTime RawStartDateTime
		{
			get
			{
				// Both the schema column and the value are needed; the schema's DateAndTime column
				// turns the stored text into a DateTime.
				if (mSPItem.Schema.ContainsKey(cStartDate) && mSPItem.KeyValuePairs.ContainsKey(cStartDate))
					return (mSPItem.Schema[cStartDate] as DateAndTime).GetValue(mSPItem.KeyValuePairs[cStartDate]);

				return DateTime.MinValue;
			}
		}
		public DateTime StartDateTime
		{
			get { return mStartDateTime; }
			set { mStartDateTime = value; }
		}
		
		public bool HasFinishDateTime
		{
			get
			{
				if (mSPItem == null)
					return false;
					
				if (mSPItem.KeyValuePairs == null)
					return false;
					
				if (!mSPItem.KeyValuePairs.ContainsKey(cDueDate))
					return false;

				return true;
			}
		}
		public bool FinishDateTimeModified { get { return FinishDateTime != RawFinishDateTime; } }
		public DateTime RawFinishDateTime
		{
			get
			{
				if (mSPItem.Schema.ContainsKey(cDueDate) && mSPItem.KeyValuePairs.ContainsKey(cDueDate))
					return (mSPItem.Schema[cDueDate] as DateAndTime).GetValue(mSPItem.KeyValuePairs[cDueDate]);

				return DateTime.MaxValue;
			}
		}
		public DateTime FinishDateTime
		{
			get { return mFinishDateTime; }
			set { mFinishDateTime = value; }
		}
		
		/// <summary>
		/// Empty when there is no item, no schema or no Status column; otherwise the Choice
		/// column's own list of options.
		/// </summary>
		public virtual List<string> Statuses
		{
			get
			{
				var statuses = new List<string>();

				if (mSPItem == null)
					return statuses;
				
				if (mSPItem.Schema == null)
					return statuses;
					
				if (!mSPItem.Schema.ContainsKey(cStatus))
					return statuses;
					
				var status = mSPItem.Schema[cStatus] as Choice;
				
				return status.Choices;
			}
		}
		public bool StatusModified { get { return Status != RawStatus; } }
		public virtual string RawStatus
		{
			get
			{
				if (mSPItem.Schema.ContainsKey(cStatus) && mSPItem.KeyValuePairs.ContainsKey(cStatus))
					return (mSPItem.Schema[cStatus] as Choice).GetValue(mSPItem.KeyValuePairs[cStatus]);

				return "";
			}
		}

        /// <summary>
        /// A fixed label; it is not read from the schema.
        /// </summary>
        public string StatusDisplayName
        {
            get { return "My Status"; }
        }
        public string Status { get; set; }
		
		public List<string> Priorities
		{
			get
			{
				var priorities = new List<string>();

				if (mSPItem == null)
					return priorities;
				
				if (mSPItem.Schema == null)
					return priorities;
					
				if (!mSPItem.Schema.ContainsKey(cPriority))
					return priorities;
					
				var priority = mSPItem.Schema[cPriority] as Choice;

				return priority.Choices;
			}
		}
		public bool PriorityModified { get { return Priority != RawPriority; } }
		public string RawPriority
		{
			get
			{
				if (mSPItem.Schema.ContainsKey(cPriority) && mSPItem.KeyValuePairs.ContainsKey(cPriority))
					return (mSPItem.Schema[cPriority] as Choice).GetValue(mSPItem.KeyValuePairs[cPriority]);

				return "";
			}
		}

        public string PriorityDisplayName
        {
            get { return "My Priority"; }
        }
        public string Priority { get; set; }

		/// <summary>
		/// Formatted view of the assignees for display, as opposed to RawAssignedTo, which uses the
		/// column's GetValue.
		/// </summary>
		public string Assignments
		{
			get
			{
				if (mSPItem == null)
					return "";
				
				if (mSPItem.Schema == null)
					return "";
					
				if (!mSPItem.Schema.ContainsKey(cAssignedTo) || !mSPItem.KeyValuePairs.ContainsKey(cAssignedTo))
					return "";

				var allAssignments = mSPItem.Schema[cAssignedTo] as PersonOrGroup;
				
				return allAssignments.GetFormattedValue(mSPItem.KeyValuePairs[cAssignedTo]);
			}
		}
		public bool AssignedToModified { get { return AssignedTo != RawAssignedTo; } }
		public string RawAssignedTo
		{
			get
			{
				if (mSPItem.Schema.ContainsKey(cAssignedTo) && mSPItem.KeyValuePairs.ContainsKey(cAssignedTo))
					return (mSPItem.Schema[cAssignedTo] as PersonOrGroup).GetValue(mSPItem.KeyValuePairs[cAssignedTo]);

				return "";
			}
		}

		public double PercentComplete { get; set; }
		/// <summary>
		/// An exact double comparison against the parsed server value; for a Percentage column that
		/// value is rounded to two places, so setting 0.456 against a stored 0.46 counts as
		/// modified.
		/// </summary>
		public bool PercentCompleteModified { get { return PercentComplete != RawPercentComplete; } }
		public double RawPercentComplete
		{
			get
			{
				if (mSPItem.Schema.ContainsKey(cPercentComplete) && mSPItem.KeyValuePairs.ContainsKey(cPercentComplete))
					return (mSPItem.Schema[cPercentComplete] as Number).GetValue(mSPItem.KeyValuePairs[cPercentComplete]);
				
				return 0.0;
			}
		}
		
		/// <summary>
		/// This and the next three properties are neither filled by build nor sent by
		/// buildDataColumns.
		/// </summary>
		public string CompletedBy { get; set; }
		public DateTime CompletedOn { get; set; }

		public double DurationPercentComplete { get; set; }
		public double WorkPercentComplete { get; set; }
		public string AssignedTo { get; set; }
		#endregion

		#region Constructors
		/// <summary>
		/// Default constructor. (for factory)
		/// </summary>
		public TaskData()
		{
		}

		/// <summary>
		/// SPItem-based constructor.
		/// </summary>
		/// <param name="spItem"></param>
		public TaskData(Connectors.Item spItem)
			: base(spItem)
		{
		}
		#endregion
		
		
		private Utilities.Duration mDuration = new Utilities.Duration();
		
		#region Builders
		/// <summary>
		/// Runs from the BaseData constructor; copying each raw value makes every Modified flag
		/// false until a caller changes a property.
		/// </summary>
		protected override void build()
		{
			base.build();

			if (mSPItem == null)
				return;
				
			StartDateTime = RawStartDateTime;
			FinishDateTime = RawFinishDateTime;
			PercentComplete = RawPercentComplete;
			Priority = RawPriority;
			Status = RawStatus;
			AssignedTo = RawAssignedTo;
		}
		#endregion
		
		#region Synchronization
		/// <summary>
		/// Each task column is added only when its Modified flag is set, on top of the base's
		/// location, directory, title and description entries.
		/// </summary>
		protected override SortedList<BaseColumn,object> buildDataColumns()
		{
			var columnData = base.buildDataColumns();
			
			if (StartDateTimeModified)
			{
				if (mSPItem.Schema.ContainsKey(cStartDate))
					columnData.Add(mSPItem.Schema[cStartDate], StartDateTime);
				else
					columnData.Add(new DateAndTime(cStartDate), StartDateTime);
			}

			if (FinishDateTimeModified)
			{
				if (mSPItem.Schema.ContainsKey(cDueDate))
					columnData.Add(mSPItem.Schema[cDueDate], FinishDateTime);
				else
					columnData.Add(new DateAndTime(cDueDate), FinishDateTime);
			}

			if (PercentCompleteModified)
			{
				if (mSPItem.Schema.ContainsKey(cPercentComplete))
					columnData.Add(mSPItem.Schema[cPercentComplete], PercentComplete);
				else
				{
					// When the schema has no PercentComplete column, the new Number column is
					// marked Percentage so the value gets the same two-place rounding as a percent
					// column.
					var numberColumn = new Number(cPercentComplete);
					numberColumn.Percentage = true;

					columnData.Add(numberColumn, PercentComplete);
				}
			}
			
			if (PriorityModified)
			{
				if (mSPItem.Schema.ContainsKey(cPriority))
					columnData.Add(mSPItem.Schema[cPriority], Priority);
				else
					columnData.Add(new Choice(cPriority), Priority);
			}

			if (StatusModified)
			{
				if (mSPItem.Schema.ContainsKey(cStatus))
					columnData.Add(mSPItem.Schema[cStatus], Status);
				else
					columnData.Add(new Choice(cStatus), Status);
			}

			// Unlike the other fields, assignees have no fallback column and are sent only when
			// the schema defines AssignedTo.
			if (AssignedToModified && mSPItem.Schema.ContainsKey(cAssignedTo))
				columnData.Add(mSPItem.Schema[cAssignedTo], AssignedTo);

			return columnData;
		}
		
		/// <summary>
		/// Drops the Status entry, found through the list's comparer with a new Choice named Status
		/// as the key.
		/// </summary>
		protected void removeStatus(SortedList<BaseColumn, object> data)
		{
			var status = new Choice(cStatus);
		
			data.Remove(status);
		}
		#endregion
	}
}
