// Stand-in for the host's Application object: documents, commands, ribbon, task panes and document events, in memory.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    public partial class ApplicationClass : Application
    {
        readonly DocumentsClass _documents;
        readonly CommandsClass _commands = new CommandsClass();
        readonly EventsClass _events;
        readonly RibbonClass _ribbon = new RibbonClass();
        readonly TaskPanesClass _taskPanes = new TaskPanesClass();
        DocumentClass _active;

        /// <summary>A host that holds no licence: the trial and the product are expired. Only a test's own call sets these.</summary>
        public bool TrialExpired = true;
        public bool ProductExpired = true;

        /// <summary>Raised when a map changes, so a window can show it again.</summary>
        public event EventHandler Changed;

        public ApplicationClass(MmEdition edition = MmEdition.mmEdition14Professional)
        {
            Edition = edition;
            _documents = new DocumentsClass(this);
            _events = new EventsClass();
        }

        public int hWnd { get; set; }
        public MmEdition Edition { get; }
        /// <summary>
        /// The language is fixed to en-US in this stub, while the host reports the language of its
        /// own user interface.
        /// </summary>
        public string MindManagerLanguage => "en-US";
        public Document ActiveDocument => _active;
        public Documents Documents => _documents;
        public Documents AllDocuments => _documents;
        public Commands Commands => _commands;
        public Events Events => _events;
        public Ribbon Ribbon => _ribbon;
        public TaskPanes TaskPanes => _taskPanes;
        public CommandsClass AllCommands => _commands;
        public TaskPanesClass Panes => _taskPanes;
        public RibbonClass RibbonTabs => _ribbon;
        public bool GetTrialExpired() => TrialExpired;
        public bool GetProductExpired() => ProductExpired;

        /// <summary>Each host folder lies under the user's home, in MindManagerHost/NAME.</summary>
        public string GetPath(MmDirectory directory)
        {
            string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "MindManagerHost", directory.ToString().Substring("mmDirectory".Length));
            Directory.CreateDirectory(path);
            return path + Path.DirectorySeparatorChar;
        }

        public ControlStripTypeRegistry ControlStripTypeRegistry => ControlStrips;
        public BusinessTypeRegistry BusinessTypeRegistry => BusinessTypes;
        public OptionPanes OptionPanes => OptionPaneList;
        public NotificationsDialog NotificationsDialog => Notifications;
        public CustomResourcesManager CustomResourcesManager => Resources;
        public object GetAddInByProgramId(string progId) => null;
        public void ShowHelp(int helpId) { HelpShown = helpId; }

        internal void Activate(DocumentClass document)
        {
            if (_active == document) return;
            _active = document;
            if (document != null) Fire(MmDocumentEventFlags.mmEventFlagDocumentActivated, document, document);
            OnChanged();
        }

        internal void Close(DocumentClass document)
        {
            Fire(MmDocumentEventFlags.mmEventFlagDocumentClosed, document, document);
            _documents.Remove(document);
            if (_active == document) Activate(_documents.Last);
        }

        /// <summary>Raises a document event to every subscriber whose filter holds the flag.</summary>
        internal void Fire(MmDocumentEventFlags flag, DocumentClass document, object source)
        {
            _events.Fire((int)flag, document, source);
            if (flag != MmDocumentEventFlags.mmEventFlagDocumentActivated) OnChanged();
        }

        internal void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);
    }

    public class DocumentsClass : Documents
    {
        readonly ApplicationClass _app;
        readonly List<DocumentClass> _items = new List<DocumentClass>();

        public DocumentsClass(ApplicationClass app) { _app = app; }

        public int Count => _items.Count;
        public Document this[int index] => _items[index - 1];
        internal DocumentClass Last => _items.Count > 0 ? _items[_items.Count - 1] : null;
        public IEnumerator GetEnumerator() => _items.ToArray().GetEnumerator();

        public Document Add(bool Visible = true)
        {
            var document = new DocumentClass(_app, "Map" + (_items.Count + 1));
            _items.Add(document);
            _app.Fire(MmDocumentEventFlags.mmEventFlagDocumentAdded, document, document);
            if (Visible) _app.Activate(document);
            return document;
        }

        internal void Remove(DocumentClass document) => _items.Remove(document);
    }
}
