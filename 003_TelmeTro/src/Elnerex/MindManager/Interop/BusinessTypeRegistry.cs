/*
 * Declares the two delegate types for business-type events, each called with the document and the
 * topic involved, both marshaled as COM interface pointers.
 */
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    /// <summary>
    /// TypeIdentifier with a scope and a full type name makes the runtime treat this local delegate
    /// as the same type as its namesake in the type library.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.IBusinessTypeEvents_BusinessTopicAddedEventHandler")]
    public delegate void IBusinessTypeEvents_BusinessTopicAddedEventHandler([In, MarshalAs(UnmanagedType.Interface)] Document pDocument, [In, MarshalAs(UnmanagedType.Interface)] Topic pTopic);

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.IBusinessTypeEvents_RefreshEventHandler")]
    public delegate void IBusinessTypeEvents_RefreshEventHandler([In, MarshalAs(UnmanagedType.Interface)] Document pDocument, [In, MarshalAs(UnmanagedType.Interface)] Topic pTopic);
}
