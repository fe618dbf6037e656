namespace VALRETIASolidEdgeBasic.Tests
{
    using System;
    using System.IO;
    using VALRETIA.SolidEdge.Basic;
    using Xunit;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;

    public class HolesTests
    {
        private static readonly string File = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "holes.csv");

        [Fact]
        public void ReadsOnlyTheLinesOfTheChosenSection()
        {
            var h = new clsSEHoles { HolesFileName = File, MeasureSystem = clsSEHoles.MeasureSystemType.Metric };
            Assert.Equal(new[] { "M10", "M10x1" }, h.GetThreads(10));
            Assert.Equal(new[] { "6H" }, h.GetThreadClasses(10));
            h.MeasureSystem = clsSEHoles.MeasureSystemType.Inch;
            Assert.Equal(new[] { "No.10-24 UNC" }, h.GetThreads(10));
        }

        [Fact]
        public void AnUnknownMeasureSystemGivesNoList()
        {
            var h = new clsSEHoles { HolesFileName = File, MeasureSystem = (clsSEHoles.MeasureSystemType)7 };
            Assert.Null(h.GetThreads(10));
            Assert.Null(h.GetThreadClasses(10));
        }
    }

    public class FitTests
    {
        public FitTests()
        {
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
            var shaft = new SEDimToleranceInfo(d, false, SEDimToleranceInfo.ToleranceClassReadMode.ReadShaft);
            Assert.Equal("g6", shaft.Class);
            Assert.Equal(0.024993, shaft.UpperLimit, 9);
            Assert.Equal(0.02498, shaft.LowerLimit, 9);
        }

        [Fact]
        public void AClassMissingFromTheFileIsAnError()
        {
            var t = new SEDimTolInfo(Fit(0.025, FS.DimDispTypeConstants.igClassOfFit, "Z9"), false);
            Assert.True(t.TolError);
            Assert.Equal("Undefined Tolerances", t.TolErrorMessage);
        }
    }
}
