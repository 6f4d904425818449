/*
 * Connects a NestedActivityReporter to a reporter form by forwarding the reporter's added, updated
 * and removed message events to the form's tree-view methods. The constructor wires the three
 * handlers, each handler calls the matching public method, and that method passes its arguments to
 * the form through Invoke. The form can be set or swapped later through ReporterUI, and the wired
 * events then reach the new form.
 */
namespace TelmeTro
{
    public class NestedReporterUIController
    {
        // attributes
        UI_Components.frmAddInReporter _frmReporter;
        NestedActivityReporter _nestedReporter;

        // constructor
        public NestedReporterUIController(
            NestedActivityReporter nestedReporter,
            UI_Components.frmAddInReporter frmReporter)
        {
            _frmReporter = frmReporter;
            _nestedReporter = nestedReporter;

            // set up events
            _nestedReporter.MessageAdded += nestedActivityReporter_MessageAdded;
            _nestedReporter.MessageRemoved += nestedActivityReporter_MessageRemoved;
            _nestedReporter.MessageUpdated += nestedActivityReporter_MessageUpdated;
        }

        #region public functions

        public void AddMessageToTreeView(
            string parentKey, string key, string message, ReporterMessageType messageType, System.DateTime timeStamp)
        {
            // While no form is set, the message is dropped rather than queued, so a form attached
            // later shows only messages raised after it.
            if (_frmReporter != null)
            {
                // Invoke runs AddMessage on the form's thread and blocks the reporting thread
                // until the tree view has been updated.
                _frmReporter.Invoke(_frmReporter.AddMessage,
                    parentKey, 
                    key, 
                    message, 
                    messageType, 
                    timeStamp);
            }
        }

        public void UpdateMessageInTreeView(
            string parentKey, 
            string key, 
            string message,
            ReporterMessageType messageType, 
            System.DateTime start,
            System.DateTime end,
            System.TimeSpan duration, bool append)
        {
            if (_frmReporter != null)
            {
                // Start, end, duration and the append flag pass through unchanged, so the form
                // decides how an update is shown.
                _frmReporter.Invoke(_frmReporter.UpdateMessage,
                                    parentKey,
                                    key,
                                    message,
                                    messageType,
                                    start,
                                    end,
                                    duration,
                                    append);
            }
        }

        public void RemoveMessageFromTreeView(string key)
        {
            if (_frmReporter != null)
            {
                _frmReporter.Invoke(_frmReporter.RemoveMessage, key);
            }
        }
        #endregion

        #region properties
        /// <summary>
        /// Setting this to null silences the tree view without unhooking the reporter events,
        /// because every forwarding method checks for null first.
        /// </summary>
        public UI_Components.frmAddInReporter ReporterUI
        {
            get { return _frmReporter; }
            set { _frmReporter = value; }
        }
        #endregion

        #region event handlers
        private void nestedActivityReporter_MessageAdded(
            string parentKey, string key, string message, ReporterMessageType messageType, System.DateTime timeStamp, bool startTimed)
        {
            // The startTimed flag from the event is not passed on, so the form gets no sign that
            // timing began.
            AddMessageToTreeView(parentKey, key, message, messageType, timeStamp);
        }

        private void nestedActivityReporter_MessageUpdated(
            string parentKey, 
            string key, 
            string message,
            ReporterMessageType messageType, 
            System.DateTime start, 
            System.DateTime end, 
            System.TimeSpan duration,
            bool append)
        {
            UpdateMessageInTreeView(parentKey, key, message, messageType, start, end, duration, append);
        }

        private void nestedActivityReporter_MessageRemoved(string key)
        {
            RemoveMessageFromTreeView(key);
        }
        #endregion

        #region private functions

        private string createNodeKey(string parentKey, string childKey)
        {
            var result = childKey;
            // A blank parent is rooted under "TOP", so a parent of "" and a child of "A" give
            // AppendKey("TOP", "A"), while a parent of "P" gives AppendKey("P", "A").
            if (Utils.IsBlank(parentKey))
            {
                result = NestedActivityReporter.AppendKey("TOP", childKey);
            }
            else
            {
                result = NestedActivityReporter.AppendKey(parentKey, childKey);
            }
            return result;
        }
        #endregion
    }
}
