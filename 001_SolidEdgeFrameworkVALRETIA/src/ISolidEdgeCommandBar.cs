/*
 * Declares a COM interface for building and controlling groups of dialogs on a command bar. Groups
 * are keyed by an int title ID, and calls that act on one group take that ID and, for some, an
 * optional dialog window handle passed as a VARIANT. Per-dialog calls such as focus, edit fields
 * and accelerators instead take the group dialog's window handle as a required int. The interface
 * derives from IUnknown only, so members must stay in this order to match the native vtable.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("7FB49CDF-9905-49A5-91BB-955C3D5B4B82")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation)]
    public interface ISolidEdgeCommandBar
    {
        /// <summary>
        /// The resource file goes as a BSTR, while the title, dialog and bitmap IDs and the four
        /// flags are passed by value; the call returns a 32-bit int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int AddGroup([In()] int nTitleID, [In()] int nDialogId, [In()] int nBitmapID, [MarshalAs(UnmanagedType.BStr)] [In()] string ResourceFilename, [In()] bool bExpandable, [In()] bool bExpanded, [In()] bool bEnabled, [In()] bool bRedraw);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddCommandBarHeader([In()] bool bDoIt, [In()] bool bOptions, [MarshalAs(UnmanagedType.BStr)] [In()] string DoitText, [MarshalAs(UnmanagedType.BStr)] [In()] string OptionsText);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetCommandBarHeaderText([MarshalAs(UnmanagedType.BStr)] [In()] string DoitText, [MarshalAs(UnmanagedType.BStr)] [In()] string OptionsText);
        
        /// <summary>
        /// hWndGroupDialog is an optional VARIANT, so callers may pass only the title ID;
        /// ShowGroup, HideGroup and EnsureVisible share this shape.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveGroup([In()] int nTitleID, [Optional()] [In()] [MarshalAs(UnmanagedType.Struct)] object hWndGroupDialog);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ShowGroup([In()] int nTitleID, [Optional()] [In()] [MarshalAs(UnmanagedType.Struct)] object hWndGroupDialog);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void HideGroup([In()] int nTitleID, [Optional()] [In()] [MarshalAs(UnmanagedType.Struct)] object hWndGroupDialog);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void EnableGroup([In()] int nTitleID, [In()] bool bEnabled, [In()] bool bDisableAllOthers);
        
        /// <summary>
        /// Returns a bool for one title ID, pairing with EnableGroup; IsGroupExpanded pairs with
        /// ExpandGroup the same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool IsGroupEnabled([In()] int nTitleID);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ExpandGroup([In()] int nTitleID, [In()] bool bExpanded, [In()] bool bCollapseAllOthers);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool IsGroupExpanded([In()] int nTitleID);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void EnsureVisible([In()] int nTitleID, [Optional()] [In()] [MarshalAs(UnmanagedType.Struct)] object hWndGroupDialog);
        
        /// <summary>
        /// ShowGroups, HideGroups and RemoveGroups take no ID, so they name no particular group.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ShowGroups();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void HideGroups();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveGroups();
        
        /// <summary>
        /// Unlike AddGroup, ResourceFilename here is an optional VARIANT rather than a required
        /// BSTR, so it may be omitted.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddBitmapToButton([In()] int hWndGroupDialog, [In()] int nButtonID, [In()] int nBitmapID, [Optional()] [In()] [MarshalAs(UnmanagedType.Struct)] object ResourceFilename);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddEditField([In()] int hWndGroupDialog, [In()] int Id);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetCurrentFocus([In()] int hWndGroupDialog);
        
        /// <summary>
        /// Delivers the ID through an out int rather than a return value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetCurrentFocus([In()] int hWndGroupDialog, out int Id);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void NextFocus([In()] int hWndGroupDialog);
        
        /// <summary>
        /// Accelerators is passed by ref as a SAFEARRAY of VT_I1 (signed bytes), so the array
        /// handed in must be one the marshaller can convert to that element type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetAccelerators([In()] int hWndGroupDialog, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_I1)] [In()] ref System.Array Accelerators);
    }
}
