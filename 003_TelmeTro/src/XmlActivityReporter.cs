using System;
using System.IO;
using System.Threading;
using System.Xml;

namespace TelmeTro
{
	/// <summary>
	/// Records the status messages reported by a NestedActivityReporter in an XML log file.
	/// </summary>
	public class XmlActivityReporter
	{
		#region Private data

		// An object to add a mutex around, since this destroys a file (.XML) and should
		// only do so from one thread at a time.
		private static Mutex __mutex = new Mutex();

		private string _filePath = "";

		private const string xmlElementNameDocEl = "SharePointConnectorMessages";
		private const string xmlElementNameMsg = "Message";

		private const string xmlAttrNameCreated = "Created";
		private const string xmlAttrNameKey = "Key";
		private const string xmlAttrNameStart = "Start";
		private const string xmlAttrNameEnd = "End";
		private const string xmlAttrNameDuration = "Duration";
		private const string xmlAttrNameStatus = "Status";

		private const string xmlFileExtension = ".xml";

		private NestedActivityReporter _nestedReporter;
		private XmlDocument _doc;
		private bool _saveOnEveryUpdate;
		private int _maxLogFilesToCreate = 5;

		#endregion Private data

		#region Constructor(s) / Initialization

		/// <summary>
		/// Any existing file at the base path is deleted first. Saved logs use the base path plus
		/// ".xml" or "_n.xml", so that base file is not one of them.
		/// </summary>
		public XmlActivityReporter(NestedActivityReporter nestedReporter, string filePath)
		{
			_filePath = filePath;

			if (System.IO.File.Exists(_filePath))
			{
				System.IO.File.Delete(_filePath);
			}

			_nestedReporter = nestedReporter;

			// This wires up event handler methods of this class to events fired by an instance of the NestedActivityReporter class.
			_nestedReporter.MessageAdded += new NestedActivityReporter.MessageAddedHandler(nestedActivityReporter_MessageAdded);
			_nestedReporter.MessageRemoved += new NestedActivityReporter.MessageRemovedHandler(nestedActivityReporter_MessageRemoved);
			_nestedReporter.MessageUpdated += new NestedActivityReporter.MessageUpdatedHandler(nestedActivityReporter_MessageUpdated);
		}

		#endregion Constructor(s) / Initialization

		#region Methods

		/// <summary>
		/// Reset: Replaces the log with an empty XmlDocument 
		/// </summary>
		public void Reset()
		{
			_doc = new XmlDocument();
		}

		/// <summary>
		/// Save
		/// </summary>
		/// <returns></returns>
		public bool Save()
		{
			string path = getFilePath();
			return Save(path);
		}

		/// <summary>
		/// One static mutex is shared by every reporter, so all saves in the process run one at a
		/// time. Any failure, including a null document, is reported only as true or false.
		/// </summary>
		public bool Save(string path)
		{
			// Guarantees that no thread will be using this method at the same time.
			__mutex.WaitOne();

			bool successSave = true;
			try
			{
				if (_doc != null)
				{
					// The old file is deleted before saving, so a failed save leaves no file at
					// that path.
					if (File.Exists(path))
					{
						File.Delete(path);
					}

					_doc.Save(path);
				}
			}
			catch
			{
				successSave = false;
			}

			__mutex.ReleaseMutex();

			return successSave;
		}

		#endregion Methods

		#region Properties

		/// <summary>
		/// SaveOnEveryUpdate:  Flag to tell whether to save the XML log on every update.
		/// </summary>
		public bool SaveOnEveryUpdate
		{
			get
			{
				return _saveOnEveryUpdate;
			}
			set
			{
				_saveOnEveryUpdate = value;
			}
		}

		/// <summary>
		/// MaxLogFilesToCreate:  Indicate how many log files to create in the file path (for instance
		/// you can specify 5 to prevent the user from blowing up the directory and creating too many files).
		/// </summary>
		public int MaxLogFilesToCreate
		{
			get
			{
				return _maxLogFilesToCreate;
			}
			// Capped at 500 files; zero or negative values are stored unchanged.
			set
			{
				if (value > 500)
				{
					_maxLogFilesToCreate = 500;
				}
				else
				{
					_maxLogFilesToCreate = value;
				}
			}
		}

		/// <summary>
		/// XmlDocument:  This property will return the XmlDocument
		/// </summary>
		public XmlDocument XmlDocument
		{
			get
			{
				return _doc;
			}
		}

		#endregion Properties

		#region Private helpers

		/// <summary>
		/// When every slot is taken, the file with the oldest write time is deleted and its name
		/// reused. If that still fails, the extension-less base path is used.
		/// </summary>
		private string getFilePath()
		{
			string path = generateUniqueFileName();
			if (Utils.IsBlank(path))
			{
				deleteOldestLogFile();
				path = generateUniqueFileName();
				if (Utils.IsBlank(path))
				{
					path = _filePath;
				}
			}

			return path;
		}

		/// <summary>
		/// A helper method to find and generate a unique path name 
		/// </summary>
		/// <returns></returns>
		private string generateUniqueFileName()
		{
			// Tries base.xml, then base_1.xml and upward to base_N.xml with N at most
			// MaxLogFilesToCreate. Example: with 5, up to six names are tried, and blank means all
			// are taken.
			string path = _filePath + xmlFileExtension;
			int fileCount = 0;

			while (System.IO.File.Exists(path) && (fileCount < _maxLogFilesToCreate))
			{
				fileCount++;
				path = _filePath + "_" + fileCount.ToString() + xmlFileExtension;
			}
			if (System.IO.File.Exists(path))
			{
				path = "";
			}

			return path;
		}

		/// <summary>
		/// A helper method to delete the oldest log file 
		/// </summary>
		private void deleteOldestLogFile()
		{
			try
			{
				string path = _filePath + xmlFileExtension;
				string oldFile = "";
				// Starts at now, so only files last written before this moment can be chosen.
				DateTime oldestDate = DateTime.Now;
				int fileCount = 0;
				// Stops at the first gap in the numbering, so files beyond a missing number are
				// never considered.
				while (System.IO.File.Exists(path) && (fileCount < _maxLogFilesToCreate))
				{
					DateTime date = System.IO.File.GetLastWriteTime(path);
					if (date < oldestDate)
					{
						oldestDate = date;
						oldFile = path;
					}

					fileCount++;
					path = _filePath + "_" + fileCount.ToString() + xmlFileExtension;
				}

				if (!Utils.IsBlank(oldFile))
				{
					System.IO.File.Delete(oldFile);
				}
			}
			catch (Exception ex)
			{
				Logging.LogException(ex, "Unable to clean up log files.");
			}
		}

		#endregion Private helpers

		#region Event handlers

		private void nestedActivityReporter_MessageAdded(string parentKey, string key, string message,
														 ReporterMessageType messageType, DateTime timeStamp,
														 bool startTimed)
		{
			AddMessage(parentKey, key, message, messageType, timeStamp);
		}

		private void nestedActivityReporter_MessageUpdated(string parentKey, string key, string message, ReporterMessageType messageType, DateTime start, DateTime end, TimeSpan duration, bool append)
		{
			UpdateMessage(parentKey, key, message, messageType, start, end, duration);
		}

		private void nestedActivityReporter_MessageRemoved(string key)
		{
			RemoveMessage("", key);
		}

		/// <summary>
		/// UpdateMessage: Update a message in the xml structure 
		/// </summary>
		/// <param name="parentPath"></param>
		/// <param name="key"></param>
		/// <param name="message"></param>
		/// <param name="messageType"></param>
		/// <param name="duration"></param>
		private void UpdateMessage(string parentPath, string key, string message, ReporterMessageType messageType,
								   DateTime start, DateTime end, TimeSpan duration)
		{
			// See if the message has already been added.  If so, we'll just update this node
			XmlNode node = _doc.DocumentElement;
			// A message is found by its full key path, parent path plus key. An update for a key
			// never added creates empty elements along that path through findNode. A null _doc
			// throws.
			XmlNode colNode = this.findNode(NestedActivityReporter.AppendKey(parentPath, key), node);
			if (colNode != null)
			{
				XmlElement elem = colNode as XmlElement;

				if (colNode.HasChildNodes)
				{
					foreach (XmlNode n in colNode.ChildNodes)
					{
						// All this just to update the inner text of this xml element
						if (n.Name == "#text")
						{
							n.Value = message;
							break;
						}
					}
				}

				elem.SetAttribute(xmlAttrNameStart, start.ToString());
				elem.SetAttribute(xmlAttrNameEnd, end.ToString());
				elem.SetAttribute(xmlAttrNameDuration, duration.ToString());
				elem.SetAttribute(xmlAttrNameStatus, messageType.ToString());
			}

			if (_saveOnEveryUpdate)
			{
				this.Save();
			}
		}

		/// <summary>
		/// AddMessage 
		/// </summary>
		/// <param name="parentPath"></param>
		/// <param name="key"></param>
		/// <param name="message"></param>
		/// <param name="messageType"></param>
		private void AddMessage(string parentPath, string key, string message, ReporterMessageType messageType, DateTime start)
		{
			if (_doc == null)
			{
				_doc = new XmlDocument();
			}

			XmlNode node = null;

			// The declaration and the root element with its creation time are written only once,
			// on the first message.
			if (_doc.DocumentElement == null)
			{
				XmlNode xndec = _doc.CreateNode(XmlNodeType.XmlDeclaration, "", "");
				_doc.AppendChild(xndec);

				XmlElement elem = _doc.CreateElement(xmlElementNameDocEl);
				elem.SetAttribute(xmlAttrNameCreated,
								  DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString());
				_doc.AppendChild(elem);
			}

			node = _doc.DocumentElement;
			node = this.findNode(parentPath, node);
			if (node != null)
			{
				XmlElement elem = _doc.CreateElement(xmlElementNameMsg);
				elem.SetAttribute(xmlAttrNameKey, key);
				elem.SetAttribute(xmlAttrNameStart, start.ToString());
				elem.SetAttribute(xmlAttrNameStatus, messageType.ToString());
				elem.InnerText = message;

				node.AppendChild(elem);
			}

			if (_saveOnEveryUpdate)
			{
				this.Save();
			}
		}

		/// <summary>
		/// RemoveMessage 
		/// </summary>
		/// <param name="parentPath"></param>
		/// <param name="key"></param>
		private void RemoveMessage(string parentPath, string key)
		{
		}

		/// <summary>
		/// Find/Create node based on a path like: "SampleExportPath/OpenMindmaps/Document.mmap/Folder1"
		/// </summary>
		/// <param name="parentPath"></param>
		/// <param name="parentNode"></param>
		/// <returns></returns>
		private XmlNode findNode(string parentPath, XmlNode parentNode)
		{
			if (parentPath != "")
			{
				// Only the first character of the delimiter is used to split. Empty segments, such
				// as a leading or doubled delimiter, are skipped.
				string[] keys = parentPath.Split(NestedActivityReporter.KeyPathDelimeter.ToCharArray()[0]);
				string currentKey = "";
				XmlNode currentNode = null;

				for (int i = 0; i < keys.Length; i++)
				{
					currentKey = keys[i];
					if (currentKey != "")
					{
						currentNode = null;
						// Searches direct Message children only; the first one whose Key matches
						// wins.
						foreach (XmlNode child in parentNode.SelectNodes(xmlElementNameMsg))
						{
							XmlElement childElem = child as XmlElement;
							if (childElem != null && childElem.HasAttribute(xmlAttrNameKey) && childElem.GetAttribute(xmlAttrNameKey) == currentKey)
							{
								currentNode = child;
								break;
							}
						}
						// A missing step is created with a Key but no text or times, so adding a
						// child before its parent still builds the tree.
						if (currentNode == null)
						{
							XmlElement elem = _doc.CreateElement(xmlElementNameMsg);
							elem.SetAttribute(xmlAttrNameKey, currentKey);
							currentNode = elem;

							parentNode.AppendChild(currentNode);
						}

						parentNode = currentNode;
					}
				}
			}

			return parentNode;
		}

		#endregion Private helpers
	}
}
