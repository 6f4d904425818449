namespace TelmeTro.Utilities
{
    /// <summary>
    /// MMOptionPaneCreator in a simple background worker that simply adds the option pane control.
    /// </summary>
    public class MMOptionPaneCreator : SPAIBackGroundWorker 
    {
        /// <summary>
        /// Null until doWork has run, so read OptionPaneControl only after the worker finishes.
        /// </summary>
        TelmeTro.UI_Components.frmOptionPane _optionPaneControl;

        public MMOptionPaneCreator()
        {
            _logOperationDescription = "Creating option panel control";
        }

        public TelmeTro.UI_Components.frmOptionPane OptionPaneControl
        {
            get { return _optionPaneControl; }
        }

        protected override void doWork()
        {
            Logging.Log("Adding Option Pane.");
            _optionPaneControl = new TelmeTro.UI_Components.frmOptionPane();
        }
    }
}
