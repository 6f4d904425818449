/*
 * Static helpers used around an export: they show the settings dialog, ask for a target path
 * through the host's Save As dialog, and pick the field separator and code page from the registry
 * and the UI culture. GetExportSettings and GetFilePath return false when the user cancels, and
 * the caller's settings or path are then left unchanged or empty. No state is kept between calls,
 * and the separator reads the add-in's registry key again on every call.
 */
using System;
using System.IO;
using System.Resources;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Elnerex.MindManager.Interop;

namespace Elnerex.MmExcelExportAddIn
{
    /// <summary>
    /// PRIVATE API
    /// </summary>
    internal static class ExcelExportUtilities
    {
        /// <summary>
        /// Display export settings dialog
        /// </summary>
        /// <returns>true/false</returns>
        public static bool GetExportSettings(ref ExcelExportAddInExportSettings settings, LockableOptions lockedOptions)
        {
            bool returnValue = false;
            // The form is disposed when this block ends, so the chosen settings are read inside
            // it. On Cancel the ref argument keeps the value it came in with.
            using (LayoutTypeSelectionForm layoutTypeSelectionForm = new LayoutTypeSelectionForm())
            {
                // update the settings properties on the dialog based on current values
                layoutTypeSelectionForm.Initialize(settings, lockedOptions);

                // display the dialog
                returnValue = DialogResult.OK == layoutTypeSelectionForm.ShowDialog();

                // get the updated settings
                if (returnValue)
                {
                    settings = layoutTypeSelectionForm.ExportSettings;
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Displays a standard "Save As" file save dialog box.
        /// </summary>
        public static bool GetFilePath(bool exportDocument, Elnerex.MindManager.Interop.Application application, string fileExtension, out string filePath)
        {
            bool returnValue = false;

            filePath = string.Empty;

            Elnerex.MindManager.Interop.FileDialog fd = application.GetFileDialog(MmFileDialogType.mmFileDialogSaveAs);
            fd.Title = exportDocument ? MmExcelExportAddIn.ExportMapDialogTitle : MmExcelExportAddIn.ExportBranchDialogTitle;

            // filter file types
            for (int i = 1; i <= fd.Filters.Count; ++i)
            {
                Elnerex.MindManager.Interop.FileDialogFilter fdFilter = fd.Filters[i];
                if (!fdFilter.Extensions.Contains(fileExtension))
                {
                    // Filters is indexed from 1, and a delete shifts later entries down, so i
                    // steps back to test the same index again. With three filters and the second
                    // removed, the loop next checks index 2, which holds the former third filter.
                    fd.Filters.Delete(i);
                    i--;
                }
            }

            //default location to map directory unless it's a webshare map, then use \personal
            Document doc = application.ActiveDocument;
            string suggestedFilename = doc.Path;
            string webserviceID = doc.MjServiceID;

            // An unsaved map has an empty Path, and a map with a service ID is not in a local
            // folder, so both fall back to the user's Personal folder.
            if (suggestedFilename.Length == 0 || webserviceID.Length > 0)
            {
                suggestedFilename = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);
            }

            // set default file name
            string suggestedTitle = doc.Name;
            if(!exportDocument)
            {
                // For a branch export the primary topic's text becomes the file name once invalid
                // file-name characters are stripped. If nothing is left, the map name is kept.
                string selectionText = doc.Selection.PrimaryTopic.Text.Trim();

                foreach(char invalidChar in System.IO.Path.GetInvalidFileNameChars())
                {
                    selectionText = selectionText.Replace(invalidChar.ToString(),"");
                }

                if(!String.IsNullOrEmpty(selectionText))
                {
                    suggestedTitle = selectionText;
                }
            }

            // ChangeExtension replaces whatever follows the last dot, so "Plan.mmap" becomes
            // "Plan.csv", and a topic text "Q1.Goals" also becomes "Q1.csv".
            suggestedTitle = System.IO.Path.ChangeExtension(suggestedTitle, fileExtension);

            suggestedFilename = System.IO.Path.Combine(suggestedFilename, suggestedTitle);

            // setup the path where the save file dialog will be initialized to
            fd.InitialFileName = suggestedFilename;

            // launch save dialog
            if (fd.Show() != 0)
            {
                // A nonzero Show result means the user confirmed the dialog, and Item then holds
                // the chosen path.
                filePath = fd.Item;
                returnValue = true;
            }
            return returnValue;
        }
        
        /// <summary>
        /// Returns the field seperator
        /// </summary>
        /// <returns>the field separator</returns>
        public static string GetFieldSeparator()
        {
            string threadCultureName = Thread.CurrentThread.CurrentUICulture.Name;
            string separator = ",";
            string registrySeaparator = ReadSeparatorStringFromRegistry();

            // A non-empty FieldSeparator registry value overrides the culture choice. Otherwise
            // the de-DE and fr-FR UI cultures get a semicolon and every other culture gets a
            // comma, e.g. en-US gives ",".
            if (String.IsNullOrEmpty(registrySeaparator))
            {
                if (threadCultureName == "de-DE" || threadCultureName == "fr-FR")
                {
                    separator = ";";
                }
            }
            else
            {
                separator = registrySeaparator;
            }
            return separator;
        }

        private static string ReadSeparatorStringFromRegistry()
        {
            string fieldSeparator = null;
            string key = ExceExportAddInUtilities.GetAddInRegistryKey();
            // Returns null when the add-in's key is missing under HKEY_CURRENT_USER, or when the
            // value is absent or not a string.
            using (RegistryKey subKey = Registry.CurrentUser.OpenSubKey(key))
            {
                if (subKey != null)
                {
                    fieldSeparator = subKey.GetValue("FieldSeparator") as string;
                }
            }
            return fieldSeparator;
        }

        /// <summary>
        /// Returns the code page
        /// </summary>
        /// <returns></returns>
        public static int GetCodePage()
        {
            string threadCultureName = Thread.CurrentThread.CurrentUICulture.Name;
            // Only the exact culture name ja-JP selects 932; any other name, e.g. en-US or a bare
            // "ja", returns 1252.
            if (threadCultureName == "ja-JP")
            {
                return 932;
            }
            else
            {
                return 1252;
            }
        }
    }
}
