namespace Elnerex.MindManager.Interop
{
    using System;
    using System.CodeDom.Compiler;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    /// <summary>
    /// Only the members this add-in uses are declared, so each one's DispId must match the host's
    /// type library; a wrong id calls a different member at run time.
    /// </summary>
    [ComImport, Guid("2B9C5AF5-3DA0-4600-BC9F-E697394A4FA6"), TypeIdentifier]
    public interface ITopic : IDocumentObject, IBaseObject
    {
        /// <summary>
        /// A topic can be deleted while the add-in still holds a reference to it, so check this
        /// before touching any other member.
        /// </summary>
        bool IsValid { [DispId(0x15)] get; }
        /// <summary>
        /// Reading this indexer with a namespace URI returns that namespace's custom attribute set,
        /// the same as GetAttributes below.
        /// </summary>
        [IndexerName("Attributes")]
        CustomAttributes this[[In, MarshalAs(UnmanagedType.BStr)] string pNamespaceUri] { [DispId(0x3ec)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Use this to check whether the namespace exists before reading attributes, so that
        /// looking them up does not go through the indexer.
        /// </summary>
        [DispId(0x3ed), SpecialName]
        bool get_HasAttributesNamespace([In, MarshalAs(UnmanagedType.BStr)] string pNamespaceUri);
        Elnerex.MindManager.Interop.Document Document { [DispId(0x7d2)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        string Xml { [DispId(0x7d4)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x7d4)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

        [DispId(0x835)]
        void Delete();
        bool IsFloatingTopic { [DispId(0x21)] get; }
        bool IsCentralTopic { [DispId(0x23)] get; }
        /// <summary>
        /// When includeFiltered is false, topics hidden by the current filter are not returned, so
        /// a walk over the map can miss topics the user has filtered out.
        /// </summary>
        [SpecialName, DispId(0x27)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Topics get_SubTopics([In] bool includeFiltered = false);
        Elnerex.MindManager.Interop.Topic ParentTopic { [DispId(0x29)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        Elnerex.MindManager.Interop.Hyperlink Hyperlink { [DispId(0x30)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        bool HasHyperlink { [DispId(0x31)] get; }
        string Text { [DispId(0x35)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x35)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

        
        bool IsCalloutTopic { [DispId(60)] get; }

        
        [DispId(0x66)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Elnerex.MindManager.Interop.Hyperlink CreateHyperlink([In, MarshalAs(UnmanagedType.BStr)] string pAddress);
        [DispId(0x6c)]
        void SetLevelOfDetail([In] int Level);
        [DispId(0x6d)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Elnerex.MindManager.Interop.Topic AddSubTopic([In, MarshalAs(UnmanagedType.BStr)] string pText);
        [DispId(0x71)]
        void Focus();
        /// <summary>
        /// Unlike get_SubTopics, which gives only direct children, this returns every descendant.
        /// </summary>
        Topics AllSubTopics { [DispId(0xcb23)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(0xcb86)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CustomAttributes GetAttributes([In, MarshalAs(UnmanagedType.BStr)] string pNamespaceUri);
        Elnerex.MindManager.Interop.Title Title { [DispId(0xea61)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        bool IsSummaryTopic { [DispId(0xea64)] get; }

        Elnerex.MindManager.Interop.BusinessTopic BusinessTopic { [DispId(0xea6b)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        Elnerex.MindManager.Interop.DataContainer DataContainer { [DispId(0xea6c)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        Elnerex.MindManager.Interop.Hyperlinks Hyperlinks { [DispId(0x186a1)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// The host raises this with the document the transaction runs against. Edit topics inside the
    /// handler so the changes belong to that transaction.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.ITransactionEvents_ExecuteEventHandler")]
    public delegate void ITransactionEvents_ExecuteEventHandler([In, MarshalAs(UnmanagedType.Interface)] Elnerex.MindManager.Interop.Document pDocument);

    /// <summary>
    /// These values come from the host's type library and are not in order. Compare against the
    /// names, not the order they appear in.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmDataContainerType")]
    public enum MmDataContainerType
    {
        mmDataContainerTypeCustom = 2,
        mmDataContainerTypeCustomProperties = 4,
        mmDataContainerTypeNone = 1,
        mmDataContainerTypeTable = 3
    }

    /// <summary>
    /// The numbers are passed straight to the host. Adding or renumbering a member here does not
    /// change which directory the host returns.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmDirectory")]
    public enum MmDirectory
    {
        mmDirectoryApplication = 1,
        mmDirectoryBackgroundImages = 6,
        mmDirectoryIcons = 7,
        mmDirectoryImages = 5,
        mmDirectoryLocal = 13,
        mmDirectoryMacros = 12,
        mmDirectoryMapMarkerLists = 11,
        mmDirectoryMapParts = 9,
        mmDirectoryMyMaps = 3,
        mmDirectoryShapes = 8,
        mmDirectoryStyles = 10,
        mmDirectorySystem = 2,
        mmDirectoryTemplates = 4
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmEventTime")]
    public enum MmEventTime
    {
        /// <summary>
        /// Before is 1 and After is 2. Using the wrong one means the handler runs on the other side
        /// of the host's action.
        /// </summary>
        mmEventTimeAfter = 2,
        mmEventTimeBefore = 1
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmRange")]
    public enum MmRange
    {
        mmRangeAll = 1,
        mmRangeAllBoundaries = 3,
        mmRangeAllRelationships = 4,
        mmRangeAllTopics = 2
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.MmViewMode")]
    public enum MmViewMode
    {
        mmViewModeMapView = 1,
        mmViewModeMultimapWorkspace = 5,
        mmViewModeOutlineView = 2,
        mmViewModePrintPreview = 3,
        mmViewModeStyleEditor = 4
    }
}
