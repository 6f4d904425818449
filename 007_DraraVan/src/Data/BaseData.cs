using System;
using System.Collections;
using System.Collections.Generic;
using DraraVan.Columns;
using DraraVan.Utilities;

namespace DraraVan.Data
{
	/// <summary>
	/// Typed view over a Connectors.Item; edited properties are compared with their Raw
	/// counterparts to decide what gets written back.
	/// </summary>
	public class BaseData
	{
		public const string cID             = "ID";
		public const string cCreatedOn      = "Created";
		public const string cCreatedBy      = "Author";
		public const string cModifiedOn     = "Modified";
		public const string cModifiedBy     = "Editor";
		public const string cContentType    = "ContentType";
        public const string cDirectory      = "FileDirRef";
        public const string cLocation       = "FileRef";
        public const string cObjType        = "FSObjType";   // is file or folder
        public const string cBaseName       = "BaseName";
		
		public const string cTitle          = "Title";
		public const string cDescription    = "Body";
		
		// All data will have the following columns.
		private readonly string[] cBaseColumns =
		{
			cID,
			cCreatedOn,
			cCreatedBy,
			cModifiedOn,
			cModifiedBy,
			cContentType,
			cTitle,
			cDescription
		};

		protected Connectors.Item                                     mSPItem;
		private   SortedList<string, BaseColumn>                      mSPDataColumns = new SortedList<string, BaseColumn>();
		
		/// <summary>
		/// Returns a new list on each call so subclasses can append their own names without
		/// touching the base array.
		/// </summary>
		public virtual List<string> RequiredColumnNames
		{
			get
			{
				var requiredColumns = new List<string>();
				
				foreach (string columnName in cBaseColumns)
					requiredColumns.Add(columnName);
				
				return requiredColumns;
			}
		}
		
		#region base

		public string DesktopID { get; set; }

		public string ServerID { get; set; }
		public string ServerURL {get; set;}
		public string CreatedBy { get; set; }
		public string ModifiedBy { get; set; }
		public DateTime CreatedOn { get; set; }
		public DateTime ModifiedOn { get; set; }

		public string Directory { get; set; }

		public string Location { get; set; }
        public bool IsFolder { get; set; }

		/// <summary>
		/// True whenever the edited name differs from the server Title, including a missing Title
		/// read as "".
		/// </summary>
		public bool DisplayNameModified { get { return RawDisplayName != DisplayName; } }
		public virtual string RawDisplayName
		{
			get
			{
				// Title is the name we use for display...
				if (mSPItem.Schema.ContainsKey(cTitle) && mSPItem.KeyValuePairs.ContainsKey(cTitle))
					return (mSPItem.Schema[cTitle] as SingleText).GetValue(mSPItem.KeyValuePairs[cTitle]);

				return "";
			}
		}
		public string DisplayName { get; set; }
		
		public bool DescriptionModified { get { return RawDescription != Description; } }
		public virtual string RawDescription
		{
			get
			{
				// Body is the description we use for display...
				if (mSPItem.Schema.ContainsKey(cDescription) && mSPItem.KeyValuePairs.ContainsKey(cDescription))
					return (mSPItem.Schema[cDescription] as MultipleText).GetValue(mSPItem.KeyValuePairs[cDescription]);

				return "";
			}
		}
		public string Description { get; set; }
		
		public List<string> AssignedTo { get; set; }

		public SortedList<string, BaseColumn> SPDataColumns
		{
			get { return mSPDataColumns; }
		}
		#endregion
		
		#region Selector utilities
		/// <summary>
		/// Get the single-line-of-text columns.
		/// </summary>
		public List<SingleText> SingleTexts
		{
			get { return null; }
		}

		/// <summary>
		/// Get the multi-line-of-text columns.
		/// </summary>
		public List<MultipleText> MultipleTexts
		{
			get { return null; }
		}

		/// <summary>
		/// Get the number columns.
		/// </summary>
		public List<Number> Numbers
		{
			get { return null; }
		}

		/// <summary>
		/// Get the currency columns.
		/// </summary>
		public List<Currency> Currencies
		{
			get { return null; }
		}

		/// <summary>
		/// Get the choice columns.
		/// </summary>
		public List<Choice> Choices
		{
			get { return null; }
		}

		/// <summary>
		/// Get the data-and-time columns.
		/// </summary>
		public List<DateAndTime> DatesAndTimes
		{
			get { return null; }
		}

		/// <summary>
		/// Get the hyperlink-or-picture columns.
		/// </summary>
		public List<HyperlinkOrPicture> HyperlinksOrPictures
		{
			get { return null; }
		}

		/// <summary>
		/// Get the person-or-group columns.
		/// </summary>
		public List<PersonOrGroup> PersonsOrGroups
		{
			get { return null; }
		}

		/// <summary>
		/// Get the yes-or-no columns.
		/// </summary>
		public List<YesNo> Booleans
		{
			get { return null; }
		}

		/// <summary>
		/// Get the lookup columns.
		/// </summary>
		public List<Lookup> Lookups
		{
			get { return null; }
		}
		#endregion

		#region Constructors
		/// <summary>
		/// Default constructor. (for factory)
		/// </summary>
		public BaseData()
		{
		}

		/// <summary>
		/// SPItem-based constructor.
		/// </summary>
		/// <param name="spItem"></param>
		public BaseData(Connectors.Item spItem)
		{
			// Must be set before build, since build and all Raw properties read it.
			mSPItem = spItem;
		
			build();
		}
		#endregion
		
		#region Builders
		protected virtual void build()
		{
			if (mSPItem == null)
				return;

			DisplayName = mSPItem.DisplayName;
			Description = mSPItem.Description;
            IsFolder = mSPItem.CanContainSubItems;
		}
		#endregion
		
		#region Synchronization
		/// <summary>
		/// Build the data columns.
		/// </summary>
		/// <returns></returns>
		protected virtual SortedList<BaseColumn,object> buildDataColumns()
		{
			// Sorted by column, so each column may be added only once; a duplicate key throws.
			var columnData = new SortedList<BaseColumn,object>();

			// Prefers the server schema column so its type drives formatting; a plain text column
			// is the fallback.
			if (mSPItem.Schema.ContainsKey(cLocation))
				columnData.Add(mSPItem.Schema[cLocation], Location);
			else
				columnData.Add(new SingleText(cLocation), Location);

			if (mSPItem.Schema.ContainsKey(cDirectory))
				columnData.Add(mSPItem.Schema[cDirectory], Directory);
			else
				columnData.Add(new SingleText(cDirectory), Directory);

			// Only changed name and description are sent, keeping unchanged server values
			// untouched.
			if (DisplayNameModified)
			{
				// Title is the name we use for display...
				if (mSPItem.Schema.ContainsKey(cTitle))
					columnData.Add(mSPItem.Schema[cTitle], DisplayName);
				else
					columnData.Add(new SingleText(cTitle), DisplayName);
			}

			if (DescriptionModified)
			{
				// Body is the description we use for display...
				if (mSPItem.Schema.ContainsKey(cDescription))
					columnData.Add(mSPItem.Schema[cDescription], Description);
				else
					columnData.Add(new SingleText(cDescription), Description);
			}

			return columnData;
		}
		
		/// <summary>
		/// Removal relies on how BaseColumn compares keys, matching by a newly built column named
		/// Title.
		/// </summary>
		protected void removeTitle(SortedList<BaseColumn, object> data)
		{
			// Title is the name we use for display...
			var title = new SingleText(cTitle);
		
			data.Remove(title);
		}
		
		protected void removeDescription(SortedList<BaseColumn, object> data)
		{
			// Body is the description we use for display...
			var description = new MultipleText(cDescription);
		
			data.Remove(description);
		}
		
		/// <summary>
		/// Returns false when the object was built without an item.
		/// </summary>
		public bool Create(string path)
		{
			if (mSPItem == null)
				return false;
		
			var columns = buildDataColumns();
			var success = mSPItem.Create(null, path, columns);

			return success;
		}
		
		/// <summary>
		/// This function will write the BaseData to the server.
		/// 
		/// We only support a limited set of columns at this time.
		/// </summary>
		/// <returns></returns>
		public bool Write()
		{
			if (mSPItem == null)
				return false;

			var columns = buildDataColumns();
			
			// These columns are not mutable.
			columns.Remove(new SingleText(cLocation));
			columns.Remove(new SingleText(cDirectory));

			var success = mSPItem.Write(null, columns);
			
			return success;
		}
		
		/// <summary>
		/// Return an "attribute" of the SP Item.
		/// 
		/// The attributes are strings.
		/// </summary>
		/// <param name="attributeName"></param>
		/// <returns></returns>
		public string GetAttributeValue(string attributeName)
		{
			return mSPItem.GetAttributeValue(attributeName);
		}

		public DateTime GetAttributeValueAsDateTime(string attributeName)
		{
			// A missing attribute gives DateTime.MinValue rather than an exception.
			string sSPDateTime = mSPItem.GetAttributeValue(attributeName);
			if (sSPDateTime == null)
				return DateTime.MinValue;

			return Conversions.ToDateTime(sSPDateTime);
		}

		public double GetAttributeValueAsDouble(string attributeName)
		{
			// A missing attribute gives 0.0.
			string sSPDouble = mSPItem.GetAttributeValue(attributeName);
			if (sSPDouble == null)
				return 0.0;

			return Conversions.ToDouble(sSPDouble);
		}

		/// <summary>
		/// Set an "attribute" of the SP Item.
		/// 
		/// The attributes are strings.
		/// 
		/// This function doesn't write the data. The Write function must be used.
		/// </summary>
		/// <param name="key"></param>
		/// <param name="theValue"></param>
		public void SetAttribute(string key, string theValue)
		{
			if (mSPItem != null)
				mSPItem.SetAttribute(key, theValue);
		}
		
		public void SetAttribute(string key, DateTime theValue)
		{
			if (mSPItem != null)
				mSPItem.SetAttribute(key, theValue);
		}
		
		public void SetAttribute(string key, double theValue)
		{
			if (mSPItem != null)
				mSPItem.SetAttribute(key, theValue);
		}
		#endregion
	}
}
