/*
 * Extends the page interface with a variant that names a resource file instead of taking an
 * instance handle. The base members are redeclared with new because .NET COM interop does not
 * place inherited interface members in a derived interface's vtable. The redeclarations fill the
 * first slots so that AddPageEx lands after them.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("21EBD9BE-7F3C-455D-B1C2-AC4102F389D5")]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface ISolidEdgeBarEx : ISolidEdgeBar
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        new int AddPage([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, int InstanceHandle, [In()] int nBitmapID, [MarshalAs(UnmanagedType.BStr)] string Tooltip, [In()] int nOptions);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void RemovePage([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [In()] int hWnd, [In()] int nOptions);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void SetActivePage([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [In()] int hWnd, [In()] int nOptions);
        
        /// <summary>
        /// Takes the resource file name as a BSTR where AddPage takes an int instance handle. The
        /// other arguments match AddPage in type and order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int AddPageEx([MarshalAs(UnmanagedType.IDispatch)] [In()] object theDocument, [MarshalAs(UnmanagedType.BStr)] string ResourceFilename, [In()] int nBitmapID, [MarshalAs(UnmanagedType.BStr)] string Tooltip, [In()] int nOptions);
    }
}
