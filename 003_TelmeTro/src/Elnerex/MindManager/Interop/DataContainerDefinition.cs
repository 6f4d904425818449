/*
 * Declares the delegate for the StartEditor event, called with a topic and an out flag that the
 * handler must set to cancel or allow it.
 */
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.IDataContainerDefinitionEvents_StartEditorEventHandler")]
    public delegate void IDataContainerDefinitionEvents_StartEditorEventHandler([In, MarshalAs(UnmanagedType.Interface)] Topic pTopic, out bool pCancel);
}
