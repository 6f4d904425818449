/*
 * Reads an issue's priority, assignment and categories from the values the server stored, and on
 * saving sends back only the ones that changed. build fills the three properties after BaseData's
 * own build. buildDataColumns compares each property with its stored value and adds it to
 * BaseData's columns only when the two differ and the list schema has that column.
 */
using System.Collections.Generic;
using DraraVan.Columns;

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

		public const string cCategories = "Categories";

		public string Priority { get; set; }
		public new string AssignedTo { get; set; }
		public string Categories { get; set; }

		public IssuesData()
		{
		}

		public IssuesData(Connectors.Item spItem)
			: base(spItem)
		{
		}

		/// <summary>The item's stored value of a column, as the server sent it.</summary>
		string rawValue(string column)
		{
			string value;
			// A column the item lacks reads as "", so a property set to "" for such a column
			// counts as unchanged.
			return mSPItem.KeyValuePairs.TryGetValue(column, out value) ? value : "";
		}

		protected override void build()
		{
			base.build();
			if (mSPItem == null)
				return;
			Priority = rawValue(cPriority);
			AssignedTo = rawValue(cAssignedTo);
			Categories = rawValue(cCategories);
		}

		protected override SortedList<BaseColumn, object> buildDataColumns()
		{
			var columnData = base.buildDataColumns();
			foreach (var change in new[] { new[] { cPriority, Priority }, new[] { cAssignedTo, AssignedTo }, new[] { cCategories, Categories } })
			{
				// A null property is never sent. For example, Priority "(1) High" over a stored
				// "(2) Normal" is added under the schema's Priority column.
				if (change[1] != null && change[1] != rawValue(change[0]) && mSPItem.Schema.ContainsKey(change[0]))
					columnData.Add(mSPItem.Schema[change[0]], change[1]);
			}
			return columnData;
		}
	}
}
