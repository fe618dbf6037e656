/*
 * Integer codes for number justification: left 0, center 1, right 2.
 */
namespace SolidEdgeFramework_VALRETIA
{
    public enum TextStyleNumberJustificationConstants
    {
        igCenterJustificationStyle = 1,
        igLeftJustificationStyle = 0,
        igRightJustificationStyle = 2
    }
}
