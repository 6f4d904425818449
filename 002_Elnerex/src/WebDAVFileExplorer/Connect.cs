using System;
using System.CodeDom.Compiler;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Threading;
using Extensibility;
using Elnerex.MindManager.Interop;

namespace Elnerex.WebDAVFileExplorer
{
	/// <summary>
	/// The Connect class is the default entry point for 
	/// FileExplorer7 SDK project
	/// </summary> 
	[Guid("3DA9262E-BB7F-4F1E-B2E9-C7EB7E192F4A")]
	[ComVisible(true)]
	[CLSCompliant(false)]
	[ProgId("Elnerex.WebDav.FileExplorer.6")]
	public class Connect : IDTExtensibility2
	{
		#region Private Members
		FileExplorerComponent m_component;
		#endregion
		#region Constructor
		/// <summary>
		/// Creates a new instance of the Connect class.
		/// </summary> 
		public Connect()
		{

		}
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
				// Gets the Application object
				Elnerex.MindManager.Interop.Application MindManagerApp = (Elnerex.MindManager.Interop.Application)application;
				// Setting the UI culture from the host's language before the component is built
				// lets resource lookups return the matching localized text.
				Thread.CurrentThread.CurrentUICulture = new CultureInfo(MindManagerApp.MindManagerLanguage);

				// Create an instance of our plug-in component
				m_component = new FileExplorerComponent(MindManagerApp);
			}
			//Could not get the mindmanager application object
			catch (Exception ex)
			{
				// Errors are reported instead of thrown back to the host. On failure m_component
				// stays null, which OnDisconnection allows for.
				Utility.HandleError(ex);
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
				// The component may never have been created if OnConnection failed.
				if (m_component != null)
				{
					m_component.Dispose();
				}
			}
			//Could not dispose the editor component
			catch (Exception ex)
			{
				Utility.HandleError(ex);
			}
		}

		/// <summary>
		/// Implementation of the <see cref="IDTExtensibility2.OnAddInsUpdate"/>
		/// </summary>
		/// <param name="custom">Custom array</param>
		public void OnAddInsUpdate(ref Array custom)
		{
		}

		/// <summary>
		/// Implementation of the <see cref="IDTExtensibility2.OnStartupComplete"/>
		/// </summary>
		/// <param name="custom">Custom array</param>
		public void OnStartupComplete(ref Array custom)
		{
		}

		/// <summary>
		/// Implementation of the <see cref="IDTExtensibility2.OnBeginShutdown"/>
		/// </summary>
		/// <param name="custom">Custom array</param>
		public void OnBeginShutdown(ref Array custom)
		{
		}
		#endregion
	}
}
