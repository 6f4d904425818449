/*
 * Describes a MindManager document as COM types. IDocument gives its identity and file location,
 * the central topic, selection, window, floating topics and marker groups. It can also close the
 * document, get topic ranges and open undo transactions. IDocumentObject only reports the type of
 * an object inside a document.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    [ComImport]
    [TypeIdentifier]
    [Guid("4E860C54-F02D-4550-B416-C37D553EE5E6")]
    public partial interface IDocument : IBaseObject
    {
        string Guid { [DispId(1002)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        /// <summary>
        /// The indexer takes a namespace URI and returns that namespace's custom attributes;
        /// IndexerName gives it the member name Attributes for callers that cannot use indexers.
        /// </summary>
        [IndexerName("Attributes")]
        CustomAttributes this[[In, MarshalAs(UnmanagedType.BStr)] string pNamespaceUri] { [DispId(1004)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        string Name { [DispId(30)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(30)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        Topic CentralTopic { [DispId(31)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        string FullName { [DispId(33)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        string Path { [DispId(34)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        Selection Selection { [DispId(36)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        DocumentWindow Window { [DispId(37)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// SpecialName with the get_ prefix exposes this as a property getter with a parameter;
        /// includeFiltered is false when omitted.
        /// </summary>
        [SpecialName, DispId(43)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Topics get_FloatingTopics([In] bool includeFiltered = false);

        MapMarkerGroups MapMarkerGroups { [DispId(44)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(100)]
        void Close();

        /// <summary>
        /// Returns the topics selected by the MmRange value, leaving out filtered topics unless
        /// includeFiltered is true.
        /// </summary>
        [DispId(104)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Range Range([In] MmRange Range, [In] bool includeFiltered = false);

        /// <summary>
        /// Opens a transaction whose caption is passed to the host as the undo caption.
        /// </summary>
        [DispId(106)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Transaction NewTransaction([In, MarshalAs(UnmanagedType.BStr)] string pUndoCaption);

        Topics AllFloatingTopics { [DispId(52002)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        bool IsEditable { [DispId(61001)] get; }
        bool IsFlowchart { [DispId(160001)] get; }
    }
    [ComImport]
    [TypeIdentifier]
    [Guid("0D095AB8-E847-4447-9080-BAD0FAEC1A8F")]
    public interface IDocumentObject : IBaseObject
    {
        MmDocumentObjectType Type { [DispId(2001)] get; }
    }
}
