using System.Collections.Generic;

namespace DraraVan.Data
{
	/// <summary>
	/// Issue: assignment, status, priority, category and due date on top of the base columns.
	/// </summary>
	public class IssuesData : BaseData
	{
		public const string cAssignedTo = "AssignedTo";
		public const string cStatus = "Status";
		public const string cPriority = "Priority";
		public const string cCategory = "Category";
		public const string cComment = "Comment";
		public const string cDueDate = "DueDate";

		public readonly string[] cBaseIssuesColumns = { cAssignedTo, cStatus, cPriority, cCategory, cComment, cDueDate };

		public override List<string> RequiredColumnNames
		{
			get
			{
				var columns = new List<string>(base.RequiredColumnNames);
				columns.AddRange(cBaseIssuesColumns);
				return columns;
			}
		}

		public IssuesData()
		{
		}
	}
}
