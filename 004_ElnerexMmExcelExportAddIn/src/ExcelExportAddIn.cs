namespace Elnerex.MmExcelExportAddIn
{
   using System;

   /// <summary>
   /// The Send to Excel add-in: owns its commands and hands them the host application.
   /// </summary>
   internal class ExcelExportAddIn : IDisposable
   {
      /// <summary>
      /// constructor
      /// </summary>
      /// <param name="application">MindManager Application instance</param>
      public ExcelExportAddIn(Elnerex.MindManager.Interop.Application application)
      {
         Application = application;
         _sendToExcelCommand = new InteractiveSendToExcelCommand(this);
      }

      /// <summary>
      /// gets the MindManager Application instance.
      /// </summary>
      public Elnerex.MindManager.Interop.Application Application { get; private set; }

      /// <summary>
      /// IDisposable member.
      /// </summary>
      public void Dispose()
      {
         if (_sendToExcelCommand != null)
         {
            _sendToExcelCommand.Dispose();
            _sendToExcelCommand = null;
         }
         Application = null;
      }

      /// <summary>
      /// "Send to Excel" command.
      /// </summary>
      private InteractiveSendToExcelCommand _sendToExcelCommand;
   }
}
