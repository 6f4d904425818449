/*
 * Describes a custom property on a topic as a COM interface. It has a fixed URI, an editable name
 * and value, flags for basic and read-only, a format object and a display string.
 */
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    [ComImport]
    [TypeIdentifier]
    [Guid("F45C2E27-459D-4A44-B175-65207812B75E")]
    public interface ICustomProperty
    {
        string Uri { [DispId(60001)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        string CustomPropertyName { [DispId(60002)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(60002)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// The value is marshaled as a VARIANT, so it can hold different types and the caller must
        /// cast it on reading.
        /// </summary>
        object Value { [DispId(60003)] [return: MarshalAs(UnmanagedType.Struct)] get; [DispId(60003)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        bool Basic { [DispId(60004)] get; [DispId(60004)] [param: In] set; }
        CustomPropertyFormat CustomPropertyFormat { [DispId(60005)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        bool ReadOnly { [DispId(60006)] get; [DispId(60006)] [param: In] set; }
        /// <summary>
        /// DisplayValue is read-only text that sits beside the raw Value.
        /// </summary>
        string DisplayValue { [DispId(60007)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }
}
