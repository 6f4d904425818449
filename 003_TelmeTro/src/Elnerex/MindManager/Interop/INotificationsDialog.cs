/*
 * Describes the host's notifications dialog, which shows a notification with a title, a message
 * and display options.
 */
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    [ComImport]
    [TypeIdentifier]
    [Guid("5D05EB6A-7169-46E7-B26A-170C6F92E521")]
    public interface INotificationsDialog
    {
        /// <summary>
        /// All three parameters are optional: title and message default to empty strings, and
        /// options default to mmNotificationsDialogOptionsDefault.
        /// </summary>
        [DispId(110101)]
        void ShowNotification([In, MarshalAs(UnmanagedType.BStr), Optional, DefaultParameterValue("")] string pTitle, [In, MarshalAs(UnmanagedType.BStr), Optional, DefaultParameterValue("")] string pMessage, [In, Optional, DefaultParameterValue(MmNotificationsDialogOptions.mmNotificationsDialogOptionsDefault)] MmNotificationsDialogOptions dialogOptions);
    }
}
