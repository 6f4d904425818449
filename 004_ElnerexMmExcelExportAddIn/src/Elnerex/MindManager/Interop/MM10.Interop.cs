namespace Elnerex.MindManager.Interop
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security;
    using System.Windows.Forms;

    /// <summary>
    /// Local copy of a host COM delegate, matched to the host's type by the library identifier and
    /// full name in the attribute, so the namespace and name must not change. Both flags are passed
    /// by reference, so the handler sets the enabled and checked state by assigning them.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.ICommandEvents_UpdateStateEventHandler")]
    public delegate void ICommandEvents_UpdateStateEventHandler([In, Out] ref bool pEnabled, [In, Out] ref bool pChecked);

    /// <summary>
    /// The Guid must equal the host's interface id. Dispatch calls resolve by DispId, so each
    /// member's DispId has to match the host's.
    /// </summary>
    [ComImport, Guid("4E860C54-F02D-4550-B416-C37D553EE5E6"),
     TypeIdentifier]
    public interface IDocument : IBaseObject
    {
        /// <summary>
        /// Exposed to COM as a property named Attributes and keyed by a namespace URI.
        /// </summary>
        [IndexerName("Attributes")]
        CustomAttributes this[[In, MarshalAs(UnmanagedType.BStr)] string pNamespaceUri] { [DispId(1004)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        string Name { [DispId(30)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(30)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }
        string Path { [DispId(0x22)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        Selection Selection { [DispId(0x24)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Declared as a getter method rather than a property because it takes an argument; with
        /// the default of false, filtered floating topics are left out.
        /// </summary>
        [SpecialName, DispId(0x2b)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Topics get_FloatingTopics([In] bool includeFiltered = false);
        ExternalDocument ExternalDocument { [DispId(60002)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        bool IsBrowsable { [DispId(70001)] get; [DispId(70001)] [param: In] set; }
        Topic VisibleCentralTopic { [DispId(0x11172)] [return: MarshalAs(UnmanagedType.Interface)] get; [DispId(0x11172)] [param: In] [param: MarshalAs(UnmanagedType.Interface)] set; }
        Calendar Calendar { [DispId(91001)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        string MjServiceID { [DispId(112003)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    /// <summary>
    /// The handler reports the outcome through pSucceeded, which as an out parameter has to be
    /// assigned on every path.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.IExportFilterEvents_ExportEventHandler")]
    public delegate void IExportFilterEvents_ExportEventHandler([In, MarshalAs(UnmanagedType.Interface)] Document pDocument, [In, MarshalAs(UnmanagedType.BStr)] string pFileName, out bool pSucceeded);

    [ComImport, Guid("2B9C5AF5-3DA0-4600-BC9F-E697394A4FA6"),
     TypeIdentifier]
    public interface ITopic : IDocumentObject, IBaseObject
    {
        Document Document { [DispId(2002)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        bool IsCentralTopic { [DispId(0x23)] get; }
        /// <summary>
        /// Subtopic collection named SubTopics for COM; by default filtered subtopics are left out.
        /// </summary>
        [IndexerName("SubTopics")]
        Topics this[[In] bool includeFiltered = false] { [DispId(0x27)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        Topic ParentTopic { [DispId(0x29)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        Task Task { [DispId(50)] [return: MarshalAs(UnmanagedType.Interface)] get; [DispId(50)] [param: In] [param: MarshalAs(UnmanagedType.Interface)] set; }
        string Text { [DispId(0x35)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x35)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }
        DataContainer DataContainer { [DispId(0xea6c)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        bool IsVisibleCentralTopic { [DispId(0x11171)] get; }
    }

    /// <summary>
    /// Members are matched to the host by value, not by order, so these numbers must stay as they
    /// are even though they are not in sequence.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmDataContainerType")]
    public enum MmDataContainerType
    {
        mmDataContainerTypeNone = 1,
        mmDataContainerTypeCustom = 2,
        mmDataContainerTypeCustomProperties = 4,
        mmDataContainerTypeTable = 3
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmDurationUnit")]
    public enum MmDurationUnit
    {
        mmDurationUnitDay = 2,
        mmDurationUnitHour = 1,
        mmDurationUnitMinute = 5,
        mmDurationUnitMonth = 4,
        mmDurationUnitWeek = 3
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmEdition")]
    public enum MmEdition
    {
        /// <summary>
        /// Only this one edition value is declared, so any other value the host returns has no
        /// named member.
        /// </summary>
        mmEdition14Professional = 0
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmFileDialogType")]
    public enum MmFileDialogType
    {
        mmFileDialogFilePicker = 3,
        mmFileDialogFolderPicker = 4,
        mmFileDialogOpen = 1,
        mmFileDialogSaveAs = 2
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmTaskPriority")]
    public enum MmTaskPriority
    {
        mmTaskPriority1 = 1,
        mmTaskPriority2 = 2,
        mmTaskPriority3 = 3,
        mmTaskPriority4 = 4,
        mmTaskPriority5 = 5,
        mmTaskPriority6 = 6,
        mmTaskPriority7 = 7,
        mmTaskPriority8 = 8,
        mmTaskPriority9 = 9,
        /// <summary>
        /// Zero means no priority; 1 through 9 map straight onto the numeric priority levels.
        /// </summary>
        mmTaskPriorityNone = 0
    }
}
