namespace Elnerex.MmExcelExportAddIn
{
   using System;
   using System.Collections.Generic;
   using System.IO;
   using System.Resources;
   using Elnerex.MmExcelExportAddIn.Resources;
   using Elnerex.MindManager.Interop;

   /// <summary>
   /// A Class that encapsulates Excel Export command.
   /// </summary>
   internal class ExportToExcelCommand : IDisposable
   {
      /// <summary>
      /// constructor
      /// </summary>
      /// <param name="document">MindManager Document object</param>
      /// <param name="selection">a list of selected topics</param>
      /// <param name="exportSettings">export settings</param>
      /// <param name="filePath">destination file path tro write <paramref name="document"/> data to.</param>
      public ExportToExcelCommand(Document document, List<Topic> selection, ExportSettings exportSettings, string filePath)
      {
	 _selection = selection;
	 _document = document;
	 _exportSettings = exportSettings;
	 _filePath = filePath;
      }

      /// <summary>
      /// Sets ExcelExportBackgroundWokrer instance.
      /// </summary>
      public ExcelExportBackgroundWorker ExcelExportBackgroundWorker
      {
         // Set by the worker's constructor. While it is null, no progress is reported and
         // cancellation is never seen.
         set { _backgroundWorker = value; }
      }

      #region IDisposable members

      /// <summary>
      /// IDisposable member.
      /// </summary>
      public void Dispose()
      {
         // Drops the references to document and topic objects. Nothing else is released.
         _document = null;
         _rootTopic = null;
         if (_selection != null)
         {
            for (int i = 0; i < _selection.Count; i++)
            {
               _selection[i] = null;
            }
         }
      }

      #endregion

      public int CountTopics()
      {
	 Topic rootTopic = null;
         // With a selection the root stays null, and GetChildTopicList returns the selected topics
         // as its children.
         if (_selection == null || _selection.Count == 0)
         {
            rootTopic = _document.VisibleCentralTopic;
         }
         // Starts at 1 for the root itself, for example a central topic with three children gives
         // 4.
         int count = 1;
         CountTopics(rootTopic, ref count);
         _topicCount = count;

         return _topicCount;
      }

      /// <summary>
      /// Implements the export command.
      /// </summary>
      /// <returns>true or false</returns>
      public bool Execute()
      {
         if (_selection == null || _selection.Count == 0)
         {
            _rootTopic = _document.VisibleCentralTopic;
         }
         else
         {
            // A null root makes the selected topics the top level.
            _rootTopic = null;
         }

         try
         {
            // get topic properties we are interested in.
            TaskData.WorkMinutes = _document.Calendar.WorkHours * 60;
            // TopicData.GetTopicData reads these statics during BuildTree, so they must be set
            // first.
            TopicData.IncludeTaskData = _exportSettings.AddTaskInfo;
            TopicData.IncludeCustomAttributes = _exportSettings.AddCustomProperties;
            // Central topic properties are included only for a whole-map export.
            TopicData.IncludeCentralTopicCustomAttributes = TopicData.IncludeCustomAttributes && _rootTopic == null;

            // Sized from _topicCount, which only CountTopics sets.
            Tree<Topic, TopicData> tree = 
               new Tree<Topic, TopicData>(_topicCount, _exportSettings.LayoutType == LayoutType.OutlinedLayout);

            // AppendCustomAttributesData collects custom column names as each topic is read, so
            // column order follows first appearance.
            tree.SetDelegates(GetChildTopicList, TopicData.GetTopicData, AppendCustomAttributesData);
            
            tree.BackgroundWorker = _backgroundWorker;
            // The stage text, '\n', then the file name, matching the dialog's two-line split.
            ReportProgress(0, MmExcelExportAddIn.ProgressDialogTextStage1 + '\n' + System.IO.Path.GetFileName(_filePath));

            if (tree.BuildTree(_rootTopic))
            {
               // A cancelled run returns true without writing a file. The worker then marks the
               // run as cancelled.
               if (_backgroundWorker != null && _backgroundWorker.CancellationPending)
               {
                  return true;
               }
               ReportProgress(100, MmExcelExportAddIn.ProgressDialogTextStage2);

               // Must follow BuildTree, since the custom attribute names are only complete after
               // every topic is read.
               OutputDataCache dataCache = new OutputDataCache(_exportSettings, _taskHeaders, _customAttributeNames, tree.RowCount, tree.ColumnCount);
               if (tree.Traverse(dataCache.FillDataGridCells))
               {
                  if (_backgroundWorker != null && _backgroundWorker.CancellationPending)
                  {
                     return true;
                  }

                  ReportProgress(100, MmExcelExportAddIn.ProgressDialogTextStage3);
                 
                  bool succeeded = dataCache.WriteDataToCsvFile(_filePath, ExcelExportUtilities.GetCodePage(), ExcelExportUtilities.GetFieldSeparator(), MmExcelExportAddIn.NodeLevelColumnHeaderFormat);
               
                  if (succeeded)
                  {
                     ReportProgress(100, MmExcelExportAddIn.ProgressDialogTextSucceded + '\n' + System.IO.Path.GetFileName(_filePath));
                  }
                  else
                  {
                     ReportProgress(100, MmExcelExportAddIn.ProgressDialogTextFailed);
                  }
                  return succeeded;
               }
            }
         }
         catch (SystemException)
         {
            return false;
         }
         return true;
      }

      /// <summary>
      /// Reports progress when the command runs in a background worker.
      /// </summary>
      /// <param name="percentProgress">progress percentage</param>
      /// <param name="message">progress message</param>
      private void ReportProgress(int percentProgress, string message)
      {
         if (_backgroundWorker != null)
         {
            _backgroundWorker.ReportProgress(percentProgress, message);
         }
      }

      private void CountTopics(Topic parentTopic, ref int count)
      {
         List<Topic> childTopicList = GetChildTopicList(parentTopic);
         foreach (Topic childTopic in childTopicList)
         {
            // Each descendant adds one to the count.
            count++;
            CountTopics(childTopic, ref count);
         }
      }

      /// <summary>
      /// Gets a toic list of child topics.
      /// </summary>
      /// <param name="parentTopic">parent topic</param>
      /// <returns>list of child topics</returns>
      private List<Topic> GetChildTopicList(Topic parentTopic)
      {
         List<Topic> childTopicList = new List<Topic>();

         // if we are exporting part of the map, then we need to handle the parent topics specially.
         if (parentTopic == null && _selection != null)
         {
            childTopicList.AddRange(_selection);
            return childTopicList;
         }

         // otherwise, get one level of child topics
         foreach (Topic childTopic in parentTopic[false])
         {
            childTopicList.Add(childTopic);
         }

         // Floating topics become children of the central topic only when the selection is null,
         // not merely empty, and the setting is on.
         if (parentTopic.IsCentralTopic && _selection == null && _exportSettings.IncludeFloatingTopics)
         {
            foreach (Topic floatingChild in parentTopic.Document.get_FloatingTopics(false))
            {
               childTopicList.Add(floatingChild);
            }
         }
         return childTopicList;
      }

      /// <summary>
      /// Build unique attribute name dictionary
      /// </summary>
      /// <param name="topicData">topic data</param>
      private bool AppendCustomAttributesData(TopicData topicData)
      {
	 if (topicData != null)
	 {
	    List<KeyValuePair<string, string>> customAttributes = topicData.CustomAttributes;
	    if (customAttributes != null) 
	    {
	       foreach (KeyValuePair<string, string> customAttribute in customAttributes) 
	       {
		  // Duplicate names, compared case-insensitively, are ignored, so each name gets one
		  // column.
		  _customAttributeNames.Add(customAttribute.Key);
	       }
	    }
	 }
	 // Always true, so building the tree goes on.
	 return true;
      }

      private ExportToExcelCommand() {}

      /// <summary>
      /// Export settings
      /// </summary>
      private ExportSettings _exportSettings;
      
      /// <summary>
      /// file path for csv file.
      /// </summary>
      private readonly string _filePath;
      
      /// <summary>
      /// input MindManager document.
      /// </summary>
      private Document _document;
      
      /// <summary>
      /// input root topic.
      /// </summary>
      private Topic _rootTopic;
      
      /// <summary>
      /// selected topics.
      /// </summary>
      private List<Topic> _selection;
      
      /// <summary>
      /// count of topics.
      /// </summary>
      private int _topicCount;
      
      /// <summary>
      /// background worker instance.
      /// </summary>
      private ExcelExportBackgroundWorker _backgroundWorker;

      /// <summary>
      /// Task sub-column names
      /// </summary>
      private Dictionary<TaskData.TaskProperty, string> _taskHeaders
         = new Dictionary<TaskData.TaskProperty, string>
         {
	    { TaskData.TaskProperty.Priority, MmExcelExportAddIn.PriorityColumnHeader }, 
	    { TaskData.TaskProperty.Progress, MmExcelExportAddIn.ProgressColumnHeader }, 
	    { TaskData.TaskProperty.StartDate, MmExcelExportAddIn.StartColumnHeader }, 
	    { TaskData.TaskProperty.DueDate, MmExcelExportAddIn.DueColumnHeader }, 
	    { TaskData.TaskProperty.Duration, MmExcelExportAddIn.DurationColumnHeader }, 
	    { TaskData.TaskProperty.Resources, MmExcelExportAddIn.ResourcesColumnHeader }, 
	    { TaskData.TaskProperty.Milestone, MmExcelExportAddIn.MilestoneColumnHeader }, 
	    { TaskData.TaskProperty.Effort, MmExcelExportAddIn.EffortColumnHeader }
	 };

      /// <summary>
      /// Unique topic attribute keys
      /// </summary>
      private CustomAttributeNames _customAttributeNames = new CustomAttributeNames();
   }
}
