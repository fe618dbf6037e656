// Stand-in declarations (Solid Edge draft type library; Solid Edge is not rebuilt): the sheet's
// 2D relations that Intersection Point 2D (003) reaches. The SE stand-in implements them.
namespace SolidEdgeDraft_VALRETIA
{
    using SolidEdgeFrameworkSupport_VALRETIA;

    public partial interface Sheet
    {
        Relations2d Relations2d { get; }
    }
}
