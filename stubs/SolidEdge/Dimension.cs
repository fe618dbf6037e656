// Stand-in declarations for Solid Edge's framework-support type library (Solid Edge is not
// rebuilt): the dimension members and enums that only 011 (VALRETIA.SolidEdge.Basic) reads -
// names, status, PMI plane, the style's units and the display texts. The SE stand-in implements
// them.
namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public enum DimStatusConstants { igDimDriving = 1, igDimUnderDriven = 2, igDimOverDriven = 3, igDimCriticalError = 4 }

    public enum DimLinearUnitConstants { igMillimeters = 1, igCentimeters = 2, igMeters = 3, igInches = 4, igFeet = 5, igFractionalInches = 6 }

    public enum DimAngularUnitConstants { igDegrees = 1, igRadians = 2, igGrads = 3 }

    public partial interface Dimension
    {
        string DisplayName { get; }
        string SystemName { get; }
        string VariableTableName { get; }
        DimStatusConstants StatusOfDimension { get; }
        object PMIPlane { get; }
    }
}

namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public partial interface DimStyle
    {
        DimLinearUnitConstants PrimaryUnits { get; }
        DimLinearUnitConstants PrimaryLinearToleranceUnits { get; }
        DimAngularUnitConstants AngularUnits { get; }
        DimAngularUnitConstants AngularToleranceUnits { get; }
    }

    public partial interface DisplayData
    {
        /// <summary>Text Index (0-based) of the dimension: the text, its position, its orientation (rad) and 6 further values (here: the text height, then zeros).</summary>
        void GetTextAtIndex(int Index, ref string Text, ref double x, ref double y, ref double Orientation,
            ref double Value1, ref double Value2, ref double Value3, ref double Value4, ref double Value5, ref double Value6);
    }
}
