using System;
using System.ComponentModel;

using DraraVan;
using DraraVan.Connectors;

namespace TelmeTro.Utilities {
    /// <summary>
    /// Base class from which all background workers in the Connector derive.  Implements using a backgroundWorker within a non-backgroud worker class.
    /// This object allows for the body of the class code to run in either the main execution thread or in a separate background worker thread
    /// based on the value of the RunInBackground flag.
    /// 
    /// Derived classes are expected to define 
    ///     DoWork and
    ///     Finished methods.
    /// </summary>
    public class SPAIBackGroundWorker : IDisposable {

        #region constructors

        public SPAIBackGroundWorker() {
            // The worker is always null here, since this is the only place it is created. It
            // supports cancellation, but doWork must check for it itself.
            if (_bgWorker == null) {
                _bgWorker = new BackgroundWorker();
                _bgWorker.WorkerSupportsCancellation = true;
                _bgWorker.DoWork += new DoWorkEventHandler(__bgWorker_DoWork);
                _bgWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(__bgWorker_RunWorkerCompleted);
            }

            _errorMessage = Res.ErrMsg_Initialization;
        }

        #endregion

        #region Handle Work Finished

        /// <summary>
        /// A delegate definition used in the Finished event.  Indicates a finished event wants
        /// A data item and a bool value which specifies if the work has been cancelled or not.
        /// </summary>
        /// <param name="successful">True if the worker succeeded, false otherwise</param>
        public delegate void workerFinishedHandler(object sender, bool successful);

        /// <summary>
        /// The event which is fired once the backgroundworker finishes. The finished method calls this
        /// and the successful flag is provided as an argument.
        /// </summary>
        public event workerFinishedHandler Finished;

        /// <summary>
        /// BackGroundWorker instance used by the SPAIBackGroundWorker for operations
        /// in the SPAI which block.  Defers the blocking activity to a separate thread id so the
        /// user interface is not "Stuck".
        /// </summary>
        private BackgroundWorker _bgWorker;

        /// <summary>
        /// Flag indicating if a given backgroung worker task has succeeded or failed.
        /// </summary>
        protected bool _successful = true;

        /// <summary>
        /// Error details will be those supplied by the system or nullNo error occurred.
        /// </summary>
        protected string _errorDetails = "";

        /// <summary>
        /// Message to output in the log file if an error occurs.
        /// </summary>
        protected string _logOperationDescription = "";
        
        /// <summary>
        /// Standardized error message issued if an exception is thrown in the derived class.
        /// </summary>
        protected string _errorMessage = "";

        /// <summary>
        /// Flag which controls the running of the background worker.  If set to false, the background
        /// BackGroundWorker thread will not be used and won't run in a seperate thread
        /// from the application.
        /// </summary>
        protected bool _runInBackground = true;

        /// <summary>
        /// Flag which controlls if the error message occurs when an exception
        /// is trapped or if the exception is handled silently.  This is so
        /// the calling class can deal with the error.
        /// </summary>
        protected bool _showErrorMessage = true;

        #endregion

        #region Backgound Worker

        public bool DoWorkInBackground
        {
            get { return _runInBackground; }
            set { _runInBackground = value; }
        }

        /// <summary>
        /// Starts the execution of the object.
        /// If the _runInBackGound flag is true, then
        /// the BackGroundWorker sectuion of the code is run which
        /// defers control to the delegate.  If not, then all the code 
        /// runs within the StartWork method invocation and control
        /// can be halted by processing in the calling class.
        /// </summary>
        /// <returns>true if the work was started, false if the worker is already busy.</returns>
        public bool StartWork() {
            if (_runInBackground)
            {
                if (!_bgWorker.IsBusy)
                {
                    // The worker passes itself as the argument. If a run is still going, nothing
                    // starts and false is returned.
                    _bgWorker.RunWorkerAsync(this);
                    return true;
                }
                return false;
            }
            // When run in the caller's thread, exceptions only clear the success flag: handleError
            // is not called, so nothing is logged or shown, and Finished is fired at once.
            doWorkNonBackGround();
            return true;
        }

        /// <summary>
        /// Dispose of the backgound worker and other member variables.
        /// </summary>
        public void Dispose() {
            
            try {
                // Cancel is asked for before disposal. The field is set to null even if disposal
                // throws, so any later StartWork or CancelWork will fail on it.
                CancelWork();
                _bgWorker.Dispose();
            }
            finally {
                _bgWorker = null;
            }
        }

        /// <summary>
        /// Stops the execution of the background worker thread.  Resources reserved by the object are not
        /// released, allowing the object to be restarted.
        /// </summary>
        public void CancelWork() {
            
            try {
                // Exceptions are ignored, which includes the case where Dispose has already set
                // the worker to null.
                _bgWorker.CancelAsync();
            }
            catch {
            }
        }

        /// <summary>
        /// Encapsulates the BackGroundWorker's doWork event handler.  Allows for
        /// _logOperationDescription and exception messages to go into log files.  Allows us
        /// to call the delegate doWork method which the derived class overrides to set up its
        /// specific doWork method.
        /// </summary>
        private void __bgWorker_DoWork(object sender, DoWorkEventArgs e) {
            
            try {
                doWork();
            }
            catch (Exception ex) {
                // Exceptions from doWork are handled on the worker thread, which includes showing
                // the error message from there.
                handleError(ex);
            }
        }

        /// <summary>
        /// Encapsulates the BackGroundWorker's RunWorkerCompleted event handler.  Allows for
        /// _logOperationDescription and exception messages to go into log files.  Allows us
        /// to call the Finished method which the derived class overrides to set up its
        /// specific Finished method.
        /// </summary>
        private void __bgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e) {
            
            try {
                // finished() runs before subscribers are told. If finished() throws, Finished is
                // not fired, and a handler that throws leads to handleError.
                finished();
                fireFinished();
            }
            catch (Exception ex) {
                handleError(ex);
            }
        }

        #endregion

        #region properties

        /// <summary>
        /// Derived classes provide a succeeded worker.
        /// </summary>
        public bool Success {
            get { return _successful; }
        }

        /// <summary>
        /// Holds error details.
        /// </summary>
        public string ErrorDetails {
            get { return _errorDetails; }
        }

        public bool ShowErrorMessage {
            get { return _showErrorMessage; }
            set { _showErrorMessage = value; }
        }

        #region stuff using cancelled

        /// <summary>
        /// Used when the BackgroundWorker is NOT being used (DoWorkInBackGround is false).  Allows for the 
        /// execution of the code within the same thread, but mimics the results of the backgroundWorker.
        /// If an error occurs, the exception is trapped and the worker is marked as not successful.
        /// </summary> 
        private void doWorkNonBackGround() {
            try {
                doWork();
            } catch {
                _successful = false;
            }
            fireFinished();
        }

        #endregion

        #region encapsulated vitals

        /// <summary>
        /// The actual work done by the object goes here.
        /// Runs in the SPAIBackGroundWorker thread, or in the applications's thread
        /// depending upon the BackgroundWorker flag.
        /// </summary>
        protected virtual void doWork() { }

        /// <summary>
        /// Called once the Background worker is complete, or virtually, this is
        /// called once the _doWork event handler is complete.
        /// </summary>
        protected virtual void finished() { }

        #endregion
        #endregion

        #region support

        /// <summary>
        /// Handles an unexpected error where doWork or finished
        /// throw an unexpected result in derived classes.
        /// </summary>
        /// <param name="ex">Exception encountered which caused the error.</param>
        protected virtual void handleError(Exception ex) {
            _successful = false;
            Logging.LogException(ex, _logOperationDescription);
            
            if (_showErrorMessage) {
                // _errorMessage is a format string that gets the app name and the exception
                // message, in that order.
                UIMessaging.ShowErrorMsg(Utils.StringFormat(_errorMessage, Utils.GetAppName(), ex.Message));
            }

            _errorDetails = ex.Message;
        }

        #endregion

        /// <summary>
        /// Calls the finished methods now, in the applications thread if the backgroundworker is not being used.
        /// </summary>
        private void fireFinished() {
            // When nobody has subscribed, nothing is notified, and the success flag stays in
            // Success.
            if (Finished != null) {
                Finished(this, _successful);
            }
        }
    }
}
