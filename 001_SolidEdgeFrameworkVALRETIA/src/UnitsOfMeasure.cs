/*
 * Describes the server's unit-of-measure collection as a dispatch-only COM interface. Entries are
 * counted, enumerated or fetched with Item. ParseUnit sends a string and FormatUnit sends a
 * double, each with an integer index. Both return a VARIANT held in an object, which callers must
 * cast.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("431DF110-2D0D-11CF-9442-08003601E047"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface UnitsOfMeasure : IEnumerable
    {
        [DispId(3)]
        Application Application { [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(5)]
        int Count { [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// The same IEnumVARIANT-to-IEnumerator bridge as in TextStyles, which lets foreach walk
        /// the collection.
        /// </summary>
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        new IEnumerator GetEnumerator();
        [DispId(4)]
        object Parent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)] [return: MarshalAs(UnmanagedType.IDispatch)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(1)]
        object ParseUnit([In] int Index, [In, MarshalAs(UnmanagedType.BStr)] string UnitString);
        /// <summary>
        /// PrecisionConstant is marked Optional, so callers may leave it out; when given, it is
        /// marshalled as a VARIANT.
        /// </summary>
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        object FormatUnit([In] int Index, [In] double Dbus, [Optional, MarshalAs(UnmanagedType.Struct), In] object PrecisionConstant);
        /// <summary>
        /// Uses DispId 7 rather than 0, and the interface has no DefaultMember, so unlike in
        /// TextStyles, Item is not the default member here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(7)]
        UnitOfMeasure Item([In, MarshalAs(UnmanagedType.Struct)] object Index);
    }
}
