/*
 * Declares a COM interface, matched by its GUID, through which a host notifies an object of
 * connection, of connection to an environment and of disconnection. The application arrives as an
 * IDispatch reference.
 */
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("D3F30AE5-2582-11D2-BAF9-080036230602")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [TypeLibType((TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FOleAutomation))]
    public interface ISolidEdgeAddIn
    {
        /// <summary>
        /// The interface derives from IUnknown only, so members are called through vtable slots in
        /// their declared order. Reordering them would route calls to the wrong method.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void OnConnection([MarshalAs(UnmanagedType.IDispatch)] [In()] object Application, [In()] SeConnectMode ConnectMode, [MarshalAs(UnmanagedType.Interface)] [In()] AddIn AddInInstance);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void OnConnectToEnvironment([MarshalAs(UnmanagedType.BStr)] [In()] string EnvCatID, [MarshalAs(UnmanagedType.IDispatch)] [In()] object pEnvironmentDispatch, [In()] bool bFirstTime);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        void OnDisconnection([In()] SeDisconnectMode DisconnectMode);
    }
}
