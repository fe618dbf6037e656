/*
 * Declares a COM interface for a single ribbon built from a dialog. The ribbon is added from a
 * dialog ID and instance handle, then shown, hidden or removed. Its edit-field, focus and
 * accelerator calls, unlike the command-bar versions, take no window handle.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("B48CBA07-C2C5-11D3-A3F6-0004AC969A5D")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation)]
    public interface ISolidEdgeRibbonBar
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int AddRibbon([In()] int DialogId, int InstanceHandle);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ShowRibbon();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void HideRibbon();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveRibbon();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddEditField([In()] int Id);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetCurrentFocus();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetCurrentFocus(out int Id);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void NextFocus();
        
        /// <summary>
        /// Accelerators goes by ref as a SAFEARRAY of VT_I1; GetCurrentFocus, by contrast, returns
        /// its ID through an out parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetAccelerators([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_I1)] [In()] ref System.Array Accelerators);
    }
}
