using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Elnerex.MindManager.Interop;

namespace Elnerex.WebDAVFileExplorer
{
    /// <summary>
    /// Error reporting, release of the host's objects and topic hyperlinks.
    /// </summary>
    static class Utility
    {
        /// <summary>
        /// Shows the error to the user instead of throwing it back to the host.
        /// </summary>
        internal static void HandleError(Exception pException)
        {
            MessageBox.Show(string.Format(Commons.GetResourceString("genericFEerror3"), pException.Message),
                Commons.GetResourceString("fileExplorerCaption"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        /// <summary>
        /// Releases a COM object of the host; anything else is left to the garbage collector.
        /// </summary>
        internal static void Release(object pObject)
        {
            if (pObject != null && Marshal.IsComObject(pObject))
                Marshal.ReleaseComObject(pObject);
        }

        /// <summary>
        /// Replaces the topic's hyperlink with one to the address.
        /// </summary>
        internal static void SetHyperlink(Topic pTopic, string pAddress)
        {
            if (pTopic.HasHyperlink)
                pTopic.Hyperlink.Delete();
            pTopic.CreateHyperlink(pAddress);
        }
    }
}
