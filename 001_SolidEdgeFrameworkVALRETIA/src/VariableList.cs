/*
 * Describes a dispatch-only COM collection of variables. Item fetches an entry and returns it as a
 * raw IDispatch object. Add takes an existing object, Remove takes a VARIANT index, and the list
 * can be counted and enumerated. Every call goes to the server by DispId.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("1033E6A2-2F02-11CF-BD0C-0800368A1102"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), DefaultMember("Item"), ComImport]
    public interface VariableList : IEnumerable
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Item([In, MarshalAs(UnmanagedType.Struct)] object Index);
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// Index crosses as a VARIANT, the same kind of key that Item accepts.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x34)]
        void Remove([In, MarshalAs(UnmanagedType.Struct)] object Index);
        [DispId(50)]
        int Count { [DispId(50), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// Unlike TextStyles.Add, this returns nothing and takes an object rather than names, so
        /// the caller must already hold the variable object it adds.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x35)]
        void Add([In, MarshalAs(UnmanagedType.Struct)] object variable);
    }
}
