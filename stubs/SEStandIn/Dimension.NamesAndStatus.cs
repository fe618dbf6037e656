// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// A dimension's names as the variable table shows them, its solve status, its PMI plane, the
// units of its style and the texts it shows (read by 011, VALRETIA.SolidEdge.Basic).
namespace SEStandIn
{
    using System.Linq;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;

    public partial class Dimension
    {
        /// <summary>The name the user gave (the element's name).</summary>
        public string DisplayName { get { return Name; } }

        /// <summary>The system's own name: "V" and the dimension's number in the document (1, 2, ...).</summary>
        public string SystemName
        {
            get
            {
                var doc = OwnerDocument;
                int n = doc == null ? 0 : doc.AllElements().OfType<Dimension>().TakeWhile(d => d != this).Count();
                return "V" + (n + 1);
            }
        }

        /// <summary>The name in the variable table: the user's name, else the system name.</summary>
        public string VariableTableName { get { return string.IsNullOrEmpty(Name) ? SystemName : Name; } }

        /// <summary>Solve status; the stand-in solves no constraints, so a dimension keeps the status it is given.</summary>
        public FS.DimStatusConstants StatusOfDimension { get; set; } = FS.DimStatusConstants.igDimDriving;

        /// <summary>Draft dimensions lie on no PMI plane (only 3D PMI dimensions do).</summary>
        public object PMIPlane { get { return null; } }
    }
}

namespace SEStandIn
{
    using System.Collections.Generic;
    using System.Globalization;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;

    public partial class Dimension
    {
        /// <summary>
        /// The texts the dimension shows, in the order its display data gives them: the diameter
        /// symbol (on diameter dimensions unless the style suppresses it), the value in the style's
        /// units, then the tolerances (tolerance and limit displays) or the fit classes (class and
        /// hole/shaft displays).
        /// </summary>
        internal List<string> DisplayTexts()
        {
            var style = (DimStyle)Style;
            var texts = new List<string>();
            bool diameter = DimensionType == FS.DimTypeConstants.igDiametricDim || DimensionType == FS.DimTypeConstants.igRadialDiameterDimType
                || DimensionType == FS.DimTypeConstants.igSymmetricDiameterDimension;
            if (diameter && !style.AutoSuppressDiameter) texts.Add("\u2300");
            if (IsAngular) texts.Add(Number(Value * AngularFactor(style.AngularUnits)) + (style.AngularUnits == FS.DimAngularUnitConstants.igDegrees ? "\u00b0" : ""));
            else texts.Add(Number(Value * LinearFactor(style.PrimaryUnits)));
            switch (DisplayType)
            {
                case FS.DimDispTypeConstants.igDimToleranceDisplay:
                case FS.DimDispTypeConstants.igDimUnitToleranceDisplay:
                case FS.DimDispTypeConstants.igDimDispLimits:
                case FS.DimDispTypeConstants.igDimDispTolStackUp:
                    texts.Add(PrimaryUpperTolerance); texts.Add(PrimaryLowerTolerance); break;
                case FS.DimDispTypeConstants.igDimClassDisplay:
                case FS.DimDispTypeConstants.igDimClassToleranceDisplay:
                case FS.DimDispTypeConstants.igDimClassLimitDisplay:
                    texts.Add(PrimaryToleranceSymbol); break;
                case FS.DimDispTypeConstants.igDimFitDisplay:
                case FS.DimDispTypeConstants.igDimFitToleranceDisplay:
                case FS.DimDispTypeConstants.igHoleShaftTolerancesOnly:
                    texts.Add(HoleClassString + "/" + ShaftClassString); break;
            }
            return texts;
        }

        private bool IsAngular
        {
            get
            {
                return DimensionType == FS.DimTypeConstants.igAngularDimension || DimensionType == FS.DimTypeConstants.igArcAngleDimension
                    || DimensionType == FS.DimTypeConstants.igOrdinateAngularDimType;
            }
        }

        private static string Number(double v) { return v.ToString("0.###", CultureInfo.InvariantCulture); }

        private static double LinearFactor(FS.DimLinearUnitConstants u)
        {
            switch (u)
            {
                case FS.DimLinearUnitConstants.igCentimeters: return 100.0;
                case FS.DimLinearUnitConstants.igMeters: return 1.0;
                case FS.DimLinearUnitConstants.igInches: case FS.DimLinearUnitConstants.igFractionalInches: return 1.0 / 0.0254;
                case FS.DimLinearUnitConstants.igFeet: return 1.0 / 0.3048;
                default: return 1000.0;
            }
        }

        private static double AngularFactor(FS.DimAngularUnitConstants u)
        {
            switch (u)
            {
                case FS.DimAngularUnitConstants.igRadians: return 1.0;
                case FS.DimAngularUnitConstants.igGrads: return 200.0 / System.Math.PI;
                default: return 180.0 / System.Math.PI;
            }
        }
    }

    public partial class DimStyle
    {
        public FS.DimLinearUnitConstants PrimaryUnits { get; set; } = FS.DimLinearUnitConstants.igMillimeters;
        public FS.DimLinearUnitConstants PrimaryLinearToleranceUnits { get; set; } = FS.DimLinearUnitConstants.igMillimeters;
        public FS.DimAngularUnitConstants AngularUnits { get; set; } = FS.DimAngularUnitConstants.igDegrees;
        public FS.DimAngularUnitConstants AngularToleranceUnits { get; set; } = FS.DimAngularUnitConstants.igDegrees;
    }

    public partial class DisplayData
    {
        /// <summary>The dimension whose texts these are (set where the display data is made).</summary>
        internal Dimension Dim;

        /// <summary>Text Index of the dimension (see Dimension.DisplayTexts), placed at the middle of the dimension line and turned with it.</summary>
        public void GetTextAtIndex(int Index, ref string Text, ref double x, ref double y, ref double Orientation,
            ref double Value1, ref double Value2, ref double Value3, ref double Value4, ref double Value5, ref double Value6)
        {
            if (Dim == null) throw new System.InvalidOperationException("Display data without its dimension.");
            Text = Dim.DisplayTexts()[Index];
            x = (Dim.X1 + Dim.X2) / 2; y = (Dim.Y1 + Dim.Y2) / 2;
            Orientation = System.Math.Atan2(Dim.Y2 - Dim.Y1, Dim.X2 - Dim.X1);
            Value1 = ((DimStyle)Dim.Style).Height;
            Value2 = Value3 = Value4 = Value5 = Value6 = 0.0;
        }
    }
}
