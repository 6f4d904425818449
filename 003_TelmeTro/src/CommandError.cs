/*
 * Records one failed command step: the operation and error code, a text detail, the SharePoint
 * context it happened in and any extra data objects. Each instance takes its Key from a static
 * counter shared by every CommandError in the process, so keys run "1", "2", "3" in creation
 * order. CommandErrors collects these records, and ToLogString hands the whole record to
 * ErrorHandling.GetErrorSummary for its log text.
 */
using TelmeTro.Data;

namespace TelmeTro
{
    public class CommandError
    {
        #region private fields

        private CommandErrors.SPOperation _operation;
        private CommandErrors.ErrorCode _errorCode;
        private string _details = "";
        private SharePointContext _spContext;
        private object[] _errorData;
        private string _key = "";
        /// <summary>
        /// Shared by all instances and never reset; initialize increments it before reading it, so
        /// the first error created gets key "1" and the next gets "2".
        /// </summary>
        private static int counter;

        #endregion

        #region constructors and initialization

        public CommandError(CommandErrors.SPOperation operation,
                            CommandErrors.ErrorCode error,
                            string errorDetails,
                            SharePointContext spContext,
                            object[] errorData)
        {
            _operation = operation;
            _errorCode = error;
            _details = errorDetails;
            _spContext = spContext;
            _errorData = errorData;
            initialize();
        }

        /// <summary>
        /// For errors with no known operation: both Operation and Error become Unknown, which is
        /// what CommandErrors.ContainsError(ErrorCode.Unknown) will then match.
        /// </summary>
        public CommandError(string errorDetails, SharePointContext spContext, object[] errorData)
        {
            _operation = CommandErrors.SPOperation.Unknown;
            _errorCode = CommandErrors.ErrorCode.Unknown;
            _details = errorDetails;
            _spContext = spContext;
            _errorData = errorData;
            initialize();
        }

        /// <summary>
        /// Runs last in both constructors; the Key setter below can still replace the generated
        /// value afterwards.
        /// </summary>
        private void initialize()
        {
            counter++;
            _key = counter.ToString();
        }

        #endregion

        #region public properties

        public CommandErrors.SPOperation Operation
        {
            get { return _operation; }
            set { _operation = value; }
        }

        public CommandErrors.ErrorCode Error
        {
            get { return _errorCode; }
            set { _errorCode = value; }
        }

        public SharePointContext SPContext
        {
            get { return _spContext; }
            set { _spContext = value; }
        }

        public object[] ErrorData
        {
            get { return _errorData; }
            set { _errorData = value; }
        }

        public string Details
        {
            get { return _details; }
            set { _details = value; }
        }

        /// <summary>
        /// a unique key allowing errors to be extracted from the named array in CommandErrors
        /// </summary>
        public string Key
        {
            get { return _key; }
            set { _key = value; }
        }

        #endregion

        #region public methods

        public string ToLogString()
        {
            return (ErrorHandling.GetErrorSummary(this));
        }

        #endregion
    }
}
