/*
 * Declares a COM interface for adding, removing and activating pages tied to a document. The
 * document is passed as IDispatch and window handles as 32-bit ints.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("7824063B-7678-11D3-A3E3-0004AC969A5D")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation)]
    public interface ISolidEdgeBar
    {
        /// <summary>
        /// The tooltip is converted to a COM BSTR. Slot order must match the native vtable, so
        /// these three members cannot be reordered.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int AddPage([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, int InstanceHandle, [In()] int nBitmapID, [MarshalAs(UnmanagedType.BStr)] string Tooltip, [In()] int nOptions);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RemovePage([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [In()] int hWnd, [In()] int nOptions);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetActivePage([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [In()] int hWnd, [In()] int nOptions);
    }
}
