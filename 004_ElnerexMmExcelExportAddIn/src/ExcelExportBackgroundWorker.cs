namespace Elnerex.MmExcelExportAddIn
{
   using System.Globalization;
   using System.Threading;
   using System.ComponentModel;

   /// <summary>
   /// A Class to execute export work in a background thread. 
   /// </summary>
   internal class ExcelExportBackgroundWorker : BackgroundWorker
   {
      /// <summary>
      /// constructor
      /// </summary>
      /// <param name="command">export command</param>
      public ExcelExportBackgroundWorker(ExportToExcelCommand command)
      {
         _command = command;
         // The command reports progress and checks cancellation through this worker, so the link
         // must exist before the work starts.
         _command.ExcelExportBackgroundWorker = this;
         // Captured on the creating thread, because DoExport runs on a pool thread that would
         // otherwise use its own UI culture for resource lookups.
         _uiCulture = System.Threading.Thread.CurrentThread.CurrentUICulture;

         WorkerReportsProgress = true;
         WorkerSupportsCancellation = true;
         DoWork += new DoWorkEventHandler(DoExport);
      }

      /// <summary>
      /// Do the Excel Export work inside of a background thread.
      /// </summary>
      /// <param name="sender">BackgroundWorker</param>
      /// <param name="e">DoWorkEventArgs</param>
      private void DoExport(object sender, DoWorkEventArgs e)
      {
	 System.Threading.Thread.CurrentThread.CurrentUICulture = _uiCulture;
         // The count sizes the tree built in Execute, so it must come first.
         _command.CountTopics();
         _command.Execute();
         // Execute returns normally when cancelled, so the cancelled state is set here for
         // RunWorkerCompleted.
         if (CancellationPending)
         {
            e.Cancel = true;
         }
      }

      private ExcelExportBackgroundWorker() {}

      /// <summary>
      /// instance of export command.
      /// </summary>
      private readonly ExportToExcelCommand _command;

      /// <summary>
      /// UI Culture. We need to initialize culture setting in the new thread.
      /// </summary>
      private readonly CultureInfo _uiCulture;
   }
}
