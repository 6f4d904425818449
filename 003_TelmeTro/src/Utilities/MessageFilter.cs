using System;
using System.Runtime.InteropServices;

namespace TelmeTro.Utilities {
  // From MSDN.... to fix the timeout COM constraints.
    public class MessageFilter : IOleMessageFilter {
      //
      // Class containing the IOleMessageFilter
      // thread error-handling functions.
      // Start the filter.
      public static void Register()
      {
        // Registers on the calling thread only. That thread must be STA for COM to consult the
        // filter.
        IOleMessageFilter newFilter = new MessageFilter();
        IOleMessageFilter oldFilter = null;
        CoRegisterMessageFilter(newFilter, out oldFilter);
      }

      // Done with the filter, close it.
      public static void Revoke()
      {
        IOleMessageFilter oldFilter = null;
        CoRegisterMessageFilter(null, out oldFilter);
      }


      //
      // IOleMessageFilter functions.
      // Handle incoming thread requests.
      int IOleMessageFilter.HandleInComingCall(int dwCallType,
        IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo)
      {
        //Return the flag SERVERCALL_ISHANDLED.
        return 0;
      }

      // Thread call was rejected, so try again.
      int IOleMessageFilter.RetryRejectedCall(IntPtr hTaskCallee,
      int dwTickCount, int dwRejectType)
      {
        // A reject type of 2 means the server asked the caller to retry later. A return value from
        // 0 to 99 retries after that many milliseconds, and -1 cancels the call.
        if (dwRejectType == 2)
        // flag = SERVERCALL_RETRYLATER.
        {
          // Retry the thread call immediately if return >=0 &
          // <100.
          return 99;
        }
        // Too busy; cancel call.
        return -1;
      }


      /// <summary>
      /// A return of 2 waits and lets the default processing handle messages that are pending.
      /// </summary>
      int IOleMessageFilter.MessagePending(IntPtr hTaskCallee,
        int dwTickCount, int dwPendingType)
      {
        //Return the flag PENDINGMSG_WAITDEFPROCESS.
        return 2;
      }

      // Implement the IOleMessageFilter interface.
      [DllImport("Ole32.dll")]
      private static extern int 
        CoRegisterMessageFilter(IOleMessageFilter newFilter, out
          IOleMessageFilter oldFilter);
      }
  
}
