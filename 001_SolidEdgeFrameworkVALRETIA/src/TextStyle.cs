/*
 * Declares a late-bound COM view of one text style. Every member is dispatched through IDispatch
 * by its DispId, so the runtime supplies the bodies, and the DispId values, not the member order,
 * must match the server's. Styles come from the TextStyles collection, whose Item and Add return
 * this interface. Paragraph layout values are read and written as properties, while line leading
 * travels as a pair through two methods.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("C47B7D13-EC6B-11CE-A7C0-080036D40102")]
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface TextStyle
    {
        /// <summary>
        /// Parameterized read-only property emitted under the name Description, so C# reads it as
        /// style[paperUnits, Precision]; both integers go to the server on each read, and the
        /// string comes back as a BSTR.
        /// </summary>
        [IndexerName("Description")]
        [DispId(0x65)]
        string this[[In] int paperUnits, [In] int Precision] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x65)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Returns the leading value and its type together through out parameters; SetLineLeading
        /// takes the same pair, so a pair read here can be written back unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x76)]
        void GetLineLeading(out double leading, out int leadingType);
        /// <summary>
        /// SpecialName marks this as the getter of a parameterized property, exposed to C# as a
        /// plain method that takes an attribute set name marshalled as a BSTR.
        /// </summary>
        [SpecialName]
        [DispId(0xfffc)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool get_IsAttributeSetPresent([In, MarshalAs(UnmanagedType.BStr)] string Name);
        /// <summary>
        /// Counterpart of GetLineLeading; pass the leading value and its type as one matching pair.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x75)]
        void SetLineLeading([In] double leading, [In] int leadingType);

        /// <summary>
        /// DispId 0 is the default value of the object, so late-bound callers that use the style
        /// itself as a value get its Name.
        /// </summary>
        [DispId(0)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] set; }

        [DispId(0x66)]
        int Units { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x66)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x66)] set; }

        /// <summary>
        /// Unlike TextStyles.Parent, which returns an object, this is a string marshalled as a BSTR
        /// in both directions.
        /// </summary>
        [DispId(0x6c)]
        string Parent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6c)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr), In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6c)] set; }

        [DispId(0x6d)]
        int Alignment { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6d)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6d)] set; }

        [DispId(110)]
        double BeforeSpacing { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(110)] get; [param: In] [DispId(110), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }

        [DispId(0x6f)]
        double AfterSpacing { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6f)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6f)] set; }

        [DispId(0x70)]
        double LineSpacing { [DispId(0x70), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [param: In] [DispId(0x70), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }

        /// <summary>
        /// Hidden from type-library browsers by FHidden, yet still callable through its DispId.
        /// </summary>
        [DispId(0x71)]
        double Tabs { [DispId(0x71), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [param: In] [DispId(0x71), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }

        [DispId(0x72)]
        string CharStyleName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x72)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x72), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

        /// <summary>
        /// Returned as a raw IDispatch object, so callers must cast it or use late binding to reach
        /// its members.
        /// </summary>
        [DispId(0xfff9)]
        object AttributeSets { [return: MarshalAs(UnmanagedType.IDispatch)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xfff9)] get; }

        /// <summary>
        /// Typed with the enum, whose integer values are what cross to the server, so those values
        /// must not be renumbered.
        /// </summary>
        [DispId(0x77)]
        TextStyleNumberJustificationConstants NumberJustification { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x77)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x77)] set; }
    }
}
