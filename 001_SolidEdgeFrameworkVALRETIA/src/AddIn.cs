/*
 * Declares the late-bound COM view of one add-in: the runtime supplies every member body, and each
 * property or method call is dispatched through IDispatch by the DispId on it, so those numbers,
 * not member names or declaration order, must match what the host expects. Properties give the
 * add-in's identity strings, visibility and connection flags, GUI version and owning application.
 * The three methods pass an environment category ID string with command names, integer command IDs
 * or bitmap IDs to the host.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport with InterfaceIsIDispatch means a host COM object is cast to this interface by its
    /// GUID, and calls go through IDispatch::Invoke rather than a vtable.
    /// </summary>
    [ComImport, Guid("A50D497D-288A-11D2-B586-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    public interface AddIn
    {
        [DispId(8)]
        bool Visible { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(8)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(8)] [param: In] set; }

        [DispId(2)]
        bool Connect { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)] [param: In] set; }

        [DispId(4)]
        string GUID { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        /// <summary>
        /// The getter marshals its result as a raw IUnknown, so callers get an untyped COM object
        /// and must cast it to a specific interface before using it as anything more than object.
        /// </summary>
        [DispId(268632066)]
        object AddInEvents { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(268632066)] [return: MarshalAs(UnmanagedType.IUnknown)] get; }

        [DispId(3)]
        string Description { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

        [DispId(5)]
        int GuiVersion { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)] [param: In] set; }

        /// <summary>
        /// Marshaled as IDispatch in both directions, so a value assigned here has to be an object
        /// that can cross to COM as IDispatch.
        /// </summary>
        [DispId(6)]
        object Object { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)] [return: MarshalAs(UnmanagedType.IDispatch)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)] [param: In, MarshalAs(UnmanagedType.IDispatch)] set; }

        [DispId(7)]
        string ProgID { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(7)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(1)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)] [return: MarshalAs(UnmanagedType.IDispatch)] get; }

        /// <summary>
        /// Both command methods identify the target environment by a category ID string and take
        /// the caller's integer CommandID.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(11)]
        [return: MarshalAs(UnmanagedType.Interface)]
        SolidEdgeFramework_VALRETIA.CommandBarButton AddCommandBarButton([In, MarshalAs(UnmanagedType.BStr)] string EnvironmentCatID, [In, MarshalAs(UnmanagedType.BStr)] string CommandBarName, [In] int CommandID);
        /// <summary>
        /// CommandNames is a SAFEARRAY of BSTR passed by reference, and CommandIDs is a SAFEARRAY
        /// of 32-bit integers marked In and Out, so the callee may write values back into the
        /// caller's CommandIDs array; NumberOfCommands is passed separately from both arrays.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(9)]
        void SetAddInInfo([In] int InstanceHandle, [In, MarshalAs(UnmanagedType.BStr)] string EnvironmentCatID, [In, MarshalAs(UnmanagedType.BStr)] string CategoryName, [In] int IDColorBitmapMedium, [In] int IDColorBitmapLarge, [In] int IDMonochromeBitmapMedium, [In] int IDMonochromeBitmapLarge, [In] int NumberOfCommands, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] ref Array CommandNames, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array CommandIDs);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(10)]
        int AddCommand([In, MarshalAs(UnmanagedType.BStr)] string EnvironmentCatID, [In, MarshalAs(UnmanagedType.BStr)] string CommandName, [In] int CommandID);
    }
}
