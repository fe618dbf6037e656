// Stand-in declarations (Solid Edge draft type library; Solid Edge is not rebuilt): the members
// that Welding Beads 2D (013) calls on draft documents and sheets. The SE stand-in implements them.
namespace SolidEdgeDraft_VALRETIA
{
    using SolidEdgeFramework_VALRETIA;
    using SolidEdgeFrameworkSupport_VALRETIA;

    public partial interface DraftDocument
    {
        UnitsOfMeasure UnitsOfMeasure { get; }
    }

    public partial interface Sheet
    {
        Application Application { get; }
        Groups Groups { get; }
    }
}
