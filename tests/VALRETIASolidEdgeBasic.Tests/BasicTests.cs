namespace VALRETIASolidEdgeBasic.Tests
{
    using System;
    using System.IO;
    using VALRETIA.SolidEdge.Basic;
    using Xunit;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;

    public class HolesTests
    {
        /// <summary>
        /// Resolved from the base directory, so the Data folder must be copied to the build output.
        /// </summary>
        private static readonly string File = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "holes.csv");

        [Fact]
        public void ReadsOnlyTheLinesOfTheChosenSection()
        {
            // Metric and then Inch on the same instance give different lists, so GetThreads
            // follows the current MeasureSystem on every call.
            var h = new clsSEHoles { HolesFileName = File, MeasureSystem = clsSEHoles.MeasureSystemType.Metric };
            Assert.Equal(new[] { "M10", "M10x1" }, h.GetThreads(10));
            Assert.Equal(new[] { "6H" }, h.GetThreadClasses(10));
            h.MeasureSystem = clsSEHoles.MeasureSystemType.Inch;
            Assert.Equal(new[] { "No.10-24 UNC" }, h.GetThreads(10));
        }

        [Fact]
        public void AnUnknownMeasureSystemGivesNoList()
        {
            // The cast forces 7 into the enum; both lookups are expected to return null, not an
            // empty array.
            var h = new clsSEHoles { HolesFileName = File, MeasureSystem = (clsSEHoles.MeasureSystemType)7 };
            Assert.Null(h.GetThreads(10));
            Assert.Null(h.GetThreadClasses(10));
        }
    }

    public class FitTests
    {
        public FitTests()
        {
            // Both readers keep the fit file in a static field, so each test's constructor sets it
            // again before use.
            SEDimTolInfo.SEClassesFile = SEDimToleranceInfo.SEClassesFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "fits.txt");
        }

        private static SEStandIn.Dimension Fit(double metres, FS.DimDispTypeConstants display, string cls)
        {
            var d = new SEStandIn.Dimension { DimensionType = FS.DimTypeConstants.igDiametricDim, Value = metres, DisplayType = display, UseStandardLimitAndFitTolerance = true };
            d.PrimaryToleranceSymbol = cls;
            return d;
        }

        [Fact]
        public void TheRangeIncludesItsUpperSize()
        {
            // 0.030 m reads as 30 mm, and H7 gives limits from 30.0 to 30.021 in millimetres. At
            // 30.5 mm the expected upper limit is 30.525, which is 0.025 over the size.
            var at30 = new SEDimTolInfo(Fit(0.030, FS.DimDispTypeConstants.igClassOfFit, "H7"), false);
            Assert.Equal(30.021, at30.UpperLimit, 9);
            Assert.Equal(30.0, at30.LowerLimit, 9);
            var over30 = new SEDimTolInfo(Fit(0.0305, FS.DimDispTypeConstants.igClassOfFit, "H7"), false);
            Assert.Equal(30.525, over30.UpperLimit, 9);
        }

        [Fact]
        public void AHoleShaftFitReadsTheShaftClassOnRequest()
        {
            var d = Fit(0.025, FS.DimDispTypeConstants.igHoleShaft, "");
            d.HoleClassString = "H7";
            d.ShaftClassString = "g6";
            // ReadShaft takes the class from ShaftClassString, so the g6 limits come back in
            // metres: 25 mm minus 0.007 mm gives 0.024993, and minus 0.020 mm gives 0.02498.
            var shaft = new SEDimToleranceInfo(d, false, SEDimToleranceInfo.ToleranceClassReadMode.ReadShaft);
            Assert.Equal("g6", shaft.Class);
            Assert.Equal(0.024993, shaft.UpperLimit, 9);
            Assert.Equal(0.02498, shaft.LowerLimit, 9);
        }

        /// <summary>The style's units name the unit and convert the tolerance (given in them) to the limit in metres or radians.</summary>
        [Theory]
        [InlineData(FS.DimTypeConstants.igLinearDimension, 0.0254, FS.DimLinearUnitConstants.igFractionalInches, FS.DimAngularUnitConstants.igDegrees, "in", 0.0381)]
        [InlineData(FS.DimTypeConstants.igAngularDimension, Math.PI / 2, FS.DimLinearUnitConstants.igMillimeters, FS.DimAngularUnitConstants.igRadians, "rad", Math.PI / 2 + 0.5)]
        [InlineData(FS.DimTypeConstants.igAngularDimension, Math.PI / 2, FS.DimLinearUnitConstants.igMillimeters, FS.DimAngularUnitConstants.igGrads, "grad", Math.PI / 2 + Math.PI / 400)]
        public void DisplayUnitsScaleTheValueAndNameTheUnit(FS.DimTypeConstants type, double value, FS.DimLinearUnitConstants lin, FS.DimAngularUnitConstants ang, string unit, double upper)
        {
            // Tolerances are given in the style's units. A tolerance of +0.5 in is 0.0127 m, so
            // the upper limit is 0.0254 + 0.0127 = 0.0381. A tolerance of 0.5 grad is π/400 rad.
            var d = new SEStandIn.Dimension { DimensionType = type, Value = value, DisplayType = FS.DimDispTypeConstants.igDimDispTolerance, PrimaryUpperTolerance = "+0.5", PrimaryLowerTolerance = "-0.5" };
            ((SEStandIn.DimStyle)d.Style).PrimaryUnits = lin;
            ((SEStandIn.DimStyle)d.Style).AngularUnits = ang;
            var t = new SEDimToleranceInfo(d, false);
            Assert.Equal(unit, t.UnitName);
            Assert.Equal(upper, t.UpperLimit, 9);
        }

        [Fact]
        public void AUnitToleranceWithItsUnitTextIsRead()
        {
            // Static on both readers, so unit tolerances stay enabled for any test that runs later
            // in the process.
            SEDimTolInfo.ProcessUnitTolerances = SEDimToleranceInfo.ProcessUnitTolerances = true;
            var d = new SEStandIn.Dimension { DimensionType = FS.DimTypeConstants.igLinearDimension, Value = 0.05, DisplayType = FS.DimDispTypeConstants.igDimDispUnitTolerance, PrimaryUpperTolerance = "+0.1 mm", PrimaryLowerTolerance = "-0.2 mm" };
            var tol = new SEDimToleranceInfo(d, false);
            Assert.False(tol.TolError, tol.TolErrorMessage);
            // Taking -0.2 mm from 50 mm gives 0.0498 m. The older reader reports the upper limit
            // in millimetres as 50.1.
            Assert.Equal(0.0498, tol.LowerLimit, 9);
            var old = new SEDimTolInfo(d, false);
            Assert.False(old.TolError, old.TolErrorMessage);
            Assert.Equal(50.1, old.UpperLimit, 9);
        }

        [Fact]
        public void ATolerancesReadingThatFailsIsAnError()
        {
            // No upper or lower tolerance text is set, so reading the tolerances is expected to
            // fail.
            var d = Fit(0.025, FS.DimDispTypeConstants.igDimDispTolerance, "");
            Assert.True(new SEDimToleranceInfo(d, false).TolError);
        }

        [Fact]
        public void AClassMissingFromTheFileIsAnError()
        {
            // Z9 is expected to be absent from fits.txt, and that case yields the fixed message
            // asserted below.
            var t = new SEDimTolInfo(Fit(0.025, FS.DimDispTypeConstants.igClassOfFit, "Z9"), false);
            Assert.True(t.TolError);
            Assert.Equal("Undefined Tolerances", t.TolErrorMessage);
        }
    }
}
