// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// Dimensions on a sheet: type, value (m, or rad for angles), tolerances, display type and the
// position of the dimension line (x1,y1)-(x2,y2) that a pick finds.
namespace SEStandIn
{
    using System;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;
    using FW = SolidEdgeFramework_VALRETIA;

    [Kind("dimension")]
    public partial class Dimension : Element, FS.Dimension
    {
        public FS.DimTypeConstants DimensionType { get; set; } = FS.DimTypeConstants.igLinearDimension;
        public FW.ObjectType Type { get { return FW.ObjectType.igDimension; } }
        public double Value { get; set; }
        public FS.DimDispTypeConstants DisplayType { get; set; } = FS.DimDispTypeConstants.igDimNominalDisplay;
        public string PrimaryUpperTolerance { get; set; } = "0";
        public string PrimaryLowerTolerance { get; set; } = "0";
        public bool UseStandardLimitAndFitTolerance { get; set; }
        public double X1 { get; set; }
        public double Y1 { get; set; }
        public double X2 { get; set; }
        public double Y2 { get; set; }

        /// <summary>The locate filter number that the tools pass for dimensions.</summary>
        public const int LocateDimension = 34;

        internal override int[] LocateFilters { get { return new[] { LocateDimension }; } }
        internal override double Distance(double x, double y) { return Geometry.SegmentDistance(x, y, X1, Y1, X2, Y2); }

        internal override void Read(Fields f)
        {
            DimensionType = f.Enum("type", FS.DimTypeConstants.igLinearDimension);
            X1 = f.Num("x1"); Y1 = f.Num("y1"); X2 = f.Num("x2"); Y2 = f.Num("y2");
            Value = f.Num("value", Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)));
            DisplayType = f.Enum("display", FS.DimDispTypeConstants.igDimNominalDisplay);
            PrimaryUpperTolerance = f.Str("upper", "0");
            PrimaryLowerTolerance = f.Str("lower", "0");
            UseStandardLimitAndFitTolerance = f.Bool("fits");
        }

        internal override void Write(Fields f)
        {
            f.Set("type", DimensionType).Set("value", Value);
            f.Set("x1", X1).Set("y1", Y1).Set("x2", X2).Set("y2", Y2);
            f.Set("display", DisplayType).Set("upper", PrimaryUpperTolerance).Set("lower", PrimaryLowerTolerance);
            f.Set("fits", UseStandardLimitAndFitTolerance);
        }
    }

    public class Dimensions : ElementList<Dimension>, FS.Dimensions
    {
        internal Dimensions(Container c) : base(c) { }
        public FS.Dimension Item(object Index) { return ItemOf(Index); }
    }
}
