namespace Elnerex.MmExcelExportAddIn
{
   using System.Collections.Generic;
   using System.Diagnostics;
   using System.IO;
   using System.Windows.Forms;
   using Elnerex.MindManager.Interop;

   /// <summary>
   /// A Base class for interactive commands
   /// </summary>
   internal abstract class InteractiveCommandBase
   {
      /// <summary>
      /// constructor
      /// </summary>
      /// <param name="addIn">Excel Export Addin</param>
      public InteractiveCommandBase(ExcelExportAddIn addIn)
      {
	 _addIn = addIn;
	 _application = addIn.Application;
	 // Task info export is offered only in the Professional edition.
	 _enableTaskInfoExport = (_application.Edition == MmEdition.mmEdition14Professional);
      }

      /// <summary>
      /// Check if a command is enabled or not.
      /// </summary>
      /// <returns>true if the interactive command can be executed.</returns>
      protected bool IsCommandEnabled()
      {
	 if ( _application.GetProductExpired() )
	 {
	    return false;
	 }

	 Document document = _application.ActiveDocument;
	 // Disabled while there is no active document, while it is not browsable, or while it is still
	 // loading.
	 return document != null && document.IsBrowsable && !document.ExternalDocument.IsLoading;
      }

      /// <summary>
      /// Execute Export work
      /// </summary>
      /// <param name="document">MindManager Document</param>
      /// <param name="selectedTopics">selected topics</param>
      /// <param name="lockedOptions">locked export options</param>
      /// <param name="filePath">destination file for export</param>
      /// <param name="useBackroundThread">flag indicating whether the export is in a thread.</param>
      /// <param name="enableTaskInfoExport">flag indicating whether export task info.</param>
      /// <param name="isOpenUiEnabled">flag indicating whether open file is enabled.</param>
      /// <returns>true if the export succeeded.</returns>
      protected bool Execute(Document document, List<Topic> selectedTopics, LockableOptions lockedOptions, string filePath, bool useBackroundThread, bool enableTaskInfoExport, bool isOpenUiEnabled)
      {
	 bool succeeded = false;
	 if (document == null) 
	 {
	    return false;
	 }

	 // Effort follows the application's ShowEffort option, and only when task info export is
	 // enabled.
	 bool includeTaskEffort = enableTaskInfoExport ? _application.Options.ShowEffort : false;
	 ExcelExportAddInExportSettings exportSettings = new ExcelExportAddInExportSettings(enableTaskInfoExport, includeTaskEffort);
	 // Stored map settings seed the options. If reading fails, whatever was already set is kept.
	 exportSettings.ReadFromMap(document, lockedOptions);
	 // When this returns false, nothing is exported and false is returned.
	 if (ExcelExportUtilities.GetExportSettings(ref exportSettings, lockedOptions)) 
	 { 
	    using (ExportToExcelCommand command = new ExportToExcelCommand(document, selectedTopics, exportSettings, filePath))
	    {
	       if (useBackroundThread)
	       {
		  using (ExcelExportBackgroundWorker bw = new ExcelExportBackgroundWorker(command))
		  {
		     using (ProgressDialog dlg = new ProgressDialog())
		     {
			dlg.IsOpenUiEnabled = isOpenUiEnabled;
			dlg.Initialize(bw);

			// Close, Open and Open Folder all carry DialogResult.OK, so any of them counts as
			// success. Cancel or closing the window does not.
			succeeded = dlg.ShowDialog() == DialogResult.OK;
			ProgressDialog.UserSelectedOption userSelection = dlg.UserSelection;
			if (userSelection == ProgressDialog.UserSelectedOption.OpenDocument)
			{
			   // Starting a file path opens it in the application associated with its extension.
			   ProcessStartInfo startInfo = new ProcessStartInfo(filePath);
			   Process.Start(startInfo);
			}
			else if (userSelection == ProgressDialog.UserSelectedOption.OpenFolder)
			{
			   string folder = Path.GetDirectoryName(filePath);
			   ProcessStartInfo startInfo = new ProcessStartInfo(folder);
			   Process.Start(startInfo);
			}
		     }
		  }
	       }
	       else
	       {
		  succeeded = command.Execute();
	       }
	      
	       if (succeeded)
	       {
		  // Settings are saved to the map only after success, so a cancelled or failed run leaves
		  // the stored settings unchanged.
		  exportSettings.WriteToMap(document, lockedOptions);
	       }
	    }
	 }
	 return succeeded;
      }

      protected InteractiveCommandBase() {}

      /// <summary>
      /// MindManager Application instance.
      /// </summary>
      protected Elnerex.MindManager.Interop.Application _application;

      /// <summary>
      /// Excel Export AddIn.
      /// </summary>
      protected ExcelExportAddIn _addIn;

      /// <summary>
      /// flag indicating whether to enable task info export.
      /// </summary>
      protected readonly bool _enableTaskInfoExport;
   }
}
