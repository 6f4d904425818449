/*
 * Declares COM dispatch members of ITopic and the MmViewMode enumeration for interop with the host
 * object model. Each getter and method carries a DispId that must match the server's dispatch
 * table, or the call reaches another member.
 */
namespace Elnerex.MindManager.Interop
{
    using System;
    using System.CodeDom.Compiler;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    public partial interface ITopic : IDocumentObject, IBaseObject
    {
        bool IsFloatingTopic { [DispId(0x21)] get; }
        bool IsCentralTopic { [DispId(0x23)] get; }
        Elnerex.MindManager.Interop.Hyperlink Hyperlink { [DispId(0x30)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        bool HasHyperlink { [DispId(0x31)] get; }

        
        bool IsCalloutTopic { [DispId(60)] get; }

        
        [DispId(0x6c)]
        void SetLevelOfDetail([In] int Level);
        [DispId(0x71)]
        void Focus();

        /// <summary>
        /// The namespace URI is marshaled as a BSTR, and the result returns as a COM interface
        /// pointer.
        /// </summary>
        [DispId(0xcb86)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CustomAttributes GetAttributes([In, MarshalAs(UnmanagedType.BStr)] string pNamespaceUri);

        bool IsSummaryTopic { [DispId(0xea64)] get; }

    }

    /// <summary>
    /// TypeIdentifier lets the runtime treat this enum as equivalent to the embedded interop type
    /// with the same identifier.
    /// </summary>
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
