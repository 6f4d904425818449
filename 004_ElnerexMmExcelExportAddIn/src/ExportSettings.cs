namespace Elnerex.MmExcelExportAddIn
{
   /// <summary>
   /// A Class that holds Export settings.
   /// </summary>
   internal class ExportSettings
   {
      /// <summary>
      /// constructor
      /// </summary>
      public ExportSettings()
      {
         // These defaults stand wherever the map holds no stored value or the option is locked.
         AddHeader = true;
         AddTaskInfo = true;
         AddCustomProperties = false;
         IncludeTaskEffort = true;
	 // Pivot is the default layout. OutlinedLayout is the value that switches the tree to the
	 // outline form.
	 this.LayoutType = LayoutType.PivotLayout;

         AddTaskInfo = true;
         IncludeTaskEffort = true;
         IncludeFloatingTopics = true;
      }

      /// <summary>
      /// gets or sets a flag whether to include column headers.
      /// </summary>
      public bool AddHeader { get; set; }
      
      /// <summary>
      /// gets or sets a flag whether to include task info.
      /// </summary>
      public bool AddTaskInfo { get; set; }
      
      /// <summary>
      /// gets or sets a flag whether to include custom properties
      /// </summary>
      public bool AddCustomProperties { get; set; }

      /// <summary>
      /// gets or sets a flag whether to include task effort
      /// </summary>
      public bool IncludeTaskEffort { get; set; }
      
      /// <summary>
      /// gets or sets a flag whether to include floating topics.
      /// </summary>
      public bool IncludeFloatingTopics { get; set; }

      /// <summary>
      /// gets or sets outline layout type.
      /// </summary>
      public LayoutType LayoutType { get; set; }
   }
}
