// Stand-in declarations (Solid Edge framework-support type library; Solid Edge is not rebuilt):
// the 2D relations that Intersection Point 2D (003) adds between lines. The SE stand-in
// (stubs/SEStandIn/Relations.cs) implements them.
namespace SolidEdgeFrameworkSupport_VALRETIA
{
    using System.Runtime.InteropServices;

    /// <summary>The relations of a sheet.</summary>
    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00003001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Relations2d
    {
        /// <summary>Joins key point KeypointIndex1 (SegEndConstants for a line) of Object1 to key point KeypointIndex2 of Object2.</summary>
        object AddKeypoint(object Object1, int KeypointIndex1, object Object2, int KeypointIndex2);
        /// <summary>Keeps Object1 and Object2 on one straight line.</summary>
        object AddColinear(object Object1, object Object2);
    }
}
