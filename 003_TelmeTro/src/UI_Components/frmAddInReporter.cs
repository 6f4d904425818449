/*
 * Displays nested progress messages as a tree on a borderless form, where each node's Name is a
 * key path built from a parent path and a child key. Messages arrive either as direct calls to the
 * add, update and remove methods, which the public delegate fields also point to, or by replaying
 * a log file. Each log line is an XML-like element whose attributes give parent path, key, message
 * type, start, end, duration and append, with the message text as its content. LoadMessage parses
 * one such line and sends it to the same methods used for live calls, so replaying a log rebuilds
 * the tree a live session showed. Node lookup searches the whole tree by key, and while _doEvents
 * is true each add or update calls Application.DoEvents so the form can repaint.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.IO;


namespace TelmeTro.UI_Components
{
    public partial class frmAddInReporter : Form
    {
        public delegate void AddMessageCallback(string parentKey, string key, string message, ReporterMessageType messageType, DateTime timeStamp);
        public delegate void UpdateMessageCallback(string parentKey, string key, string message, ReporterMessageType messageType, DateTime startTime, DateTime endtime, TimeSpan duration, bool append);
        public delegate void RemoveMessageCallback(string key);

        /// <summary>
        /// The constructor sets these to this form's own methods, so callers can hold and invoke
        /// them as delegates.
        /// </summary>
        public AddMessageCallback AddMessage;
        public UpdateMessageCallback UpdateMessage;
        public RemoveMessageCallback RemoveMessage;

        /// <summary>
        /// When true, each add and update pumps the message queue so the tree repaints while the
        /// caller keeps working.
        /// </summary>
        private bool _doEvents = true;

        public frmAddInReporter()
        {
            InitializeComponent();
            this.AddMessage = this.AddMessageMethod;
            this.UpdateMessage = this.UpdateMessageMethod;
            this.RemoveMessage = this.RemoveMessageMethod;
        }

        public void LoadMessage(string logLine)
        {
            string strKey = null;
            string strParentPath = null;
            ReporterMessageType aMessageType = ReporterMessageType.Unknown;
            string startLine = getLinePropertyVal(logLine, NestedLogReporter.StartTag);
            DateTime startTime = DateTime.MinValue;
            DateTime endTime = DateTime.MinValue;
            TimeSpan duration = new TimeSpan(0);
            bool append = false;

            // Missing attributes come back as defaults (empty strings, Unknown, DateTime.MinValue,
            // zero duration, false); malformed values make the Parse calls throw.
            parseLogLine(logLine, out strParentPath, out strKey, out aMessageType, out startTime, out endTime, out duration, out append);

            string theMessage = null;

            
            // The kinds are tested in the order add, update, remove, and the first match wins; a
            // line that matches none is parsed and then ignored.
            if (isAddMessage(logLine)) {
                theMessage = getLineMessage(logLine, "</" + NestedLogReporter.AddMessageTag + ">");
                AddMessageMethod(strParentPath, strKey, theMessage, aMessageType, startTime);
                return;
            }
            if (isUpdateMessage(logLine)) {
                theMessage = getLineMessage(logLine, "</" + NestedLogReporter.UpdateMessageTag + ">");
                UpdateMessageMethod(strParentPath, strKey, theMessage, aMessageType, startTime, endTime, duration, append);
                return;
            }
            if (isRemoveMessage(logLine)) {
                theMessage = getLineMessage(logLine, "</" + NestedLogReporter.RemoveMessageTag + ">");
                // Only the key attribute is passed, without the parent path that add and update
                // combine with the key.
                RemoveMessageMethod(strKey);
                return;
            }
        }

        public void AddMessageMethod(string parentKeyPath, string key, string message, ReporterMessageType messageType, DateTime timeStamp)
        {
            // A blank parent path, or one with no matching node, places the new node at the root.
            TreeNodeCollection c = getTreeNodeCollection(parentKeyPath);
            string keypath = createNodeKey(parentKeyPath, key);

            message = prependDatetime(message, timeStamp);

            // The key path becomes the node's Name, which is what findNode later matches.
            TreeNode n = c.Add(keypath, message) ;
            formatNode(n, messageType);

            if (_doEvents)
            {
                Application.DoEvents();
            }
        }

        private void parseLogLine(string logLine, out string parentPath, out string key, out ReporterMessageType msgType, out  DateTime startTime, out DateTime endTime, out TimeSpan duration, out bool append)
        {
            parentPath = getLinePropertyVal(logLine, NestedLogReporter.ParentPathTag);
            key = getLinePropertyVal(logLine, NestedLogReporter.KeyTag);

            string strMsgType = getLinePropertyVal(logLine, NestedLogReporter.MessageTypeTag);
            msgType = ReporterMessageType.Unknown;
            if (strMsgType.Trim() != "") {
                // Enum.Parse here is case-sensitive and throws on a name that is not a
                // ReporterMessageType member.
                msgType = (ReporterMessageType)Enum.Parse(typeof(ReporterMessageType), strMsgType);
            }

            string strStartTime = getLinePropertyVal(logLine, NestedLogReporter.StartTag);
            startTime = DateTime.MinValue;
            if (strStartTime.Trim() != "") {
                // DateTime.Parse uses the current culture, so a time written under a different
                // culture may fail to parse or be read differently.
                startTime = DateTime.Parse(strStartTime);
            }

            string strEndTime = getLinePropertyVal(logLine, NestedLogReporter.EndTag);
            endTime = DateTime.MinValue;
            if (strEndTime.Trim() != "") {
                endTime = DateTime.Parse(strEndTime);
            }

            string strDuration = getLinePropertyVal(logLine, NestedLogReporter.DurationTag);
            if (strDuration.Trim() != "") {
                duration = TimeSpan.Parse(strDuration);
            } else {
                duration = new TimeSpan();
            }

            append = false;
            string strAppend = getLinePropertyVal(logLine, NestedLogReporter.AppendTag);
            if (strAppend.Trim() != "") {
                append = Boolean.Parse(strAppend);
            }
        }

        public void UpdateMessageMethod(string parentKeyPath, string subkey, string message, ReporterMessageType messageType, DateTime start, DateTime end, TimeSpan duration, bool append)
        {
            string key = createNodeKey(parentKeyPath, subkey);
            TreeNode n = findNode(key);
            string newMessage = "";

            // A duration is shown only when it is positive; a zero or negative span adds nothing.
            if (duration.Ticks > 0)
            {
                message = appendDuration(message, duration);
            }

            // The start-time prefix is added only when Utils.IsDateNull does not report start as
            // null.
            if (!Utils.IsDateNull(start))
            {
                message = prependDatetime(message, start);
            }

            if (n != null) 
            {
                if (append)
                {
                    // Append joins the new text to the existing text with a space, and the
                    // existing text already carries its own time prefix; with no start time,
                    // "9:5:3 Copying" plus "done" gives "9:5:3 Copying done".
                    newMessage = n.Text + " " + message;
                }
                else
                {
                    newMessage = message;
                }
                n.Text = newMessage;
                formatNode(n, messageType);
            }
            else
            {
                // With no node for the key a new one is added, stamped with end; message may
                // already hold a start prefix and a duration, so with start 9:05:03, 2.5 s and end
                // 9:06:00 the text reads "9:6:0 (Warning - No UpdateNode found) 9:5:3
                // done(2:500)".
                AddMessageMethod(parentKeyPath, subkey, "(Warning - No UpdateNode found) " + message, messageType, end);
            }
            if (_doEvents)
            {
                Application.DoEvents();
            }
        }

        public void RemoveMessageMethod(string key)
        {
            // The key must be a full key path; the first match found anywhere in the tree is
            // removed together with its child nodes.
            TreeNode n = findNode(key);
            if (n != null) {
                n.Remove();
            }
        }

        public void LoadLogFile(string logFilePath)
        {
            using (TextReader aReader = new StreamReader(logFilePath))
            {
                string logline = "";

                // Reads to the end of the file and replays, in file order, each line that holds a
                // complete add, update or remove element, skipping every other line. A parse
                // exception stops the load with earlier lines already applied, and the using block
                // closes the reader.
                while (logline != null) {
                    logline = aReader.ReadLine();
                    if (logline != null) {
                        if (isAddMessage(logline) || isUpdateMessage(logline) || isRemoveMessage(logline)) {
                            LoadMessage(logline);
                        }
                    }
                }
            }
        }

        private string getLinePropertyVal(string logLine, string propName)
        {
            string propVal = "";

            if (logLine.Contains(propName)) {
                // The value is the text between the first two double quotes after "name=": with
                // propName "k", the line <x k="v"> yields "v", and a missing or empty attribute
                // yields an empty string.
                int i = logLine.IndexOf(propName + "=");
                if (i > 0) {
                    i = logLine.IndexOf("\"", i) + 1;
                    int j = logLine.IndexOf("\"", i);
                    if (j > i) {
                        propVal = logLine.Substring(i, j - i);
                    }
                }
            }

            return propVal;
        }

        private string getLineMessage(string logLine, string elementTag)
        {
            string message = "";

            // The message is everything between the first '>' and the closing tag, so <x
            // a="1">hello</x> gives "hello"; callers pass only lines already checked to contain
            // that closing tag.
            int i = logLine.IndexOf(">")+1;

            int j = logLine.IndexOf(elementTag, i);

            message = logLine.Substring(i, j - i);

            return message;
        }

        private bool isAddMessage(string logLine)
        {
            string tag = createStartTag(NestedLogReporter.AddMessageTag);
            string endTag = createEndTag(NestedLogReporter.AddMessageTag);

            // The opening and closing tags must both be on the same line; LoadLogFile applies this
            // check line by line, so an element spread over several lines is never loaded.
            return (logLine.Contains(tag) && (logLine.Contains(endTag)));
        }

        private bool isUpdateMessage(string logLine)
        {
            string tag = createStartTag(NestedLogReporter.UpdateMessageTag);
            string endTag = createEndTag(NestedLogReporter.UpdateMessageTag);

            return (logLine.Contains(tag) && (logLine.Contains(endTag)));
        }

        private bool isRemoveMessage(string logLine)
        {
            string aTag = createStartTag(NestedLogReporter.RemoveMessageTag);
            string anEndTag = createEndTag(NestedLogReporter.RemoveMessageTag);

            return (logLine.Contains(aTag) && (logLine.Contains(anEndTag)));
        }

        private string createEndTag(string tagContents)
        {
            StringBuilder aKeyPath = new StringBuilder();
            aKeyPath.Append("</");
            aKeyPath.Append(tagContents);
            aKeyPath.Append(">");

            return aKeyPath.ToString();
        }

        private string createStartTag(string tagContents)
        {
            // The start tag has no closing '>', so it still matches an element that carries
            // attributes.
            StringBuilder aKeyPath = new StringBuilder();
            aKeyPath.Append("<");
            aKeyPath.Append(tagContents);

            return aKeyPath.ToString();
        }

        public string[] SplitKeyPath(string keyPath)
        {
            // Split with a char array breaks on each character of the delimiter string separately,
            // not on the string as a whole.
            return keyPath.Split(NestedActivityReporter.KeyPathDelimeter.ToCharArray());
        }

        private TreeNode findNode(string key)
        {
            TreeNode treeNode = null;
            // Find matches node Name across all levels; with duplicate keys only the first match
            // found is used.
            TreeNode[] n = this.treeViewMain.Nodes.Find(key, true);
            if (n != null) {
                if (n.Length > 0) {
                    treeNode = n[0];
                }
            }
            return treeNode;
        }
        private TreeNodeCollection getTreeNodeCollection(string parentKey)
        {
            TreeNodeCollection treeNodeCollection = treeViewMain.Nodes;

            if (!Utils.IsBlank(parentKey))
            {
                TreeNode aparentNode = findNode(parentKey);
                if (aparentNode != null)
                {
                    treeNodeCollection = aparentNode.Nodes;
                }
            }

            return treeNodeCollection;
        }

        private void formatNode(TreeNode nd, ReporterMessageType messageType) 
        {
          
            // Only Error (red) and DraraVanands (blue) set a color; other types return without
            // touching ForeColor, so an updated node keeps its earlier color.
            if (messageType == ReporterMessageType.Error) 
            {
                nd.ForeColor = Color.Red;
                return;
            }
            if (messageType == ReporterMessageType.DraraVanands) 
            {
                nd.ForeColor = Color.Blue;
                return;
            }

        }

        private string createNodeKey(string parentKey, string childKey)
        {
            string key = childKey;

            // With no parent, the child key is the whole key path; otherwise
            // NestedActivityReporter.AppendKey joins the two, and callers of RemoveMessageMethod
            // must pass keys built the same way.
            if (Utils.IsBlank(parentKey))
            {
                key = childKey;
            }
            else
            {
                key = NestedActivityReporter.AppendKey(parentKey, childKey);
            }
            return key;
        }

        private void btnClear_Click(object sender, EventArgs e)
        {
            treeViewMain.Nodes.Clear();
        }

        private void btnClear_Click_1(object sender, EventArgs e)
        {
            // Clearing drops every key, so later updates for those keys take the warning path in
            // UpdateMessageMethod.
            this.treeViewMain.Nodes.Clear();
        }

        private string prependDatetime(string message, DateTime timeStamp)
        {
            string s;
            try
            {
                // The fields are not zero-padded, so 09:05:03 gives "9:5:3 message".
                s = timeStamp.Hour.ToString() + ":" + timeStamp.Minute.ToString() + ":" + timeStamp.Second.ToString() + " " + message;
            }
            catch (Exception ex)
            {
                Logging.LogException(ex);
                s = message;
            }
            return s;
        }

        private string appendDuration(string message, TimeSpan ts)
        {
            string durationMsg = "";
            string sep = ":";
            string h, m, s, z;

            h = ts.Hours.ToString();
            m = ts.Minutes.ToString();
            s = ts.Seconds.ToString();
            z = ts.Milliseconds.ToString();

            // Only the largest nonzero unit and the units below it are shown, unpadded and with no
            // space before the bracket: 1 min 2.5 s gives "message(1:2:500)" and 2.5 s gives
            // "message(2:500)". Days are not shown, because Hours is only the hour component.
            if (ts.Hours > 0)
            {
                durationMsg = h + sep + m + sep + s + sep + z;
            }
            else
                if (ts.Minutes > 0)
                {
                    durationMsg = m + sep + s + sep + z;
                }
                else
                {
                    durationMsg = s + sep + z;
                }

            durationMsg = "(" + durationMsg + ")";
            message = message + durationMsg;

            return message;
        }

        private void button1_Click(object sender, EventArgs e)
        {
            // The dialog opens in the logging directory, and the file is loaded only when the user
            // confirms with OK and the file name is not blank.
            openFileDialog1.InitialDirectory = MMUtils.GetPath(MMUtils.SPAIDirectory.Logging);

            DialogResult result = openFileDialog1.ShowDialog();
            string fileName = openFileDialog1.FileName;
            if (result == DialogResult.OK && !Utils.IsBlank(fileName)) {
                LoadLogFile(fileName);
            }
        }

    }
}
