namespace Elnerex.MmExcelExportAddIn
{
   using System;
   using Elnerex.MindManager.Interop;

   /// <summary>
   /// A class for holding Task information.
   /// </summary>
   internal class TaskData
   {
      /// <summary>
      /// Enumeration for task properties
      /// </summary>
      internal enum TaskProperty
      {
         /// <summary>
         /// Values start at 1 and are used as keys for the task header columns.
         /// </summary>
         Priority = 1,
         Progress = 2,
         StartDate = 3,
         DueDate = 4,
         Duration = 5,
         Resources = 6,
         Milestone = 7,
         Effort = 8,
      };

      /// <summary>
      /// set work minutes of the day.
      /// </summary>
      public static int WorkMinutes
      {
         // Static and shared by every instance. It is set once per export from the calendar's work
         // hours, for example 8 hours gives 480. It is the divisor for days.
         set { _workMinutes = value; }
      }

      /// <summary>
      /// Set values from a Task object.
      /// </summary>
      /// <param name="task">task</param>
      /// <returns>success flag</returns>
      public bool SetData(Task task)
      {
	 _priority = task.Priority;
	 _complete = task.Complete;
	 _startDate = task.HasStartDate ? new DateTime?(task.StartDate) : null;
	 _dueDate = task.HasDueDate ? new DateTime?(task.DueDate) : null;

	 if (task.HasStartDate && task.HasDueDate)
	 {
            // Minutes over working minutes per day, for example 960 / 480 = 2 days. Without both
            // dates the duration is 0.
            _durationInDays = (double)task.GetDuration(MmDurationUnit.mmDurationUnitMinute) / _workMinutes;
	 }
	 else
	 {
	    _durationInDays = 0;
	 }

         if (task.HasEffort)
         {
            // Same conversion as duration, for example 1200 / 480 = 2.5 days.
            _effortInDays = (double)task.GetEffort(MmDurationUnit.mmDurationUnitMinute) / _workMinutes;
         }
         else
         {
            _effortInDays = 0;
         }

         _resources = task.Resources;

	 _mileStone = task.Milestone;
	 return true;
      }

      /// <summary>
      /// gets priority as a string.
      /// </summary>
      public string PriorityString
      {
         // No priority exports as an empty cell. Any other priority exports its numeric enum
         // value.
         get { return _priority == MmTaskPriority.mmTaskPriorityNone ? string.Empty : ((int)_priority).ToString(); }
      }

      /// <summary>
      /// gets start date as string.
      /// </summary>
      public string StartDateString
      {
         // The time of day is dropped and the date is written as year-month-day.
         get { return _startDate == null ? string.Empty : _startDate.Value.Date.ToString(_dateFormat); }
      }

      /// <summary>
      /// gets due date as string.
      /// </summary>
      public string DueDateString
      {
         get { return _dueDate == null ? string.Empty : _dueDate.Value.Date.ToString(_dateFormat); }
      }

      /// <summary>
      /// gets duration as string.
      /// </summary>
      public string DurationString
      {
         get { return _startDate == null || _dueDate == null ? string.Empty : string.Format(_durationFormat, _durationInDays); }
      }

      /// <summary>
      /// gets resoirces as string.
      /// </summary>
      public string ResourcesString
      {
	get { return _resources; }
      }

      /// <summary>
      /// gets progress as string.
      /// </summary>
      public string ProgressString
      {
         // Complete is a percentage written as a fraction with four decimals, for example 75 gives
         // "0.7500" with the current culture's separator. A negative value gives an empty cell.
         get { return _complete < 0 ? string.Empty : string.Format(_progressFormat, _complete / 100.0); }
      }

      /// <summary>
      /// gets milestone as string.
      /// </summary>
      public string MilestoneString
      {
	// Milestone is exported as 1 or 0 rather than text.
	get { return _mileStone ? "1" : "0"; }
      }

      /// <summary>
      /// gets effort as string
      /// </summary>
      public string EffortString
      {
         // Always written, as 0 when there is no effort. The format right-aligns to width 10, for
         // example 2.5 gives "       2.5".
         get { return string.Format(_durationFormat, _effortInDays); }
      }

      /// <summary>
      /// gets a task sub property based on its property column index.
      /// </summary>
      /// <param name="property">column index number</param>
      /// <returns>a string for the sub property</returns>
      public string GetTaskPropertyString(TaskProperty property)
      {
         switch (property)
         {
            case TaskProperty.Priority:
               return PriorityString;
            case TaskProperty.Progress:
               return ProgressString;
            case TaskProperty.StartDate:
               return StartDateString;
            case TaskProperty.DueDate:
               return DueDateString;
            case TaskProperty.Duration:
               return DurationString;
            case TaskProperty.Resources:
               return ResourcesString;
            case TaskProperty.Milestone:
               return MilestoneString;
            case TaskProperty.Effort:
               return EffortString;
         }
         // Any value outside the enum yields an empty cell.
         return string.Empty;
      }

      private const string _dateFormat = "yyyy-MM-dd";
      private const string _progressFormat = "{0:F4}";
      private const string _durationFormat = "{0,10:G}";

      /// <summary>
      /// default minutes per day.
      /// </summary>
      private static int _workMinutes = 480;
      
      /// <summary>
      /// task priority
      /// </summary>
      private MmTaskPriority _priority;

      /// <summary>
      /// duration in days
      /// </summary>
      private double _durationInDays;

      /// <summary>
      /// task completion
      /// </summary>
      private int _complete;

      /// <summary>
      /// start date
      /// </summary>
      private DateTime? _startDate;

      /// <summary>
      /// due date
      /// </summary>
      private DateTime? _dueDate;

      /// <summary>
      /// resources
      /// </summary>
      private string _resources;

      /// <summary>
      /// flag indicate whether its a milestone
      /// </summary>
      private bool _mileStone;

      /// <summary>
      /// effort in days.
      /// </summary>
      private double _effortInDays;
   }
}
