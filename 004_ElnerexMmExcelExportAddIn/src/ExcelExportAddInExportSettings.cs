namespace Elnerex.MmExcelExportAddIn
{
   using System;
   using Elnerex.MindManager.Interop;

   /// <summary>
   /// An ExportSettings Subclass for Excel Export Addin
   /// </summary>
   internal class ExcelExportAddInExportSettings : ExportSettings
   {
      /// <summary>
      /// constructor
      /// </summary>
      /// <param name="enableTaskInfoExport">flag to indicate whether we should disable task info export.</param>
      /// <param name="includeTaskEffort">include task effort in task info.</param>
      public ExcelExportAddInExportSettings(bool enableTaskInfoExport, bool includeTaskEffort)
      {
         // Effort can only be included when task info is. These values override the base defaults.
         AddTaskInfo = enableTaskInfoExport;
         IncludeTaskEffort = AddTaskInfo ? includeTaskEffort : false;
         EnableTaskInfoExport = enableTaskInfoExport;
      }

      /// <summary>
      /// gets a flag indicates whether the task info export is disabled for this run.
      /// </summary>
      public bool EnableTaskInfoExport { get; private set; }

      /// <summary>
      /// Read settings from Document object XSD map
      /// </summary>
      /// <param name="document">Document</param>
      /// <param name="lockedOptions">Locked UI Options</param>
      public bool ReadFromMap(Document document, LockableOptions lockedOptions) 
      {
	 try 
	 {
	    // All settings share one attribute set keyed by this namespace, so reading and writing
	    // must use the same URI or stored settings are not found.
	    CustomAttributes customAttributes = document[_namespaceUri];
	    string layoutType = customAttributes.GetAttributeValue(_layoutTypeAttributeName);
	    // Only the exact name of a LayoutType member is accepted. A missing or unknown value keeps
	    // the current layout.
	    if (layoutType != null && layoutType.Length !=0 && Enum.IsDefined(typeof(LayoutType), layoutType)) 
	    {
	       this.LayoutType = (LayoutType) Enum.Parse(typeof(LayoutType), layoutType);
	    }

	    // A locked option keeps its current value and ignores the map.
	    if ((lockedOptions & LockableOptions.Header) == 0) 
	    {
	       this.AddHeader = GetBooleanAttributeValue(customAttributes, _addHeaderAttributeName, this.AddHeader);
	    }

	    // When task info export is not enabled, a stored value is ignored and task info is forced
	    // off.
	    if (this.EnableTaskInfoExport) 
	    {
	       if ((lockedOptions & LockableOptions.TaskInfo) == 0) 
	       {
		  this.AddTaskInfo = GetBooleanAttributeValue(customAttributes, _addTaskInfoAttributeName, this.AddTaskInfo);
	       }
	    }
	    else
	    {
	       this.AddTaskInfo = false;
	    }

	    if ((lockedOptions & LockableOptions.FloatingTopics) == 0) 
	    {
	       this.IncludeFloatingTopics = GetBooleanAttributeValue(customAttributes, _includeFloatingTopicsAttributeName, this.IncludeFloatingTopics);
	    }

	    if ((lockedOptions & LockableOptions.CustomProperties) == 0) 
	    {
	       this.AddCustomProperties = GetBooleanAttributeValue(customAttributes, _addCustomPropertiesAttributeName, this.AddCustomProperties);
	    }
	 }
	 catch (SystemException)
	 {
	    return false;
	 }
	 return true;
      }

      /// <summary>
      /// Write settings to MindManager document XSD map.
      /// </summary>
      /// <param name="document">MindManager document</param>
      /// <param name="lockedOptions">Locked export options</param>
      public bool WriteToMap(Document document, LockableOptions lockedOptions)
      {
	 try
	 {
	    CustomAttributes customAttributes = document[_namespaceUri];
	    // Layout type is always written because it cannot be locked.
	    customAttributes.SetAttributeValue(_layoutTypeAttributeName, this.LayoutType.ToString());

	    if ((lockedOptions & LockableOptions.Header) == 0) 
	    {
	       customAttributes.SetAttributeValue(_addHeaderAttributeName, this.AddHeader.ToString());
	    }
	    
	    if ((lockedOptions & LockableOptions.TaskInfo) == 0) 
	    {
	       customAttributes.SetAttributeValue(_addTaskInfoAttributeName, this.AddTaskInfo.ToString());
	    }

	    if ((lockedOptions & LockableOptions.FloatingTopics) == 0) 
	    {
	       customAttributes.SetAttributeValue(_includeFloatingTopicsAttributeName, this.IncludeFloatingTopics.ToString());
	    }
	    
	    if ((lockedOptions & LockableOptions.CustomProperties) == 0) 
	    {
	       customAttributes.SetAttributeValue(_addCustomPropertiesAttributeName, this.AddCustomProperties.ToString());
	    }
	 }
	 catch (SystemException)
	 {
	    return false;
	 }
	 return true;
      }

      /// <summary>
      /// Get boolean setting attribute
      /// </summary>
      /// <param name="attributes">CustomAttributes</param>
      /// <param name="attributeName">attribute name</param>
      /// <param name="defaultValue">default value</param>
      /// <returns>boolean value</returns>
      private static bool GetBooleanAttributeValue(CustomAttributes attributes, string attributeName, bool defaultValue)
      {
	 string attributeValue = attributes.GetAttributeValue(attributeName);
	 // A null or empty value keeps the default. Convert.ToBoolean accepts "True" and "False" in
	 // any case, which is what bool.ToString writes. Other text throws.
	 if (attributeValue != null && attributeValue.Length != 0) 
	 {
	    return Convert.ToBoolean(attributeValue);
	 }
	 return defaultValue;
      }

      /// <summary>
      /// Prevents creating settings without the task info flags.
      /// </summary>
      private ExcelExportAddInExportSettings() {}

      /// <summary>
      /// XML namespace for XSD mapping.
      /// </summary>
      const string _namespaceUri = "http://schemas.elnerex.com/MindManager/Mm9ExcelExport/2003";

      /// <summary>
      /// XML attribute name for layout type setting.
      /// </summary>
      const string _layoutTypeAttributeName = "LayoutType";
      
      /// <summary>
      /// XML attribute name for add column header setting.
      /// </summary>
      const string _addHeaderAttributeName = "AddHeader";
      
      /// <summary>
      /// XML attribute name for add Task Info setting
      /// </summary>
      const string _addTaskInfoAttributeName = "AddTaskInfo";
      
      /// <summary>
      /// XML attribute name for custom topic attributes
      /// </summary>
      const string _addCustomPropertiesAttributeName = "AddCustomProperties";
      
      /// <summary>
      /// XML attribute name for floating topics setting.
      /// </summary>
      const string _includeFloatingTopicsAttributeName = "IncludeFloatingTopics";
   }
}
