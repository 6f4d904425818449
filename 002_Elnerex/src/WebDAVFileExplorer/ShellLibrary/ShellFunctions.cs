namespace Elnerex.WebDAVFileExplorer.ShellLibrary
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The shell's helpers over the item ids of ShellBrowseForFolderDialog: an item id is the
    /// item's path in task memory.
    /// </summary>
    public class ShellFunctions
    {
        public static IShellFolder GetDesktopFolder()
        {
            return new DesktopFolder();
        }

        /// <summary>
        /// The desktop folder, the root of every item id: it gives an item's parsing name.
        /// </summary>
        class DesktopFolder : IShellFolder
        {
            const int E_NOTIMPL = unchecked((int)0x80004001);

            public int GetDisplayNameOf(IntPtr pidl, uint uFlags, out ShellApi.STRRET pName)
            {
                pName = new ShellApi.STRRET();
                pName.uType = (uint)ShellApi.STRRET_TYPE.STRRET_WSTR;
                pName.pOleStr = Marshal.StringToCoTaskMemUni(Marshal.PtrToStringUni(pidl));
                return 0;
            }

            public int ParseDisplayName(IntPtr hwnd, IntPtr pbc, string pszDisplayName, ref uint pchEaten, out IntPtr ppidl, ref uint pdwAttributes) { ppidl = IntPtr.Zero; return E_NOTIMPL; }
            public int EnumObjects(IntPtr hwnd, int grfFlags, out IntPtr ppenumIDList) { ppenumIDList = IntPtr.Zero; return E_NOTIMPL; }
            public int BindToObject(IntPtr pidl, IntPtr pbc, Guid riid, out IntPtr ppv) { ppv = IntPtr.Zero; return E_NOTIMPL; }
            public int BindToStorage(IntPtr pidl, IntPtr pbc, Guid riid, out IntPtr ppv) { ppv = IntPtr.Zero; return E_NOTIMPL; }
            public int CompareIDs(int lParam, IntPtr pidl1, IntPtr pidl2) { return E_NOTIMPL; }
            public int CreateViewObject(IntPtr hwndOwner, Guid riid, out IntPtr ppv) { ppv = IntPtr.Zero; return E_NOTIMPL; }
            public int GetAttributesOf(uint cidl, IntPtr[] apidl, ref uint rgfInOut) { return E_NOTIMPL; }
            public int GetUIObjectOf(IntPtr hwndOwner, uint cidl, IntPtr[] apidl, Guid riid, ref uint rgfReserved, out IntPtr ppv) { ppv = IntPtr.Zero; return E_NOTIMPL; }
            public int SetNameOf(IntPtr hwnd, IntPtr pidl, string pszName, uint uFlags, out IntPtr ppidlOut) { ppidlOut = IntPtr.Zero; return E_NOTIMPL; }
        }
    }

    /// <summary>
    /// The shell's types and string helper that the browse dialog's callers use.
    /// </summary>
    public class ShellApi
    {
        public enum SHGNO : uint
        {
            SHGDN_NORMAL = 0x0000,
            SHGDN_FORPARSING = 0x8000
        }

        public enum STRRET_TYPE : uint
        {
            STRRET_WSTR = 0
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct STRRET
        {
            public uint uType;
            public IntPtr pOleStr;
        }

        /// <summary>
        /// Takes the string out of the STRRET and frees the STRRET's memory.
        /// </summary>
        public static int StrRetToBSTR(ref STRRET pstr, IntPtr pidl, out string pbstr)
        {
            pbstr = Marshal.PtrToStringUni(pstr.pOleStr);
            Marshal.FreeCoTaskMem(pstr.pOleStr);
            pstr.pOleStr = IntPtr.Zero;
            return 0;
        }
    }
}
