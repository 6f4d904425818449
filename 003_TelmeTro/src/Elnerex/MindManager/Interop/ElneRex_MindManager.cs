/*
 * Declares the .NET side of a COM automation object model: numeric enums, an event sink interface
 * with its event source and delegates, and early-bound interfaces for a topic and a topic
 * collection. Every type carries TypeIdentifier, either with a scope GUID and a name or together
 * with a Guid attribute, so the runtime can treat it as equivalent to an identically identified
 * type in another assembly. Managed callers reach the COM server through ITopic and ITopics, with
 * strings marshaled as BSTR and object references as interface pointers. Events run the other way:
 * the server calls IOptionPaneEvents, and IOptionPaneEvents_Event exposes those calls as .NET
 * events typed by the delegates below.
 */
using System;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Security;
using System.Security.Permissions;
using System.Windows.Forms;
using System.Collections;

namespace Elnerex.MindManager.Interop
{
    /// <summary>
    /// Members without an initializer count up from 0, so mmCustomPropertyFormatTypeReal is 13; the
    /// explicit 14 on Custom equals the value it would have received implicitly.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmCustomPropertyFormatType")]
    public enum MmCustomPropertyFormatType
    {
        mmCustomPropertyFormatTypeText,
        mmCustomPropertyFormatTypeColor,
        mmCustomPropertyFormatTypeDate,
        mmCustomPropertyFormatTypeTime,
        mmCustomPropertyFormatTypeDateAndTime,
        mmCustomPropertyFormatTypeMaskedField,
        mmCustomPropertyFormatTypeMultiLineText,
        mmCustomPropertyFormatTypeBoolean,
        mmCustomPropertyFormatTypeInteger,
        mmCustomPropertyFormatTypeCurrency,
        mmCustomPropertyFormatTypePercentage,
        mmCustomPropertyFormatTypeFileOrFolderLink,
        mmCustomPropertyFormatTypeList,
        mmCustomPropertyFormatTypeReal,
        mmCustomPropertyFormatTypeCustom = 14
    }

    /// <summary>
    /// Numbering starts at 1, so None is 1 and CustomProperties is 4; default(MmDataContainerType),
    /// which is 0, matches no named member.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmDataContainerType")]
    public enum MmDataContainerType
    {
        mmDataContainerTypeNone = 1,
        mmDataContainerTypeCustom,
        mmDataContainerTypeTable,
        mmDataContainerTypeCustomProperties
    }

    /// <summary>
    /// Each member is a distinct power of two, so values can be combined with bitwise OR; for
    /// example Added | Modified gives 1 | 4 = 5, and a test such as (value &amp; 4) != 0 picks out
    /// one flag. No member uses 4096, so the sequence goes from 2048 straight to 8192.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmDocumentEventFlags")]
    public enum MmDocumentEventFlags
    {
        mmEventFlagObjectAdded = 1,
        mmEventFlagObjectDeleted = 2,
        mmEventFlagObjectModified = 4,
        mmEventFlagDocumentAdded = 8,
        mmEventFlagDocumentOpened = 16,
        mmEventFlagDocumentSaved = 32,
        mmEventFlagDocumentClosed = 64,
        mmEventFlagDocumentActivated = 128,
        mmEventFlagDocumentDeactivated = 256,
        mmEventFlagDocumentViewModeChanged = 512,
        mmEventFlagDocumentStyleAssigned = 1024,
        mmEventFlagDocumentSelectionChanged = 2048,
        mmEventFlagDocumentClipboardCopy = 8192,
        mmEventFlagDocumentClipboardPaste = 16384,
        mmEventFlagDocumentClipboardDrag = 32768,
        mmEventFlagDocumentClipboardDrop = 65536,
        mmEventFlagDocumentMapMarkersAssigned = 131072,
        mmEventFlagDocumentStyleModified = 262144,
        mmEventFlagBeforeObjectDeleted = 524288,
        mmEventFlagDocumentProgressiveLoadingFinished = 1048576,
        mmEventFlagDocumentCommandScope = 2097152,
        mmEventFlagCoeditingInitialized = 4194304,
        mmEventFlagDocumentReadOnlyChanged = 8388608
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmDocumentObjectType")]
    public enum MmDocumentObjectType
    {
        mmDocumentObjectTypeUnknown,
        mmDocumentObjectTypeTopic,
        mmDocumentObjectTypeBoundary,
        mmDocumentObjectTypeRelationship
    }

    /// <summary>
    /// Values run 1 to 5 in declaration order, so Minute is 5 even though it is listed after Month
    /// rather than before Hour.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmDurationUnit")]
    public enum MmDurationUnit
    {
        mmDurationUnitHour = 1,
        mmDurationUnitDay,
        mmDurationUnitWeek,
        mmDurationUnitMonth,
        mmDurationUnitMinute
    }

    /// <summary>
    /// None starts at 0 and each following member adds one, so FilePrepare reaches 31.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmDynamicMenu")]
    public enum MmDynamicMenu
    {
        mmDynamicMenuNone,
        mmDynamicMenuFile,
        mmDynamicMenuSendTo,
        mmDynamicMenuEdit,
        mmDynamicMenuClear,
        mmDynamicMenuSelect,
        mmDynamicMenuView,
        mmDynamicMenuInsert,
        mmDynamicMenuFormat,
        mmDynamicMenuStyle,
        mmDynamicMenuMapMarker,
        mmDynamicMenuTools,
        mmDynamicMenuMacros,
        mmDynamicMenuActions,
        mmDynamicMenuFilter,
        mmDynamicMenuWindow,
        mmDynamicMenuHelp,
        mmDynamicMenuContextTopic,
        mmDynamicMenuContextBoundary,
        mmDynamicMenuContextRelationship,
        mmDynamicMenuContextNotes,
        mmDynamicMenuContextMapPart,
        mmDynamicMenuContextMapBackground,
        mmDynamicMenuContextMdiTab,
        mmDynamicMenuTopic,
        mmDynamicMenuFileNew,
        mmDynamicMenuFileOpen,
        mmDynamicMenuImport,
        mmDynamicMenuExport,
        mmDynamicMenuContextLibraryMapPart,
        mmDynamicMenuFileSaveAs,
        mmDynamicMenuFilePrepare,
        /// <summary>
        /// The explicit 31 repeats FilePrepare's value, so the two members compare equal and
        /// converting 31 back to a name yields only one of them; counting resumes from here, giving
        /// FileSend 32 and RibbonExport 65.
        /// </summary>
        mmDynamicMenuFileInfo = 31,
        mmDynamicMenuFileSend,
        mmDynamicMenuRibbonPaste,
        mmDynamicMenuRibbonCopy,
        mmDynamicMenuRibbonTopic,
        mmDynamicMenuRibbonHyperlink,
        mmDynamicMenuRibbonDetail,
        mmDynamicMenuRibbonFind,
        mmDynamicMenuRibbonMapView,
        mmDynamicMenuRibbonShowHide,
        mmDynamicMenuRibbonImage,
        mmDynamicMenuRibbonAttachment,
        mmDynamicMenuRibbonAlert,
        mmDynamicMenuContextTaskInfo,
        mmDynamicMenuContextTextMarkers,
        mmDynamicMenuContextComments,
        mmDynamicMenuContextBookmark,
        mmDynamicMenuContextLabel,
        mmDynamicMenuContextAlert,
        mmDynamicMenuContextAttachment,
        mmDynamicMenuContextHyperlink,
        mmDynamicMenuFilePrint,
        mmDynamicMenuFileCatalyst,
        mmDynamicMenuFileHelp,
        mmDynamicMenuFileShare,
        mmDynamicMenuFilePDF,
        mmDynamicMenuFileExportBottom,
        mmDynamicMenuRibbonSlides,
        mmDynamicMenuContextSlides,
        mmDynamicMenuFileSave,
        mmDynamicMenuImportBottom,
        mmDynamicMenuContextHyperlinkOpen,
        mmDynamicMenuSendToBottom,
        mmDynamicMenuRibbonSend,
        mmDynamicMenuRibbonExport
    }

    /// <summary>
    /// mmEdition17 is implicitly 0 and mmEdition14Professional is explicitly 0, so those two are
    /// indistinguishable at runtime, while mmEdition17Enterprise is 1.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmEdition")]
    public enum MmEdition
    {
        mmEdition17,
        mmEdition17Enterprise,
        mmEdition14Professional = 0
    }

    /// <summary>
    /// Starts at 1, giving Before 1 and After 2; 0 is not a named value.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmEventTime")]
    public enum MmEventTime
    {
        mmEventTimeBefore = 1,
        mmEventTimeAfter
    }

    /// <summary>
    /// Values run from 1 for Map to 11 for VerticalTimeline, in declaration order.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmFloatingTopicGrowthDirection")]
    public enum MmFloatingTopicGrowthDirection
    {
        mmFloatingTopicGrowthDirectionMap = 1,
        mmFloatingTopicGrowthDirectionRightMap,
        mmFloatingTopicGrowthDirectionTree,
        mmFloatingTopicGrowthDirectionSplitTree,
        mmFloatingTopicGrowthDirectionOrgChart,
        mmFloatingTopicGrowthDirectionUpOrgChart,
        mmFloatingTopicGrowthDirectionSplitOrgChart,
        mmFloatingTopicGrowthDirectionAdaptiveMap,
        mmFloatingTopicGrowthDirectionFlowchart,
        mmFloatingTopicGrowthDirectionTimeline,
        mmFloatingTopicGrowthDirectionVerticalTimeline
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmMapMarkerGroupType")]
    public enum MmMapMarkerGroupType
    {
        mmMapMarkerGroupTypeFillColor = 1,
        mmMapMarkerGroupTypeTextColor,
        mmMapMarkerGroupTypePriority,
        mmMapMarkerGroupTypePercentageComplete,
        mmMapMarkerGroupTypeSingleIcon,
        mmMapMarkerGroupTypeIcon,
        mmMapMarkerGroupTypeResource,
        mmMapMarkerGroupTypeCategory,
        mmMapMarkerGroupTypeTextLabel,
        mmMapMarkerGroupTypeSingleTextLabel
    }

    /// <summary>
    /// Default is 0, ShowCloseButton is 1 and AutoClose is set explicitly to 2, which is the value
    /// it would have had anyway.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmNotificationsDialogOptions")]
    public enum MmNotificationsDialogOptions
    {
        mmNotificationsDialogOptionsDefault,
        mmNotificationsDialogOptionsShowCloseButton,
        mmNotificationsDialogOptionsAutoClose = 2
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmRange")]
    public enum MmRange
    {
        mmRangeAll = 1,
        mmRangeAllTopics,
        mmRangeAllBoundaries,
        mmRangeAllRelationships
    }

    /// <summary>
    /// None is 0, so each numbered priority's value equals its digit; mmTaskPriority1 is 1 and
    /// mmTaskPriority9 is 9.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmTaskPriority")]
    public enum MmTaskPriority
    {
        mmTaskPriorityNone,
        mmTaskPriority1,
        mmTaskPriority2,
        mmTaskPriority3,
        mmTaskPriority4,
        mmTaskPriority5,
        mmTaskPriority6,
        mmTaskPriority7,
        mmTaskPriority8,
        mmTaskPriority9
    }
    /// <summary>
    /// Values run from 1 for Map to 5 for Flowchart; 0 matches no member.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmTopicGrowthDirection")]
    public enum MmTopicGrowthDirection
    {
        mmTopicGrowthDirectionMap = 1,
        mmTopicGrowthDirectionTree,
        mmTopicGrowthDirectionOrgChart,
        mmTopicGrowthDirectionAutomatic,
        mmTopicGrowthDirectionFlowchart
    }

    /// <summary>
    /// Declared as dispatch-only, so the server invokes these methods by DISPID rather than by
    /// vtable slot, and the DispId values, not the order of declaration, must match what the server
    /// raises.
    /// </summary>
    [Guid("38CC1A55-9ECB-4A6F-92E6-26620231C197")]
    [System.Runtime.InteropServices.TypeIdentifier]
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IOptionPaneEvents
    {
        /// <summary>
        /// DISPID 1 is delivered here with the OptionPane instance that raised it, passed in only,
        /// as an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        void Submit([In][MarshalAs(UnmanagedType.Interface)] OptionPane pOptionPane);

        /// <summary>
        /// Uses DISPID 3; the server has to raise this id for the handler to run.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        void InitializeData([In][MarshalAs(UnmanagedType.Interface)] OptionPane pOptionPane);
    }

    /// <summary>
    /// ComEventInterfaceAttribute ties these .NET events to the IOptionPaneEvents source interface,
    /// so adding a handler subscribes through the COM connection point and removing the last one
    /// unsubscribes.
    /// </summary>
    [ComEventInterface(typeof(IOptionPaneEvents), typeof(IOptionPaneEvents))]
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.IOptionPaneEvents_Event")]
    public interface IOptionPaneEvents_Event
    {
        /// <summary>
        /// Name and signature mirror IOptionPaneEvents.Submit, so each call the server makes
        /// through that sink method reaches the handlers attached here.
        /// </summary>
        event IOptionPaneEvents_SubmitEventHandler Submit;

        event IOptionPaneEvents_InitializeDataEventHandler InitializeData;
    }

    /// <summary>
    /// Its parameter list repeats IOptionPaneEvents.InitializeData, including the In and interface
    /// marshaling, so a method with this shape can handle that event.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.IOptionPaneEvents_InitializeDataEventHandler")]
    public delegate void IOptionPaneEvents_InitializeDataEventHandler([In][MarshalAs(UnmanagedType.Interface)] OptionPane pOptionPane);

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.IOptionPaneEvents_SubmitEventHandler")]
    public delegate void IOptionPaneEvents_SubmitEventHandler([In][MarshalAs(UnmanagedType.Interface)] OptionPane pOptionPane);

    /// <summary>
    /// With no InterfaceType attribute a ComImport interface defaults to dual, so this single
    /// member takes the first slot after the IDispatch methods in the vtable.
    /// </summary>
    [Guid("AAF08DCA-9D92-4D15-A104-CC8D88467D3D")]
    [TypeIdentifier]
    [ComImport]
    public interface ITextLabel
    {
        string Name
        {
            // DISPIDs are scoped to one interface, so 60001 here does not clash with the same id
            // on ITopic.Title.
            [DispId(60001)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
    }

    [Guid("2B9C5AF5-3DA0-4600-BC9F-E697394A4FA6")]
    [TypeIdentifier]
    [ComImport]
    public partial interface ITopic : IDocumentObject, IBaseObject
    {
        /// <summary>
        /// A bool on a COM interface method marshals as VARIANT_BOOL by default, which is why no
        /// MarshalAs is needed here.
        /// </summary>
        bool IsValid
        {
            [DispId(21)]
            get;
        }

        string Guid
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1002)]
            get;
        }

        /// <summary>
        /// IndexerName gives the indexer the CLR name Attributes, so its getter is get_Attributes;
        /// the argument is a namespace URI sent as a BSTR.
        /// </summary>
        [IndexerName("Attributes")]
        CustomAttributes this[[MarshalAs(UnmanagedType.BStr), In] string pNamespaceUri]
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(1004)]
            get;
        }

        /// <summary>
        /// Declared as an ordinary method with accessor-style naming, so C# callers invoke
        /// get_HasAttributesNamespace(uri) directly instead of using property syntax.
        /// </summary>
        [SpecialName]
        [DispId(1005)]
        bool get_HasAttributesNamespace([MarshalAs(UnmanagedType.BStr), In] string pNamespaceUri);

        Document Document
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(2002)]
            get;
        }

        bool IsSelected
        {
            [DispId(2003)]
            get;
        }

        /// <summary>
        /// The getter and setter share DISPID 2004, as COM property get and put do; the string
        /// crosses as a BSTR in both directions.
        /// </summary>
        string Xml
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(2004)]
            get;

            [param: MarshalAs(UnmanagedType.BStr), In]
            [DispId(2004)]
            set;
        }

        [DispId(2101)]
        void Delete();

        /// <summary>
        /// includeFiltered defaults to false, so callers that omit it pass false to the server.
        /// </summary>
        [SpecialName]
        [DispId(39)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Topics get_SubTopics([In] bool includeFiltered = false);

        Topic ParentTopic
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(41)]
            get;
        }

        Task Task
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(50)]
            get;

            [param: MarshalAs(UnmanagedType.Interface), In]
            [DispId(50)]
            set;
        }

        TextFont Font
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(51)]
            get;

            [param: MarshalAs(UnmanagedType.Interface), In]
            [DispId(51)]
            set;
        }

        Notes Notes
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(52)]
            get;

            [param: MarshalAs(UnmanagedType.Interface), In]
            [DispId(52)]
            set;
        }

        /// <summary>
        /// Get and put share DISPID 53, and the value is marshaled as a BSTR each way.
        /// </summary>
        string Text
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(53)]
            get;

            [param: MarshalAs(UnmanagedType.BStr), In]
            [DispId(53)]
            set;
        }

        bool Collapsed
        {
            [DispId(58)]
            get;

            [param: In]
            [DispId(58)]
            set;
        }

        Shape Shape
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(59)]
            get;

            [param: MarshalAs(UnmanagedType.Interface), In]
            [DispId(59)]
            set;
        }

        /// <summary>
        /// The file name is sent in only, as a BSTR, and the result comes back as an interface
        /// pointer wrapped in a runtime callable wrapper.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(100)]
        Image CreateImage([MarshalAs(UnmanagedType.BStr), In] string pFileName);

        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(102)]
        Hyperlink CreateHyperlink([MarshalAs(UnmanagedType.BStr), In] string pAddress);

        /// <summary>
        /// Both this method and AddBalancedSubTopic take the topic text as an input BSTR and return
        /// the created Topic; they differ only in DISPID and server method.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(109)]
        Topic AddSubTopic([MarshalAs(UnmanagedType.BStr), In] string pText);

        [DispId(52101)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Topic AddBalancedSubTopic([MarshalAs(UnmanagedType.BStr), In] string pText);

        Topics AllSubTopics
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(52003)]
            get;
        }

        /// <summary>
        /// Reuses DISPID 60001, which is legal because the id only has to be unique within ITopic.
        /// </summary>
        Title Title
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(60001)]
            get;
        }

        SubTopicsLayout SubTopicsLayout
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(60002)]
            get;
        }

        TextLabels TextLabels
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(60009)]
            get;
        }

        BusinessTopic BusinessTopic
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(60011)]
            get;
        }

        DataContainer DataContainer
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(60012)]
            get;
        }

        /// <summary>
        /// Takes a URI string as input and returns nothing; RemoveControlStripType below has the
        /// same shape with its own DISPID.
        /// </summary>
        [DispId(60100)]
        void AddControlStripType([MarshalAs(UnmanagedType.BStr), In] string pControlStripTypeUri);

        [DispId(60101)]
        void RemoveControlStripType([MarshalAs(UnmanagedType.BStr), In] string pControlStripTypeUri);

        Hyperlinks Hyperlinks
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(100001)]
            get;
        }

        bool IsFlowchart
        {
            [DispId(160001)]
            get;
        }
    }

    /// <summary>
    /// DefaultMember("Item") marks Item as the member that late-bound and VB-style default access
    /// resolves to; GetEnumerator below gives foreach support.
    /// </summary>
    [Guid("D2B00A94-1E5B-42F7-B7A9-EEEDF67406B8")]
    [TypeIdentifier]
    [ComImport, DefaultMember("Item")]
    public interface ITopics : System.Collections.IEnumerable
    {
        /// <summary>
        /// DISPID -4 is DISPID_NEWENUM; EnumeratorToEnumVariantMarshaler wraps the server's
        /// IEnumVARIANT as an IEnumerator, and new hides IEnumerable.GetEnumerator so foreach on an
        /// ITopics uses this member.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        new IEnumerator GetEnumerator();

        /// <summary>
        /// Read-only; the server reports the count through DISPID 20.
        /// </summary>
        int Count
        {
            [DispId(20)]
            get;
        }

        /// <summary>
        /// pTemplateFile is optional, so callers can omit it and the declared default literal is
        /// passed for them.
        /// </summary>
        [DispId(100)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Topic Add([MarshalAs(UnmanagedType.BStr), In] string pTemplateFile = "");

        /// <summary>
        /// index is optional and defaults to 0; the topic goes in only, as an interface pointer.
        /// </summary>
        [DispId(101)]
        void Insert([MarshalAs(UnmanagedType.Interface), In] Topic pTopic, [In] int index = 0);
    }

    /// <summary>
    /// Handlers receive the Document passed in by the sender, marshaled as an interface pointer.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.ITransactionEvents_ExecuteEventHandler")]
    public delegate void ITransactionEvents_ExecuteEventHandler([In][MarshalAs(UnmanagedType.Interface)] Document pDocument);
}
