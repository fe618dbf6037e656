/*
 * Extends the ribbon interface with AddRibbonEx, which names a resource file as a BSTR where
 * AddRibbon takes an instance handle.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("87BF7BA6-D2C0-4E8C-A187-566A3F8F02D3")]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface ISolidEdgeRibbonBarEx : ISolidEdgeRibbonBar
    {
        /// <summary>
        /// Every ISolidEdgeRibbonBar member is redeclared with new, in the base order, because COM
        /// interop lays out only the members declared on this interface. Dropping or reordering one
        /// would shift AddRibbonEx into the wrong vtable slot.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        new int AddRibbon([In()] int DialogId, int InstanceHandle);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void ShowRibbon();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void HideRibbon();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void RemoveRibbon();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void AddEditField([In()] int Id);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void SetCurrentFocus();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void GetCurrentFocus(out int Id);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void NextFocus();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void SetAccelerators([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_I1)] [In()] ref System.Array Accelerators);
        
        /// <summary>
        /// Returns a 32-bit int like AddRibbon, with DialogId as the only argument the two calls
        /// share.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int AddRibbonEx([In()] int DialogId, [MarshalAs(UnmanagedType.BStr)] string ResourceFilename);
    }
}
