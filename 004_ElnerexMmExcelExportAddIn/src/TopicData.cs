namespace Elnerex.MmExcelExportAddIn
{
   using System.Collections.Generic;
   using Elnerex.MindManager.Interop;

   /// <summary>
   /// A topic class for holding necessary ata.  We don't hold the original
   /// Topic object so as to avpid multiple threading issues with Topic object.
   /// </summary>
   internal class TopicData
   {
      /// <summary>
      /// indicates whether task data should be collection.
      /// </summary>
      public static bool IncludeTaskData { get; set; }
      
      /// <summary>
      /// indicates whether topic attributes should be collected.
      /// </summary>
      public static bool IncludeCustomAttributes { get; set; }
      
      /// <summary>
      /// indicates whether central topic attribtues should be collected.
      /// </summary>
      public static bool IncludeCentralTopicCustomAttributes { get; set; }

      /// <summary>
      /// gets task data of the topic.
      /// </summary>
      public TaskData TaskData { get; private set; }

      /// <summary>
      /// get topic attributes.
      /// </summary>
      public List<KeyValuePair<string, string>> CustomAttributes { get; private set; }

      /// <summary>
      /// gets topic text.
      /// </summary>
      public string Text { get; private set; }

      /// <summary>
      /// construcotr.
      /// </summary>
      public TopicData()
      {
      }

      /// <summary>
      /// Gets a TopicData instance from a MindManager Topic object.
      /// </summary>
      /// <param name="topic">MindManager Topic object.</param>
      /// <returns>An TopicData instance</returns>
      public static TopicData GetTopicData(Topic topic)
      {
         TopicData data = new TopicData();
         data.Text = topic.Text;

         // These static flags are set by ExportToExcelCommand.Execute before the tree is built,
         // and they apply to every topic in the run.
         if ( IncludeTaskData )
         {
            Task topicTask = topic.Task;
            // A topic without task values keeps a null TaskData, so readers must allow for null.
            if (topicTask.IsValid && !topicTask.IsEmpty)
            {
               data.TaskData = new TaskData();
               data.TaskData.SetData(topicTask);
            }
         }

         if (ProcessCustomAttributes(topic))
         {
            DataContainer dataContainer = topic.DataContainer;
            // Only a custom-properties container is read. Other container types export no
            // attributes.
            if (dataContainer != null && dataContainer.DataContainerType == MmDataContainerType.mmDataContainerTypeCustomProperties)
            {
               CustomProperties customProperties = dataContainer.CustomProperties;
               if (customProperties != null)
               {
                  CustomPropertyCollection cpc = customProperties.CustomPropertyCollection;
                  if (cpc != null && cpc.Count > 0)
                  {
                     int count = cpc.Count;
                     if (count > 0)
                     {
                        // CustomAttributes stays null when there are no properties. It can be
                        // empty when none of them is basic.
                        data.CustomAttributes = new List<KeyValuePair<string, string>>();
                        foreach (CustomProperty cp in cpc)
                        {
                           // Only basic properties are exported, each with its display value.
                           if (cp.Basic)
                           {
			      data.CustomAttributes.Add(new KeyValuePair<string, string>(cp.CustomPropertyName, cp.DisplayValue));
                           }
                        }
                     }
                  }
               }
            }
         }
         return data;
      }

      /// <summary>
      /// Determines whether to process custom attributes for a topic.
      /// </summary>
      /// <param name="topic">Topic</param>
      /// <returns>true or false</returns>
      private static bool ProcessCustomAttributes(Topic topic)
      {
         // The central topic's properties are skipped unless IncludeCentralTopicCustomAttributes
         // is set.
         return IncludeCustomAttributes && (!topic.IsVisibleCentralTopic || IncludeCentralTopicCustomAttributes);
      }
   }
}
