/*
 * Declares managed views of two IUnknown-based COM interfaces for Windows Shell work: IMalloc, the
 * COM task memory allocator, and IShellFolder, which enumerates a folder, parses names into item
 * ID lists and queries item attributes and names. Their methods must stay in native vtable order
 * after the implicit IUnknown slots, since reordering calls the wrong function.
 */
namespace Elnerex.WebDAVFileExplorer.ShellLibrary
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The shell's memory allocator interface.
    /// </summary>
    [ComImport, Guid("00000002-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMalloc
    {
        /// <summary>
        /// PreserveSig on every member here returns native results directly, so failures arrive as
        /// HRESULT codes or null pointers, not exceptions.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        IntPtr Alloc(uint cb);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        IntPtr Realloc(IntPtr pv, uint cb);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        void Free(IntPtr pv);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        uint GetSize(IntPtr pv);
        /// <summary>
        /// Returns 1 if this allocator made the block, 0 if not, and -1 if it cannot tell.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        short DidAlloc(IntPtr pv);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        void HeapMinimize();
    }

    /// <summary>
    /// The shell folder interface used to enumerate and query folder items.
    /// </summary>
    [ComImport, Guid("000214E6-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IShellFolder
    {
        /// <summary>
        /// On success ppidl holds a new item ID list that the caller frees through the shell
        /// allocator.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int ParseDisplayName(IntPtr hwnd, IntPtr pbc, [MarshalAs(UnmanagedType.LPWStr)] string pszDisplayName, ref uint pchEaten, out IntPtr ppidl, ref uint pdwAttributes);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int EnumObjects(IntPtr hwnd, int grfFlags, out IntPtr ppenumIDList);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int BindToObject(IntPtr pidl, IntPtr pbc, Guid riid, out IntPtr ppv);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int BindToStorage(IntPtr pidl, IntPtr pbc, Guid riid, out IntPtr ppv);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int CompareIDs(int lParam, IntPtr pidl1, IntPtr pidl2);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int CreateViewObject(IntPtr hwndOwner, Guid riid, out IntPtr ppv);
        /// <summary>
        /// SizeParamIndex = 0 makes cidl the array length; rgfInOut enters as the attribute mask to
        /// query and returns attributes shared by all items.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int GetAttributesOf(uint cidl, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] IntPtr[] apidl, ref uint rgfInOut);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int GetUIObjectOf(IntPtr hwndOwner, uint cidl, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 1)] IntPtr[] apidl, Guid riid, ref uint rgfReserved, out IntPtr ppv);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int GetDisplayNameOf(IntPtr pidl, uint uFlags, out ShellApi.STRRET pName);
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int SetNameOf(IntPtr hwnd, IntPtr pidl, [MarshalAs(UnmanagedType.LPWStr)] string pszName, uint uFlags, out IntPtr ppidlOut);
    }
}
