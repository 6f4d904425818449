using System;
using System.Diagnostics;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Threading;
using Extensibility;

namespace Elnerex.MmExcelExportAddIn
{
    /// <summary>
    /// The Connect class is the entry point the host loads for the Send to Excel add-in.
    /// </summary>
    [Guid("5A3B7C2E-4D1F-4E8A-9B6C-2F7E1D3A8C54")]
    [ComVisible(true)]
    [CLSCompliant(false)]
    [ProgId("Elnerex.MmExcelExportAddIn.Connect")]
    public class Connect : IDTExtensibility2
    {
        #region Private Members
        private ExcelExportAddIn _addIn;
        #endregion

        #region IDTExtensibility2 Member(s)

        /// <summary>
        /// Implementation of the <see cref="IDTExtensibility2.OnConnection"/>
        /// </summary>
        /// <param name="application"><see cref="Elnerex.MindManager.Interop.Application"/></param>
        /// <param name="connectMode"><see cref="ext_ConnectMode"/></param>
        /// <param name="addInInst">Add-In instance</param>
        /// <param name="custom">Custom array</param>
        public void OnConnection(object application, ext_ConnectMode connectMode, object addInInst, ref Array custom)
        {
            try
            {
                Elnerex.MindManager.Interop.Application mindManagerApp = (Elnerex.MindManager.Interop.Application)application;
                // The UI culture follows the host's language: it picks the resources, the field
                // separator and the code page.
                Thread.CurrentThread.CurrentUICulture = new CultureInfo(mindManagerApp.MindManagerLanguage);

                _addIn = new ExcelExportAddIn(mindManagerApp);
            }
            catch (Exception ex)
            {
                Trace.TraceError(ex.ToString());
            }
        }

        /// <summary>
        /// Implementation of the <see cref="IDTExtensibility2.OnDisconnection"/>
        /// </summary>
        /// <param name="disconnectMode"><see cref="ext_DisconnectMode"/></param>
        /// <param name="custom">Custom array</param>
        public void OnDisconnection(ext_DisconnectMode disconnectMode, ref Array custom)
        {
            try
            {
                // The add-in may never have been created if OnConnection failed.
                if (_addIn != null)
                {
                    _addIn.Dispose();
                    _addIn = null;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceError(ex.ToString());
            }
        }

        public void OnAddInsUpdate(ref Array custom)
        {
        }

        public void OnStartupComplete(ref Array custom)
        {
        }

        public void OnBeginShutdown(ref Array custom)
        {
        }
        #endregion
    }
}
