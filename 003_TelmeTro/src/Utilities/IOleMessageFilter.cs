/*
 * Declares the OLE message filter interface that COM calls on a thread to handle incoming calls,
 * rejected outgoing calls and messages that arrive while a call is pending.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TelmeTro.Utilities
{
    [ComImport]
    [Guid("00000016-0000-0000-C000-000000000046")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    interface IOleMessageFilter
    {
        /// <summary>
        /// PreserveSig makes each method return COM's raw int status instead of turning a failure
        /// code into an exception.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int HandleInComingCall(
            int dwCallType, 
            IntPtr hTaskCaller, 
            int dwTickCount, 
            IntPtr lpInterfaceInfo);

        /// <summary>
        /// Called when the callee rejects an outgoing call; the int returned is passed back to COM
        /// unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int RetryRejectedCall(
            IntPtr hTaskCallee, 
            int dwTickCount, 
            int dwRejectType);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        int MessagePending(
            IntPtr hTaskCallee, 
            int dwTickCount, 
            int dwPendingType);
    }
}
