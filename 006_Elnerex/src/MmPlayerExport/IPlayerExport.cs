/*
 * Declares an export contract that takes a document and a target filename and returns a bool, plus
 * an internal mail format enum.
 */
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Elnerex.MindManager.Interop;
using Elnerex.MmPlayerExport.Utilities;

namespace Elnerex.MmPlayerExport {
    /// <summary>
    /// ComVisible(true) exposes this interface to COM callers even when the assembly default hides
    /// types.
    /// </summary>
    [
        ComVisible( true )]
    public interface IPlayerExport {
        bool Export( Document document, string filename );
    }

    internal enum MailType {
        HTML = 0,
        PlainText = 1,
    }
}
