namespace Elnerex.MmExcelExportAddIn
{
   using System;
   using System.Collections.Generic;
   using System.IO;
   using System.Text;

   /// <summary>
   /// Holds the laid out topics as a grid of cells and writes it as a CSV file.
   /// </summary>
   internal class OutputDataCache
   {
      /// <summary>
      /// constructor
      /// </summary>
      /// <param name="settings">export settings</param>
      /// <param name="taskHeaders">task column headers</param>
      /// <param name="customAttributeNames">custom property column names</param>
      /// <param name="rowCount">number of rows</param>
      /// <param name="columnCount">number of level columns</param>
      public OutputDataCache(ExportSettings settings, Dictionary<TaskData.TaskProperty, string> taskHeaders, CustomAttributeNames customAttributeNames, int rowCount, int columnCount)
      {
         _settings = settings;
         _taskHeaders = taskHeaders;
         _customAttributeNames = customAttributeNames;
         _cells = new string[rowCount, columnCount];
         _rowData = new TopicData[rowCount];
      }

      /// <summary>
      /// Puts a topic's text in its column: on every row it spans in the pivot layout, else on its
      /// first row. The task and custom property columns of a row take the data of the last topic
      /// put on it, which is the deepest.
      /// </summary>
      /// <returns>always true, so the traversal goes on</returns>
      public bool FillDataGridCells(TopicData data, int row, int column, int rowCount)
      {
         int endRow = _settings.LayoutType == LayoutType.PivotLayout ? row + rowCount : row + 1;
         for (int r = row; r < endRow; r++)
         {
            _cells[r, column] = data.Text;
         }
         _rowData[row] = data;
         return true;
      }

      /// <summary>
      /// Writes the grid, with the header row if set, as a CSV file.
      /// </summary>
      /// <param name="filePath">file to write</param>
      /// <param name="codePage">code page of the file</param>
      /// <param name="separator">field separator</param>
      /// <param name="levelHeaderFormat">format of a level column's header, {0} being the level from 1</param>
      /// <returns>true if the file was written</returns>
      public bool WriteDataToCsvFile(string filePath, int codePage, string separator, string levelHeaderFormat)
      {
         List<TaskData.TaskProperty> taskColumns = new List<TaskData.TaskProperty>();
         if (_settings.AddTaskInfo)
         {
            foreach (TaskData.TaskProperty property in Enum.GetValues(typeof(TaskData.TaskProperty)))
            {
               if (property != TaskData.TaskProperty.Effort || _settings.IncludeTaskEffort)
               {
                  taskColumns.Add(property);
               }
            }
         }
         string[] customNames = _settings.AddCustomProperties ? _customAttributeNames.GetNamesSortedByIndex() : new string[0];

         try
         {
            using (StreamWriter writer = new StreamWriter(filePath, false, Encoding.GetEncoding(codePage)))
            {
               writer.NewLine = "\r\n";
               List<string> fields = new List<string>();
               if (_settings.AddHeader)
               {
                  for (int column = 0; column < _cells.GetLength(1); column++)
                  {
                     fields.Add(string.Format(levelHeaderFormat, column + 1));
                  }
                  foreach (TaskData.TaskProperty property in taskColumns)
                  {
                     fields.Add(_taskHeaders[property]);
                  }
                  fields.AddRange(customNames);
                  WriteLine(writer, fields, separator);
               }

               for (int row = 0; row < _cells.GetLength(0); row++)
               {
                  fields.Clear();
                  for (int column = 0; column < _cells.GetLength(1); column++)
                  {
                     fields.Add(_cells[row, column]);
                  }
                  TopicData data = _rowData[row];
                  foreach (TaskData.TaskProperty property in taskColumns)
                  {
                     fields.Add(data.TaskData == null ? string.Empty : data.TaskData.GetTaskPropertyString(property));
                  }
                  string[] customValues = new string[customNames.Length];
                  if (customValues.Length > 0 && data.CustomAttributes != null)
                  {
                     foreach (KeyValuePair<string, string> customAttribute in data.CustomAttributes)
                     {
                        customValues[_customAttributeNames.IndexOfName(customAttribute.Key)] = customAttribute.Value;
                     }
                  }
                  fields.AddRange(customValues);
                  WriteLine(writer, fields, separator);
               }
            }
         }
         catch (IOException)
         {
            return false;
         }
         catch (UnauthorizedAccessException)
         {
            return false;
         }
         return true;
      }

      /// <summary>
      /// Writes one line; a field holding the separator, a quote or a line break is quoted.
      /// </summary>
      private static void WriteLine(TextWriter writer, List<string> fields, string separator)
      {
         for (int i = 0; i < fields.Count; i++)
         {
            string field = fields[i] ?? string.Empty;
            if (field.Contains(separator) || field.IndexOfAny(_quotedChars) >= 0)
            {
               field = "\"" + field.Replace("\"", "\"\"") + "\"";
            }
            if (i > 0)
            {
               writer.Write(separator);
            }
            writer.Write(field);
         }
         writer.WriteLine();
      }

      private static readonly char[] _quotedChars = { '"', '\r', '\n' };

      private readonly ExportSettings _settings;
      private readonly Dictionary<TaskData.TaskProperty, string> _taskHeaders;
      private readonly CustomAttributeNames _customAttributeNames;

      /// <summary>
      /// topic texts by row and level column.
      /// </summary>
      private readonly string[,] _cells;

      /// <summary>
      /// the topic whose task and custom property data each row holds.
      /// </summary>
      private readonly TopicData[] _rowData;
   }
}
