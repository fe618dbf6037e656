// Stand-in declarations for Solid Edge's framework-support type library (2D geometry,
// dimensions, styles). Solid Edge is not rebuilt: only the members that the suite calls; the SE
// stand-in (stubs/SEStandIn) implements them. Enum members with equal values are the several
// names that the parts use for one setting.
namespace SolidEdgeFrameworkSupport_VALRETIA
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using SolidEdgeFramework_VALRETIA;

    public enum DimTypeConstants
    {
        igLinearDimension = 1, igLinearDim = 1,
        igHorizDim = 2,
        igParallelDim = 3,
        igCircularDiameterDimension = 4, igDiametricDim = 4,
        igRadialDimension = 5, igRadialDim = 5,
        igRadialDiameterDimension = 6, igRadialDiameterDimType = 6,
        igSymmetricDiameterDimension = 7,
        igAngularDimension = 8, igAngularDim = 8, igAngular = 8,
        igArcLengthDimension = 9,
        igArcAngleDimension = 10,
        igOrdinateLinearDimType = 11, igDimTypeCoordinate = 11,
        igOrdinateAngularDimType = 12, igDimTypeAngularCoordinate = 12,
        igOrdinateParallelDimType = 13,
        igOrdinateRadialDimType = 14,
        igThicknessDimension = 15,
        igAngular3PointsDim = 16
    }

    public enum DimDispTypeConstants
    {
        igDimNominalDisplay = 1, igDimDispNominal = 1, igNominalDimension = 1,
        igDimToleranceDisplay = 2, igDimDispTolerance = 2, igTolerance = 2,
        igDimUnitToleranceDisplay = 3, igDimDispUnitTolerance = 3, igUnitTolerance = 3,
        igDimAlphaUnitToleranceDisplay = 4,
        igDimDispLimits = 5, igLimits = 5,
        igDimBasicDisplay = 6, igDimDispBasic = 6, igBasicDimension = 6,
        igDimReferenceDisplay = 7, igDimDispReference = 7, igReferenceDimension = 7,
        igDimHoleCalloutDisplay = 8, igHoleCallout = 8,
        igDimRepeatCountDisplay = 9,
        igDimClassDisplay = 10, igClassOfFit = 10, igDimDispClassFit = 10,
        igDimClassToleranceDisplay = 11, igClassAndToleranceDisplay = 11, igClassAndTolerance = 11, igDimDispClassTolerance = 11,
        igDimClassLimitDisplay = 12, igClassAndLimits = 12, igDimDispClassLimits = 12,
        igDimFitDisplay = 13, igHoleShaft = 13, igDimDispHoleShaft = 13,
        igDimFitToleranceDisplay = 14, igHoleShaftAndTolerances = 14, igDimDispHoleShaftTolerance = 14,
        igDimFitLimitDisplay = 15,
        igHoleShaftTolerancesOnly = 16, igDimDispHoleShaftTolerancesOnly = 16,
        igBlank = 17, igDimDispBlank = 17,
        igDimDispDiamondWithTolerance = 18,
        igDimDispTolStackUp = 19
    }

    public enum SegEndConstants
    {
        igLineStart = 1, igLineEnd = 2,
        igLineEndA = 1, igLineEndB = 2
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00000001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Dimension
    {
        string Name { get; set; }
        DimTypeConstants DimensionType { get; }
        ObjectType Type { get; }
        double Value { get; }
        DimDispTypeConstants DisplayType { get; set; }
        string PrimaryUpperTolerance { get; set; }
        string PrimaryLowerTolerance { get; set; }
        bool UseStandardLimitAndFitTolerance { get; set; }
        object Parent { get; }
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00000002"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Dimensions : IEnumerable
    {
        int Count { get; }
        Dimension Item(object Index);
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00000003"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Line2d
    {
        string Name { get; set; }
        ObjectType Type { get; }
        object Parent { get; }
        double Length { get; }
        void GetStartPoint(out double x, out double y);
        void GetEndPoint(out double x, out double y);
        void SetStartPoint(double x, double y);
        void SetEndPoint(double x, double y);
        void Delete();
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00000004"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Lines2d : IEnumerable
    {
        int Count { get; }
        Line2d Item(object Index);
        Line2d AddBy2Points(double x1, double y1, double x2, double y2);
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00000005"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Arc2d
    {
        string Name { get; set; }
        ObjectType Type { get; }
        object Parent { get; }
        double Radius { get; }
        double StartAngle { get; }
        double SweepAngle { get; }
        void GetCenterPoint(out double x, out double y);
        void GetStartPoint(out double x, out double y);
        void GetEndPoint(out double x, out double y);
        void Delete();
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00000006"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Arcs2d : IEnumerable
    {
        int Count { get; }
        Arc2d Item(object Index);
        Arc2d AddByCenterStartEnd(double xCenter, double yCenter, double xStart, double yStart, double xEnd, double yEnd);
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00000007"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Circle2d
    {
        string Name { get; set; }
        ObjectType Type { get; }
        object Parent { get; }
        double Radius { get; }
        double Circumference { get; }
        void GetCenterPoint(out double x, out double y);
        void Delete();
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00000008"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Circles2d : IEnumerable
    {
        int Count { get; }
        Circle2d Item(object Index);
        Circle2d AddByCenterRadius(double x, double y, double Radius);
    }
}
