/*
 * Extends the extended page interface with index-taking variants of adding, removing and
 * activating pages. All four inherited members are redeclared first, in the same order as
 * ISolidEdgeBarEx, so the vtable that COM sees stays base-first. Adding or moving a member above
 * the Ex2 ones would shift every later slot and misroute calls.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("B7156F1B-03D6-45C1-A923-C461472D843A")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation)]
    public interface ISolidEdgeBarEx2 : ISolidEdgeBarEx
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        new int AddPage([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, int InstanceHandle, [In()] int nBitmapID, [MarshalAs(UnmanagedType.BStr)] string Tooltip, [In()] int nOptions);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void RemovePage([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [In()] int hWnd, [In()] int nOptions);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void SetActivePage([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [In()] int hWnd, [In()] int nOptions);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        new int AddPageEx([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [MarshalAs(UnmanagedType.BStr)] string ResourceFilename, [In()] int nBitmapID, [MarshalAs(UnmanagedType.BStr)] string Tooltip, [In()] int nOptions);
        
        /// <summary>
        /// Direction, InitialWidth and InitialHeight are marshalled as VARIANTs and are marked
        /// Optional, so callers may omit them. Every other argument is required, including Index,
        /// Title and Caption, which are passed as BSTRs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int AddPageEx2([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [MarshalAs(UnmanagedType.BStr)] string ResourceFilename, [In()] int Index, [In()] int nBitmapID, [MarshalAs(UnmanagedType.BStr)] [In()] string Tooltip, [MarshalAs(UnmanagedType.BStr)] [In()] string Title, [MarshalAs(UnmanagedType.BStr)] [In()] string Caption, [In()] int nOptions, [Optional()] [In()] [MarshalAs(UnmanagedType.Struct)] object Direction, [Optional()] [In()] [MarshalAs(UnmanagedType.Struct)] object InitialWidth, [Optional()] [In()] [MarshalAs(UnmanagedType.Struct)] object InitialHeight);
        
        /// <summary>
        /// Adds an Index argument before hWnd compared with RemovePage; SetActivePageEx2 follows
        /// the same pattern relative to SetActivePage.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RemovePageEx2([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [In()] int Index, [In()] int hWnd, [In()] int nOptions);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetActivePageEx2([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [In()] int Index, [In()] int hWnd, [In()] int nOptions);
    }
}
