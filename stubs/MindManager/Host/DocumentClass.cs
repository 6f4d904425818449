// Stand-in for the host's maps: documents, topics, selection, custom attributes and transactions, held in memory.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    public partial class DocumentClass : Document
    {
        readonly ApplicationClass _app;
        readonly AttributeStore _attributes = new AttributeStore();
        readonly SelectionClass _selection;
        readonly TopicClass _central;
        internal readonly List<TopicClass> Floating = new List<TopicClass>();

        public DocumentClass(ApplicationClass app, string name)
        {
            _app = app;
            Name = name;
            _selection = new SelectionClass(this);
            _central = new TopicClass(this, null, "Central Topic");
        }

        internal ApplicationClass App => _app;
        public string Guid { get; } = System.Guid.NewGuid().ToString("B").ToUpperInvariant();
        public string Name { get; set; }
        public string Path { get; set; } = "";
        public string FullName => Path + Name;
        public Topic CentralTopic => _central;
        /// <summary>
        /// Setting the visible central topic is ignored in this stub, so it stays the map's central
        /// topic. The host changes which topic the map shows as its centre.
        /// </summary>
        public Topic VisibleCentralTopic { get => _central; set { } }
        public CustomAttributes this[string pNamespaceUri] => _attributes.Get(pNamespaceUri);
        public Selection Selection => _selection;
        public SelectionClass Selected => _selection;
        public Topics get_FloatingTopics(bool includeFiltered = false) => new TopicsClass(Floating);
        public Topics AllFloatingTopics => new TopicsClass(Floating);
        /// <summary>
        /// Every map is editable in this stub. The host reports false for a map that cannot be
        /// changed, such as one opened read-only.
        /// </summary>
        public bool IsEditable => true;
        public bool IsFlowchart => false;
        public bool IsBrowsable { get; set; } = true;
        public string MjServiceID => "";
        public void Close() => _app.Close(this);
        public Transaction NewTransaction(string pUndoCaption) => new TransactionClass(this);

        /// <summary>
        /// A map has no window in this stub, so this is always null. The host gives the window that
        /// shows an open map.
        /// </summary>
        public DocumentWindow Window => null;
        public MapMarkerGroups MapMarkerGroups => Markers;
        public Range Range(MmRange Range, bool includeFiltered = false) => new RangeClass(this);
        public ExternalDocument ExternalDocument { get; } = new ExternalDocumentClass();
        public Calendar Calendar { get; } = new CalendarClass();

        internal void Fire(MmDocumentEventFlags flag, object source) => _app.Fire(flag, this, source);
    }

    public partial class TopicClass : Topic
    {
        readonly DocumentClass _document;
        readonly AttributeStore _attributes;
        internal readonly List<TopicClass> Children = new List<TopicClass>();
        string _text;
        bool _deleted;

        public TopicClass(DocumentClass document, TopicClass parent, string text)
        {
            _document = document;
            Parent = parent;
            _text = text;
            _attributes = new AttributeStore(() => document.Fire(MmDocumentEventFlags.mmEventFlagObjectModified, this));
            ((TaskClass)Task).Modified = () => document.Fire(MmDocumentEventFlags.mmEventFlagObjectModified, this);
        }

        public TopicClass Parent { get; private set; }
        public string Guid { get; } = System.Guid.NewGuid().ToString("B").ToUpperInvariant();
        public MmDocumentObjectType Type => MmDocumentObjectType.mmDocumentObjectTypeTopic;
        public Document Document => _document;
        public bool IsValid => !_deleted;
        public bool IsCentralTopic => Parent == null && !_document.Floating.Contains(this);
        public bool IsVisibleCentralTopic => IsCentralTopic;
        public bool IsFloatingTopic => _document.Floating.Contains(this);
        public bool IsCalloutTopic => false;
        public bool IsSummaryTopic => false;
        public bool IsFlowchart => false;
        public bool IsSelected => _document.Selected.Contains(this);
        public Topic ParentTopic => Parent;
        public bool Collapsed { get; set; }

        public string Text
        {
            get => _text;
            set { _text = value; _document.Fire(MmDocumentEventFlags.mmEventFlagObjectModified, this); }
        }

        public CustomAttributes this[string pNamespaceUri] => _attributes.Get(pNamespaceUri);
        public CustomAttributes GetAttributes(string pNamespaceUri) => _attributes.Get(pNamespaceUri);
        public bool get_HasAttributesNamespace(string pNamespaceUri) => _attributes.Has(pNamespaceUri);

        public Topics this[bool includeFiltered = false] => new TopicsClass(Children);
        public Topics get_SubTopics(bool includeFiltered = false) => new TopicsClass(Children);
        public Topics AllSubTopics => new TopicsClass(Descendants().ToList(), this);
        IEnumerable<TopicClass> Descendants() => Children.SelectMany(c => new[] { c }.Concat(c.Descendants()));

        public Topic AddSubTopic(string pText) => Insert(new TopicClass(_document, this, pText), Children.Count);
        public Topic AddBalancedSubTopic(string pText) => AddSubTopic(pText);

        internal TopicClass Insert(TopicClass topic, int index)
        {
            topic.Parent = this;
            Children.Insert(index, topic);
            _document.Fire(MmDocumentEventFlags.mmEventFlagObjectAdded, topic);
            return topic;
        }

        /// <summary>The topic and its subtopics leave the map; the central topic stays.</summary>
        public void Delete()
        {
            if (IsCentralTopic) return;
            _document.Fire(MmDocumentEventFlags.mmEventFlagBeforeObjectDeleted, this);
            _document.Selected.Remove(this);
            if (Parent != null) Parent.Children.Remove(this); else _document.Floating.Remove(this);
            _deleted = true;
            _document.Fire(MmDocumentEventFlags.mmEventFlagObjectDeleted, this);
        }

        public string Xml { get => GetXml(); set => SetXml(value); }
        public Task Task { get; set; } = new TaskClass();
        public TextFont Font { get; set; } = new TextFontClass();
        public Notes Notes { get; set; } = new NotesClass();
        public Shape Shape { get; set; } = new ShapeClass();
        /// <summary>
        /// No image is made or added to the topic in this stub, and the result is null. The host
        /// adds the file's picture to the topic and returns it.
        /// </summary>
        public System.Drawing.Image CreateImage(string pFileName) => null;
        public Hyperlink CreateHyperlink(string pAddress) => _hyperlink = new HyperlinkClass(this, pAddress);
        public Hyperlink Hyperlink => _hyperlink;
        public Hyperlinks Hyperlinks => new HyperlinksClass(this);
        public bool HasHyperlink => _hyperlink != null;
        public Title Title => new TitleClass(this);
        public SubTopicsLayout SubTopicsLayout => null;
        public TextLabels TextLabels => _textLabels;
        public BusinessTopic BusinessTopic => _businessTopic ?? (_businessTopic = new BusinessTopicClass(this));
        public DataContainer DataContainer => Properties;
        /// <summary>
        /// These four calls have empty bodies in this stub, so control strips, level of detail and
        /// focus leave the topic as it was. In the host they change the topic's strips, its shown
        /// levels and the focus.
        /// </summary>
        public void AddControlStripType(string pControlStripTypeUri) { }
        public void RemoveControlStripType(string pControlStripTypeUri) { }
        public void SetLevelOfDetail(int Level) { }
        public void Focus() { }
    }

    public class TopicsClass : Topics
    {
        readonly List<TopicClass> _items;
        readonly TopicClass _owner;

        public TopicsClass(List<TopicClass> items, TopicClass owner = null) { _items = items; _owner = owner; }

        public int Count => _items.Count;
        public Topic this[int index] => _items[index - 1];
        public IEnumerator GetEnumerator() => _items.ToArray().GetEnumerator();
        /// <summary>A subtopic of the collection's topic, read from a template file (Host.003.parts.cs).</summary>
        public Topic Add(string pTemplateFile = "") => _owner.AddFromFile(pTemplateFile);
        /// <summary>Moves the topic under the collection's topic, last.</summary>
        public void Insert(Topic pTopic, int index = 0) => _owner.MoveHere((TopicClass)pTopic);
    }

    public partial class SelectionClass : Selection
    {
        readonly DocumentClass _document;
        readonly List<object> _items = new List<object>();

        public SelectionClass(DocumentClass document) { _document = document; }

        public int Count => _items.Count;
        public bool IsEmpty => _items.Count == 0;
        public bool HasTopic => _items.OfType<Topic>().Any();
        public Topic PrimaryTopic => _items.OfType<Topic>().FirstOrDefault();
        public bool Contains(object o) => _items.Contains(o);
        public IEnumerator GetEnumerator() => _items.ToArray().GetEnumerator();

        public void Add(object pObject)
        {
            if (_items.Contains(pObject)) return;
            _items.Add(pObject);
            Changed();
        }

        public void Remove(object pObject)
        {
            if (_items.Remove(pObject)) Changed();
        }

        public void RemoveAll()
        {
            _items.Clear();
            Changed();
        }

        void Changed() => _document.Fire(MmDocumentEventFlags.mmEventFlagDocumentSelectionChanged, _document);
    }

    /// <summary>Custom attributes of a topic or a map, one set a namespace; a change is reported to the owner.</summary>
    class AttributeStore
    {
        readonly Dictionary<string, CustomAttributesClass> _sets = new Dictionary<string, CustomAttributesClass>();
        readonly Action _changed;

        public AttributeStore(Action changed = null) { _changed = changed; }

        public bool Has(string ns) => _sets.ContainsKey(ns) && _sets[ns].Values.Count > 0;

        public CustomAttributesClass Get(string ns)
        {
            if (!_sets.TryGetValue(ns, out var set)) _sets[ns] = set = new CustomAttributesClass { Changed = _changed };
            return set;
        }
    }

    public partial class CustomAttributesClass : CustomAttributes
    {
        internal readonly Dictionary<string, string> Values = new Dictionary<string, string>();
        internal Action Changed;

        public string GetAttributeValue(string name) => Values.TryGetValue(name, out var value) ? value : "";
        public void SetAttributeValue(string name, string value) { Values[name] = value; Changed?.Invoke(); }
        public void DeleteAll() { Values.Clear(); Changed?.Invoke(); }
    }

    public partial class TransactionClass : Transaction
    {
        readonly DocumentClass _document;

        public TransactionClass(DocumentClass document) { _document = document; }

        public bool IsUndoable { get; set; }
        public bool IsExecuting { get; private set; }
        public event ITransactionEvents_ExecuteEventHandler Execute;

        /// <summary>Runs the transaction's handlers against its map.</summary>
        public void Start()
        {
            IsExecuting = true;
            try { Execute?.Invoke(_document); }
            finally { IsExecuting = false; }
        }
    }
}
