/*
 * Connects the add-in to the host when it is loaded and takes it apart when it is unloaded.
 * OnConnection stores the host application in the shared MMAppContext and sets up logging, event
 * handlers and the embedded browser before any worker starts. It then starts the workers and
 * business topics, and starts the periodic refresh last. The add-in stays disabled until the
 * activator's Finished handler copies its result. OnDisconnection stops the periodic timer first
 * and then disconnects and disposes in roughly reverse order. Its finally block clears the shared
 * context and shuts logging down even when a step throws, and the three remaining host callbacks
 * do nothing.
 */
using System;
using System.Runtime.InteropServices;
using Extensibility;
using Elnerex.MindManager.Interop;
using TelmeTro.Commands;
using TelmeTro.MMHelpers;
using TelmeTro.Utilities;

namespace TelmeTro
{
    /// <summary>
    /// The class the host loads. It starts the add-in's pieces: the licence check, the activity
    /// reporters, the ribbon commands, the option pane and the published links, each a background
    /// worker; the three business-topic types and the control strip; and undoes it all on
    /// disconnection. Only the licence check's result enables the add-in.
    /// </summary>
    [Guid("7897F8F1-DDAC-489E-A387-3BC5510CB87B")]
    [ComVisible(true)]
    [ProgId(Connect.ProgId)]
    public class Connect : IDTExtensibility2
    {
        /// <summary>
        /// The ProgId attribute on the class takes its value from this constant, so the registered
        /// name and the constant always match.
        /// </summary>
        public const string ProgId = "Elnerex.TelmeTro.2";

        private Application _app;
        private BackGroundActivator _activator;
        private Reporters _reporters;
        private MMUICommands _uiCommands;
        private MMOptionPaneCreator _optionPaneCreator;
        private SPHiveWorker _hiveWorker;
        private SPConnectorBusinessTopic _connectorTopic;
        private SPLinkedBusinessTopic _linkedTopic;
        private SPAIControlStrips _controlStrips;

        public void OnConnection(object application, ext_ConnectMode connectMode, object addInInst, ref Array custom)
        {
            try
            {
                _app = (Application)application;
                MMAppContext.Instance.MMApp = _app;
                Logging.Initialize();
                MMAppContext.Instance.EventHandlers = new MMEventHandlers(_app);
                MMAppContext.Instance.EmbeddedBrowser = new MMEmbeddedBrowser();
                MMAppContext.Instance.EmbeddedBrowser.Initialize(_app);

                _activator = new BackGroundActivator();
                // AddInEnabled is only set here, once the activator finishes; until then
                // RefreshMap, RefreshMapPart and RefreshTopic return early if it is still false.
                _activator.Finished += delegate { MMAppContext.Instance.AddInEnabled = _activator.IsEnabled; };
                _activator.StartWork();

                _reporters = new Reporters();
                _reporters.StartWork();

                // The ribbon and the option pane are host and window objects: made on the host's thread.
                _uiCommands = new MMUICommands();
                _uiCommands.DoWorkInBackground = false;
                _uiCommands.StartWork();
                _optionPaneCreator = new MMOptionPaneCreator();
                _optionPaneCreator.DoWorkInBackground = false;
                _optionPaneCreator.StartWork();
                _optionPaneCreator.OptionPaneControl.AddToHost(_app);

                _hiveWorker = new SPHiveWorker();
                _hiveWorker.StartWork();

                _connectorTopic = new SPConnectorBusinessTopic(_app);
                MMAppContext.Instance.DashboardBusinessTopic = new SPDashboardBusinessTopic();
                MMAppContext.Instance.DashboardBusinessTopic.Connect(_app);
                _linkedTopic = new SPLinkedBusinessTopic(_app);
                _controlStrips = new SPAIControlStrips();
                _controlStrips.Connect(_app);
                SyncManager.Instance.InitializePeriodicRefresh();
            }
            catch (Exception ex)
            {
                // An exception skips all remaining setup steps; objects made before it are kept
                // and released by OnDisconnection, whose null checks skip the fields never
                // assigned.
                ErrorHandling.HandleException(ex, Utils.StringFormat(Res.ErrMsg_Initialization, Utils.GetAppName(), ex.Message), true);
            }
        }

        public void OnDisconnection(ext_DisconnectMode disconnectMode, ref Array custom)
        {
            try
            {
                // Stopped first, so no timer tick can start a refresh of the active map while the
                // topics and the shared context are being taken apart.
                SyncManager.Instance.DisablePeriodicRefresh();
                if (_controlStrips != null) _controlStrips.Disconnect(_app);
                if (_linkedTopic != null) _linkedTopic.Disconnect(_app);
                if (MMAppContext.Instance.DashboardBusinessTopic != null) MMAppContext.Instance.DashboardBusinessTopic.Disconnect(_app);
                if (_connectorTopic != null) _connectorTopic.Disconnect(_app);
                if (_uiCommands != null) _uiCommands.CleanUp();
                if (_optionPaneCreator != null && _optionPaneCreator.OptionPaneControl != null) _optionPaneCreator.OptionPaneControl.RemoveFromHost();
                if (_reporters != null) _reporters.CleanUp();
                // _reporters is not in this array because it was released through CleanUp above; a
                // null entry, left by a failed OnConnection, is skipped.
                foreach (SPAIBackGroundWorker worker in new SPAIBackGroundWorker[] { _activator, _uiCommands, _optionPaneCreator, _hiveWorker })
                {
                    if (worker != null) worker.Dispose();
                }
                if (MMAppContext.Instance.EmbeddedBrowser != null) MMAppContext.Instance.EmbeddedBrowser.Dispose();
                if (MMAppContext.Instance.EventHandlers != null) MMAppContext.Instance.EventHandlers.Dispose();
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error disconnecting the add-in.");
            }
            finally
            {
                // Cleared in finally so the shared context no longer points at the host or at
                // disposed objects, even when a disconnect step threw; with AddInEnabled false the
                // SyncManager refresh methods return at once.
                MMAppContext.Instance.EventHandlers = null;
                MMAppContext.Instance.EmbeddedBrowser = null;
                MMAppContext.Instance.DashboardBusinessTopic = null;
                MMAppContext.Instance.AddInEnabled = false;
                MMAppContext.Instance.MMApp = null;
                _app = null;
                Logging.Shutdown();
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
    }
}
