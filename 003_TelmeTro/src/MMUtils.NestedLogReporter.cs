/*
 * Turns the events of a NestedActivityReporter into log lines. The constructor subscribes to the
 * add, update and remove events, and each handler writes one XML-style element to Logging.Log. The
 * element name says which event it was, its attributes hold the parent path, key, timing, message
 * type and append flag, and its content is the message text. Removals have no parent key and
 * additions have no end or duration, so those attributes are written empty.
 */
using System;
using System.Text;
using System.Xml.XPath;
using TelmeTro.Data;
using DraraVan;
using System.Threading;


namespace TelmeTro
{
    public class NestedLogReporter
    {

        #region tags

        /// <summary>
        /// Element and attribute names used in every log entry.
        /// </summary>
        public static readonly string AddMessageTag = "AddMessage";
        public static readonly string UpdateMessageTag = "UpdateMessage";
        public static readonly string RemoveMessageTag = "RemoveMessage";
        public static readonly string ParentPathTag = "ParentPath";
        public static readonly string KeyTag = "Key";
        public static readonly string StartTag = "Start";
        public static readonly string MessageTypeTag = "MSGType";
        public static readonly string EndTag = "End";
        public static readonly string DurationTag = "Duration";
        public static readonly string AppendTag = "Append";

        #endregion

        private static Mutex __mutex = new Mutex();

        #region constructor

        public NestedLogReporter(NestedActivityReporter nestedReporter) {

            _nestedReporter = nestedReporter;
            _nestedReporter.MessageAdded += new NestedActivityReporter.MessageAddedHandler(nestedActivityReporter_MessageAdded);
            _nestedReporter.MessageRemoved += new NestedActivityReporter.MessageRemovedHandler(nestedActivityReporter_MessageRemoved);
            _nestedReporter.MessageUpdated += new NestedActivityReporter.MessageUpdatedHandler(nestedActivityReporter_MessageUpdated);
        }

        #endregion

        public void Reset() {

        }

        #region fields

        NestedActivityReporter _nestedReporter = null;
        int _maxLogFilesToCreate = 5;

        #endregion

        /// <summary>
        /// Values over 100 are stored as 100, so 250 becomes 100. Smaller values, including zero
        /// and negatives, are stored as given.
        /// </summary>
        public int MaxLogFilesToCreate {
            get {
                return _maxLogFilesToCreate;
            }
            set {
                if (value > 100) {
                    _maxLogFilesToCreate = 100;
                }
                else {
                    _maxLogFilesToCreate = value;
                }
            }
        }

        #region event handlers


        private void nestedActivityReporter_MessageAdded(string parentKey, string key, string message, ReporterMessageType messageType, DateTime timeStamp, bool startTimed) {
            addMessage(parentKey, key, message, messageType, timeStamp);
        }

        private void nestedActivityReporter_MessageUpdated(string parentKey, string key, string message, ReporterMessageType messageType, DateTime start, DateTime end, TimeSpan duration, bool append) {
            updateMessage(parentKey, key, message, messageType, start, end, duration, append);
        }

        private void nestedActivityReporter_MessageRemoved(string key) {
            // The removed event carries only a key, so the entry is written with an empty parent
            // path.
            removeMessage("", key);
        }

        #endregion

        #region append

        /// <summary>
        /// Writes '&lt;', the element name and a space, then all seven attributes in a fixed order,
        /// then '&gt;'. The caller adds the message and the closing tag.
        /// </summary>
        private void appendEntryPrefix(StringBuilder sb, string elementName, string parentPath, string key, 
                                           string messageType, string start, string end, 
                                           string duration, string append) {
            sb.Append("<");
            sb.Append(elementName);
            sb.Append(" ");
            addProperty(sb, ParentPathTag, parentPath);
            addProperty(sb, KeyTag, key);
            addProperty(sb, StartTag, start);
            addProperty(sb, MessageTypeTag, messageType);
            addProperty(sb, EndTag, end);
            addProperty(sb, DurationTag, duration);
            addProperty(sb, AppendTag, append);
            sb.Append(">");
        }

        /// <summary>
        /// Appends Name="value", with the value inserted as given.
        /// </summary>
        private void addProperty(StringBuilder sb, string propName, string propValue) {
            string propValueSeperater = "=";
            sb.Append(propName);
            sb.Append(propValueSeperater);
            sb.Append("\"");
            sb.Append(propValue);
            sb.Append("\"");

        }


        #endregion

        /// <summary>
        /// DateTime and TimeSpan values are written in their default ToString formats, and the
        /// append flag as True or False.
        /// </summary>
        private void updateMessage(string parentPath, string key, string message, ReporterMessageType messageType, DateTime start, DateTime end, TimeSpan duration, bool append) {

            StringBuilder sb = new StringBuilder();
            NestedActivityReporter.AppendKey(parentPath, key);

            appendEntryPrefix(sb, UpdateMessageTag, parentPath, key, messageType.ToString(), start.ToString(), end.ToString(), duration.ToString(), append.ToString());

            sb.Append(message);
            sb.Append("</");
            sb.Append(UpdateMessageTag);
            sb.Append(">");

            Logging.Log(sb.ToString());
        }

        /// <summary>
        /// An added message is logged with its time stamp as Start, empty End and Duration, and
        /// Append set to False.
        /// </summary>
        private void addMessage(string parentPath, string key, string message, ReporterMessageType messageType, DateTime start) {

            StringBuilder sb = new StringBuilder();
            NestedActivityReporter.AppendKey(parentPath, key);

            appendEntryPrefix(sb, AddMessageTag, parentPath, key, messageType.ToString(), start.ToString(), "", "", false.ToString());

            sb.Append(message);
            sb.Append("</");
            sb.Append(AddMessageTag);
            sb.Append(">");

            Logging.Log(sb.ToString());
        }

        /// <summary>
        /// A removal has no message text, so the element is opened and closed with nothing between.
        /// </summary>
        private void removeMessage(string parentPath, string key) {

            StringBuilder sb = new StringBuilder();
            NestedActivityReporter.AppendKey(parentPath, key);

            appendEntryPrefix(sb, RemoveMessageTag, parentPath, key, "", "", "", "", "");

            sb.Append("</");
            sb.Append(RemoveMessageTag);
            sb.Append(">");
            Logging.Log(sb.ToString());
        }

    }
}
