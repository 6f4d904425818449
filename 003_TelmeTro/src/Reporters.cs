/*
 * Sets up the add-in's activity reporting as a background-worker task. The constructor decides
 * from settings whether the work runs in the background. doWork then creates the nested reporter
 * on the shared MMAppContext instance and, depending on settings, attaches an XML file reporter, a
 * standard-log reporter and a task-pane window to it. CleanUp later releases the task pane and
 * disposes the worker.
 */
using System;
using TelmeTro.Utilities;
using TelmeTro.Commands;
using Elnerex.MindManager.Interop;
using TelmeTro.Properties;
using TelmeTro.UI_Components;

namespace TelmeTro
{
    public class Reporters : SPAIBackGroundWorker
    {
        frmAddInReporter _addInReporterUI;
        NestedReporterUIController _reporterUIController;
        TaskPane _taskPane;

		/// <constructor />
		public Reporters()
		{
			_logOperationDescription = "Initializing activity reporters.";
			// The work runs in the background only when the activity window setting is off; when
			// it is on, doWork also builds the form and task pane.
			_runInBackground = !Settings.Default.ShowSyncActivityWindow;
		}
		
		#region Overrides
		protected override void doWork()
		{
			initializeActivityReporters();
		}
		#endregion

		#region Internals
        void initializeActivityReporters()
        {
            Logging.Log("Initializing Activity Reporter.");

            // This must be created first, because the XML reporter, the log reporter and the UI
            // controller below all take it as their source.
            MMAppContext.Instance.AddInReporter = new NestedActivityReporter();

            if (Settings.Default.LogActivityToXmlFile)
            {
                MMAppContext.Instance.XmlReporter = new
                    XmlActivityReporter(MMAppContext.Instance.AddInReporter, MMUtils.GetXmlActivityFilePath());
				MMAppContext.Instance.XmlReporter.SaveOnEveryUpdate = Settings.Default.SaveXmlFileOnEveryUpdate;
            }

            if (Settings.Default.LogActivityToStandardLog)
            {
                MMAppContext.Instance.GALVOMEXLogReporter = new NestedLogReporter(MMAppContext.Instance.AddInReporter);
            }

            if (Settings.Default.ShowSyncActivityWindow)
            {
                addDebugWindow();
            }
        }

        void addDebugWindow()
        {
            _addInReporterUI = new frmAddInReporter();

            _reporterUIController = new NestedReporterUIController(MMAppContext.Instance.AddInReporter, 
                _addInReporterUI);

            // The pane is attached to the form by its window handle, truncated to a 32-bit int.
            _taskPane  = MMAppContext.Instance.MMApp.TaskPanes.Add(_addInReporterUI.Handle.ToInt32(), "", 
                "SharePoint Progress", "SharePoint");
            _taskPane.Visible = true;
        }
        #endregion
        #region External API
        public void CleanUp()
        {
            try
            {
                if (_taskPane != null)
                {
                    // The pane is released as a COM object, then all three fields are cleared
                    // whether or not a pane existed; any exception, including one from Dispose, is
                    // logged and not rethrown.
                    ComUtilities.Release(_taskPane);
                }
                _taskPane = null;
                _addInReporterUI = null;
                _reporterUIController = null;

                Dispose();
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error cleaning up activity reporters.");
            }
        }
        #endregion
    }
}
