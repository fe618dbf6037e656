// Stand-in declarations for Solid Edge's framework-support type library (Solid Edge is not
// rebuilt): the dimension members, dimension style, display data and dimension enums that the
// Dimension Editor (004) calls - and that 011 reads too (Style, GetDisplayData,
// PrimaryToleranceSymbol, HoleClassString, ShaftClassString). The SE stand-in implements them.
namespace SolidEdgeFrameworkSupport_VALRETIA
{
    using System.Runtime.InteropServices;

    public enum DimTermTypeConstants { igTermArrow = 1, igTermPoint = 4 }

    /// <summary>Which terminator a dimension shows: None = both, Left/Right = one side only.</summary>
    public enum DimTermDisplayTypeConstants { igTermDisp_None = 0, igTermDisp_Left = 1, igTermDisp_Right = 2 }

    public enum DimProjDisplayTypeConstants { igProjDisp_NoProjection = 0, igProjDisp_Left = 1, igProjDisp_Right = 2, igProjDisp_Off = 3 }

    public enum DimBreakPositionConstants { igBegText = 1, igMidText = 2, igEndText = 3 }

    public enum DimTextOrientationConstants { igDimTextOrientationHorizontal = 0, igDimTextOrientationRunup = 1 }

    public enum DimSymbolPositionConstants { igDimSymbolPositionStandard = 0, igDimSymbolPositionBefore = 1 }

    public enum DimNTSTypeConstants { igDimNTSNone = 0 }

    public partial interface Dimension
    {
        DimStyle Style { get; }
        DisplayData GetDisplayData();
        bool TerminatorPosition { get; set; }
        DimBreakPositionConstants BreakPosition { get; set; }
        double BreakDistance { get; set; }
        void BringToFront();
        string PrefixString { get; set; }
        string SuffixString { get; set; }
        string SuperfixString { get; set; }
        string SubfixString { get; set; }
        string SubfixString2 { get; set; }
        string OverrideString { get; set; }
        bool Inspection { get; set; }
        string PrimaryToleranceSymbol { get; set; }
        string HoleClassString { get; }
        string ShaftClassString { get; }
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00000041"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface DimStyle
    {
        DimTermDisplayTypeConstants TerminatorDisplay { get; set; }
        DimProjDisplayTypeConstants ProjectionLineDisplay { get; set; }
        DimTermTypeConstants OriginTerminatorType { get; set; }
        DimTermTypeConstants TerminatorType { get; set; }
        DimTextOrientationConstants TextOrientation { get; set; }
        bool LineConnect { get; set; }
        double Height { get; }
        bool TextAutoFillBackground { get; set; }
        bool AutoSuppressDiameter { get; set; }
        bool SuppressSymmetricDiameterSymbol { get; set; }
        DimSymbolPositionConstants SymbolPosition { get; set; }
        DimNTSTypeConstants NTSSymbol { get; set; }
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00000042"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface DisplayData
    {
        int GetTerminatorCount();
        /// <summary>Terminator Index (0-based): its type, whether it lies outside, its point and 7 further values (here: the unit direction it points in, then zeros).</summary>
        void GetTerminatorAtIndex(int Index, out DimTermTypeConstants TerminatorType, out bool Flag, out double x, out double y, out double z,
            out double Value1, out double Value2, out double Value3, out double Value4, out double Value5, out double Value6, out double Value7);
    }
}
