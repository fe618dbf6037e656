// Stand-in declarations for the part of Solid Edge's framework type library that 001 lacks
// (Solid Edge is a host program: not rebuilt). Only the members that the suite calls; the SE
// stand-in (stubs/SEStandIn) implements them.
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Runtime.InteropServices;

    public enum SeConnectMode
    {
        seConnectAtStartup = 0,
        seConnectByUser = 1,
        seConnectExternally = 2
    }

    public enum SeDisconnectMode
    {
        seDisconnectAtShutdown = 0,
        seDisconnectByUser = 1,
        seDisconnectExternally = 2
    }

    [ComImport, Guid("5D9E5A51-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Application
    {
        string Version { get; }
    }

    [ComImport, Guid("5D9E5A52-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface CommandBarButton
    {
    }
}
