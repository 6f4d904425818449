/*
 * Declares the dispatch source interface of a host event and its .NET event counterpart. Fire
 * receives an integer flag, an MmEventTime value, the source object as IDispatch and an extra
 * value by reference.
 */
using System;
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    [ComImport]
    [TypeIdentifier]
    [Guid("00A8BB24-F314-401A-9D8D-78EB1CA388FE")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IEventEvents
    {
        /// <summary>
        /// pExtra is marshaled as a VARIANT and passed in and out, so a handler can read it and
        /// also replace it.
        /// </summary>
        [DispId(1)]
        void Fire([In] int eventFlag, [In] MmEventTime time, [In, MarshalAs(UnmanagedType.IDispatch)] object pSource, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object pExtra);
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.IEventEvents_Event")]
    [ComEventInterface(typeof(IEventEvents), typeof(IEventEvents))]
    public interface IEventEvents_Event
    {
        event IEventEvents_FireEventHandler Fire;
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.IEventEvents_FireEventHandler")]
    public delegate void IEventEvents_FireEventHandler([In] int eventFlag, [In] MmEventTime time, [In, MarshalAs(UnmanagedType.IDispatch)] object pSource, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object pExtra);
}
