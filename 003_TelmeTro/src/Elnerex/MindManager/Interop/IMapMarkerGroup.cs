/*
 * Describes a group of map markers. It can be enumerated with foreach, has an editable name and a
 * fixed group type, and can be marked mutually exclusive. It can add text-label markers, return
 * custom attributes by namespace and report its group id.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    [ComImport]
    [TypeIdentifier]
    [DefaultMember("Item")]
    [Guid("26926E25-D0E8-4CE4-AF0D-91733E5875EE")]
    public interface IMapMarkerGroup : IEnumerable
    {
        /// <summary>
        /// The COM enumerator (DispId -4) is wrapped by the custom marshaler into a .NET
        /// IEnumerator over the markers.
        /// </summary>
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();

        string Name { [DispId(30)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(30)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        MmMapMarkerGroupType Type { [DispId(31)] get; }
        bool MutuallyExclusive { [DispId(52001)] get; [DispId(52001)] [param: In] set; }

        /// <summary>
        /// Adds a marker with the given text label to this group and returns the new marker.
        /// </summary>
        [DispId(60100)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MapMarker AddTextLabelMarker([In, MarshalAs(UnmanagedType.BStr)] string pLabel);

        /// <summary>
        /// Returns the group's custom attributes for the given namespace URI.
        /// </summary>
        [DispId(100101)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CustomAttributes GetAttributes([In, MarshalAs(UnmanagedType.BStr)] string pNamespaceUri);

        string GroupId { [DispId(170001)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }
}
