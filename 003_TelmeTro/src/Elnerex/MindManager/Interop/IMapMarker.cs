/*
 * Describes a map marker as a COM interface whose only member is its editable label.
 */
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    [ComImport]
    [TypeIdentifier]
    [Guid("B3A94D5F-3482-4EE6-B7FE-4B0392996CCD")]
    public interface IMapMarker
    {
        string Label { [DispId(30)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(30)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
    }
}
