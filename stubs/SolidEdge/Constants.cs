// Stand-in declarations (Solid Edge constants type library; Solid Edge is not rebuilt): the
// constants that Welding Beads 2D (013) names in SolidEdgeConstants_VALRETIA. Its unit types are
// 001's SolidEdgeFramework_VALRETIA.UnitTypeConstants (not declared twice).
namespace SolidEdgeConstants_VALRETIA
{
    /// <summary>Direction of an arc from its start angle: 013 takes 0 as clockwise (the sweep runs back from StartAngle).</summary>
    public enum Geom2dOrientationConstants
    {
        igGeom2dOrientClockwise = 0,
        igGeom2dOrientCounterClockwise = 1
    }
}
