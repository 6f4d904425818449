/*
 * Describes a COM collection of controls that can be enumerated with foreach and adds buttons,
 * separators and labels, each at an optional position.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Elnerex.MindManager.Interop
{
    [ComImport]
    [TypeIdentifier]
    [DefaultMember("Item")]
    [Guid("E9FB3F2D-1710-492B-987B-18DC000E8821")]
    public interface IControls : IEnumerable
    {
        /// <summary>
        /// DispId -4 is the standard COM enumerator id; the custom marshaler wraps the returned
        /// enumerator as a .NET IEnumerator.
        /// </summary>
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();

        /// <summary>
        /// Adds a button for the given command and returns the new control; index is 0 when
        /// omitted.
        /// </summary>
        [DispId(100)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Control AddButton([In, MarshalAs(UnmanagedType.Interface)] Command pCommand, [In, Optional, DefaultParameterValue(0)] int index);

        [DispId(102)]
        void AddSeparator([In, Optional, DefaultParameterValue(0)] int index);

        [DispId(72102)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Control AddLabel([In, MarshalAs(UnmanagedType.BStr)] string Text, [In, Optional, DefaultParameterValue(0)] int index);
    }
}
