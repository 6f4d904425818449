/*
 * Describes the MindManager application object as a COM interface. It is the entry point to the
 * active document, every open document, commands, events, task panes, option panes, the ribbon and
 * the type registries. It also resolves paths, finds add-ins, shows help and notifications and
 * reports whether the product has expired. Every member is reached by its DispId.
 */
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    [ComImport]
    [TypeIdentifier]
    [Guid("37C44481-6D32-48F8-9053-2DBB424CEA41")]
    public interface IApplication
    {
        /// <summary>
        /// Returns the document that is active in the host, as a COM interface.
        /// </summary>
        Document ActiveDocument { [DispId(37)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        Commands Commands { [DispId(38)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        Events Events { [DispId(41)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        MmEdition Edition { [DispId(47)] get; }
        Documents AllDocuments { [DispId(52002)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// Returns the path for the MmDirectory value passed in, as a BSTR.
        /// </summary>
        [DispId(52102)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetPath([In] MmDirectory directory);

        TaskPanes TaskPanes { [DispId(60001)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        ControlStripTypeRegistry ControlStripTypeRegistry { [DispId(60002)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        BusinessTypeRegistry BusinessTypeRegistry { [DispId(60003)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        OptionPanes OptionPanes { [DispId(60004)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// Returns the add-in registered under the given program id as a late-bound IDispatch
        /// object, so the caller has to cast it.
        /// </summary>
        [DispId(62105)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetAddInByProgramId([In, MarshalAs(UnmanagedType.BStr)] string progId);

        Ribbon Ribbon { [DispId(70003)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        string MindManagerLanguage { [DispId(72001)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(80101)]
        void ShowHelp([In] int helpId);

        NotificationsDialog NotificationsDialog { [DispId(110001)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// Asks the host whether the product has expired.
        /// </summary>
        [DispId(113101)]
        bool GetProductExpired();

        CustomResourcesManager CustomResourcesManager { [DispId(161001)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
