/*
 * Extends the MindManager COM interop declarations: IDocument and ITopic gain properties bound to
 * dispatch IDs, and a delegate gives the signature of an export filter event, which reports
 * success through an out flag.
 */
namespace Elnerex.MindManager.Interop
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security;
    using System.Windows.Forms;

    public partial interface IDocument : IBaseObject
    {
        ExternalDocument ExternalDocument { [DispId(60002)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Getter and setter share dispatch ID 70001, as the get and put of one COM property do.
        /// </summary>
        bool IsBrowsable { [DispId(70001)] get; [DispId(70001)] [param: In] set; }
        Topic VisibleCentralTopic { [DispId(0x11172)] [return: MarshalAs(UnmanagedType.Interface)] get; [DispId(0x11172)] [param: In] [param: MarshalAs(UnmanagedType.Interface)] set; }
        Calendar Calendar { [DispId(91001)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        string MjServiceID { [DispId(112003)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    /// <summary>
    /// TypeIdentifier marks this as an embedded interop type, matched by the given GUID and name
    /// rather than by its assembly.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.IExportFilterEvents_ExportEventHandler")]
    public delegate void IExportFilterEvents_ExportEventHandler([In, MarshalAs(UnmanagedType.Interface)] Document pDocument, [In, MarshalAs(UnmanagedType.BStr)] string pFileName, out bool pSucceeded);

    public partial interface ITopic : IDocumentObject, IBaseObject
    {
        /// <summary>
        /// Subtopic collection; all indexers of ITopic share one name, Attributes. By default filtered subtopics are left out.
        /// </summary>
        [IndexerName("Attributes")]
        Topics this[[In] bool includeFiltered = false] { [DispId(0x27)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        bool IsVisibleCentralTopic { [DispId(0x11171)] get; }
    }

}
