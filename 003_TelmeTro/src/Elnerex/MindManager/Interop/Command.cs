/*
 * Describes a MindManager command as COM types. ICommand holds the caption, images, tooltip and
 * visibility flags of a menu or ribbon entry, and SetDynamicMenu attaches a dynamic menu. The host
 * calls back through the ICommandEvents dispatch interface. ICommandEvents_Event maps those
 * callbacks onto .NET events, so handlers can be added with the usual event syntax and take the
 * matching delegate types declared here.
 */
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    [ComImport]
    [TypeIdentifier]
    [Guid("4B6797A2-1507-4AC0-9002-5F852C4DFC41")]
    public interface ICommand : ICallbackBase
    {
        /// <summary>
        /// Each property's getter and setter share one DispId, as COM property get and put pairs
        /// do, so both accessors reach the same member on the object.
        /// </summary>
        string Caption { [DispId(34)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(34)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        string ImagePath { [DispId(35)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(35)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        bool VisibleInDynamicMenu { [DispId(36)] get; [DispId(36)] [param: In] set; }
        string ToolTip { [DispId(37)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(37)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

        /// <summary>
        /// isMutable is optional and is passed as false when the caller omits it.
        /// </summary>
        [DispId(101)]
        void SetDynamicMenu([In] MmDynamicMenu newMenu, [In, Optional, DefaultParameterValue(false)] bool isMutable);

        string LargeImagePath { [DispId(70001)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(70001)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        bool VisibleInRibbon { [DispId(100001)] get; [DispId(100001)] [param: In] set; }
    }

    /// <summary>
    /// ComEventInterface ties the .NET events below to the ICommandEvents source interface, so
    /// attaching a handler subscribes to the matching COM callback.
    /// </summary>
    [ComEventInterface(typeof(ICommandEvents), typeof(ICommandEvents))]
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.ICommandEvents_Event")]
    public interface ICommandEvents_Event
    {
        event ICommandEvents_ClickEventHandler Click;
        event ICommandEvents_UpdateStateEventHandler UpdateState;
        event ICommandEvents_UpdateCommandEventHandler UpdateCommand;
    }

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.ICommandEvents_ClickEventHandler")]
    public delegate void ICommandEvents_ClickEventHandler();

    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.ICommandEvents_UpdateCommandEventHandler")]
    public delegate void ICommandEvents_UpdateCommandEventHandler();

    /// <summary>
    /// Both flags are passed by reference, so the handler receives the current enabled and checked
    /// values and reports the new state by writing to them.
    /// </summary>
    [TypeIdentifier("1e1d4af9-6640-49c1-a33b-8ce8b47c9785", "Elnerex.MindManager.Interop.ICommandEvents_UpdateStateEventHandler")]
    public delegate void ICommandEvents_UpdateStateEventHandler([In] [Out] ref bool pEnabled, [In] [Out] ref bool pChecked);

    /// <summary>
    /// Because the interface is IDispatch-based, the host reaches these methods through Invoke by
    /// DispId, so the ids 1 to 3 must match the source interface.
    /// </summary>
    [ComImport]
    [TypeIdentifier]
    [Guid("86EC8285-4BDB-49D8-91CF-70B6E27D60C5")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ICommandEvents
    {
        [DispId(1)]
        void Click();

        [DispId(2)]
        void UpdateState([In, Out] ref bool pEnabled, [In, Out] ref bool pChecked);

        [DispId(3)]
        void UpdateCommand();
    }
}
