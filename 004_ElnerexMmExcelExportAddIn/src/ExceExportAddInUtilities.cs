namespace Elnerex.MmExcelExportAddIn
{
   /// <summary>
   /// Add-in wide helpers.
   /// </summary>
   internal static class ExceExportAddInUtilities
   {
      /// <summary>
      /// Gets the add-in's key under HKEY_CURRENT_USER.
      /// </summary>
      /// <returns>registry key path</returns>
      public static string GetAddInRegistryKey()
      {
         return @"Software\Elnerex\MmExcelExportAddIn";
      }
   }
}
