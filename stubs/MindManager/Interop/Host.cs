// Stand-in for the host's interop assembly: the host's classes and the types that the parts' interop copies name,
// declared from the add-ins' calls only. The host stand-in (stubs/MindManager/Host) implements them.
using System.Collections;

namespace Elnerex.MindManager.Interop
{
    public partial interface IBaseObject { }
    public partial interface ICallbackBase { }

    public enum MmRibbonTab { mmRibbonTabHome = 1 }

    public delegate void ICommandEvents_ExecuteEventHandler();

    public partial interface Application : IApplication
    {
        int hWnd { get; }
        Documents Documents { get; }
        bool GetTrialExpired();
    }

    public partial interface Documents : IDocuments
    {
        int Count { get; }
        Document this[int index] { get; }
    }

    public partial interface Document : IDocument { }

    public partial interface Topic : ITopic { }

    public partial interface Topics : ITopics
    {
        Topic this[int index] { get; }
    }

    public partial interface Selection : IEnumerable
    {
        int Count { get; }
        bool IsEmpty { get; }
        Topic PrimaryTopic { get; }
        void Add(object pObject);
        void RemoveAll();
    }

    public partial interface Commands
    {
        Command Add(string progId, string commandName);
    }

    public partial interface Command : ICommand, ICommandEvents_Event
    {
        event ICommandEvents_ExecuteEventHandler Execute;
    }

    public partial interface Ribbon
    {
        RibbonTabs Tabs { get; }
    }

    public partial interface RibbonTabs : IEnumerable
    {
        ribbonTab this[int index] { get; }
        ribbonTab FindRibbonTab(MmRibbonTab tab);
    }

    public partial interface ribbonTab
    {
        RibbonGroups Groups { get; }
    }

    public partial interface RibbonGroups : IEnumerable
    {
        RibbonGroup Add(int index, string caption, string uri, string imagePath);
        RibbonGroup FindRibbonGroupByUri(string uri);
    }

    public partial interface RibbonGroup
    {
        Controls GroupControls { get; }
    }

    public partial interface Controls : IControls
    {
        Control this[int index] { get; }
        int FindByName(string name);
        Control AddTwoPartButton(Command pCommand, int index = 0);
    }

    public partial interface Control
    {
        string Caption { get; }
        Controls Controls { get; }
        void Delete();
    }

    public partial interface TaskPanes
    {
        TaskPane Add(int id, string imagePath, string caption, string toolTip);
    }

    public partial interface TaskPane
    {
        bool IsValid { get; }
        bool IsActivated { get; }
        bool TabVisible { get; set; }
        bool Visible { get; set; }
        int Width { get; set; }
        void Activate();
        void Delete();
    }

    public partial interface Events
    {
        Event AddDocumentEvent(int eventFlags, bool before, bool after, Document pDocument);
    }

    public partial interface Event : IEventEvents_Event { }

    public partial interface CustomAttributes
    {
        string GetAttributeValue(string name);
        void SetAttributeValue(string name, string value);
        void DeleteAll();
    }

    public partial interface Transaction
    {
        bool IsUndoable { get; set; }
        bool IsExecuting { get; }
        void Start();
        event ITransactionEvents_ExecuteEventHandler Execute;
    }

    public partial interface BusinessTopic { }
    public partial interface BusinessTypeRegistry { }
    public partial interface Calendar { }
    public partial interface ControlStripTypeRegistry { }
    public partial interface CustomPropertyFormat { }
    public partial interface CustomResourcesManager { }
    public partial interface DataContainer { }
    public partial interface DocumentWindow { }
    public partial interface ExternalDocument { }
    public partial interface Hyperlink { }
    public partial interface Hyperlinks { }
    public partial interface MapMarker { }
    public partial interface MapMarkerGroups { }
    public partial interface Notes { }
    public partial interface NotificationsDialog { }
    public partial interface OptionPane { }
    public partial interface OptionPanes { }
    public partial interface Range { }
    public partial interface Shape { }
    public partial interface SubTopicsLayout { }
    public partial interface Task { }
    public partial interface TextFont { }
    public partial interface TextLabels { }
    public partial interface Title { }
}
