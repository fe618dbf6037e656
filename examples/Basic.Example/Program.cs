// Example of 011 (VALRETIA.SolidEdge.Basic): threads and thread classes of a hole diameter from the
// holes file, and dimension info, tolerances and fit limits of the dimensions of a stand-in draft,
// with the fit-class file. Prints what the library computes.
namespace BasicExample
{
    using System;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using VALRETIA.SolidEdge.Basic;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;

    internal static class Program
    {
        private static int Main(string[] args)
        {
            System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            string holes = Path.Combine(dir, "Preferences", "Holes.csv");
            string fits = Path.Combine(dir, "Preferences", "FitClasses.txt");
            string draft = args.Length > 0 ? args[0] : Path.Combine(dir, "Data", "fits.dft");

            Console.WriteLine("== clsSEHoles: " + holes);
            var h = new clsSEHoles { HolesFileName = holes };
            foreach (var q in new[] { Tuple.Create(clsSEHoles.MeasureSystemType.Metric, 10.0), Tuple.Create(clsSEHoles.MeasureSystemType.Metric, 6.0),
                                      Tuple.Create(clsSEHoles.MeasureSystemType.Metric, 7.0), Tuple.Create(clsSEHoles.MeasureSystemType.Inch, 0.25) })
            {
                h.MeasureSystem = q.Item1;
                Console.WriteLine("{0} {1}: threads [{2}], classes [{3}]", q.Item1, q.Item2,
                    string.Join(", ", h.GetThreads(q.Item2)), string.Join(", ", h.GetThreadClasses(q.Item2)));
            }

            SEDimInfo.ValueDecimals = 3;
            SEDimInfo.ShowTrailingZeros = true;
            SEDimTolInfo.SEClassesFile = SEDimToleranceInfo.SEClassesFile = fits;
            SEDimTolInfo.ToleranceDecimals = SEDimToleranceInfo.ToleranceDecimals = 3;
            SEDimTolInfo.LimitDecimals = SEDimToleranceInfo.LimitDecimals = 3;

            Console.WriteLine();
            Console.WriteLine("== dimensions of " + draft + " (fit classes: " + Path.GetFileName(fits) + ")");
            var doc = (SEStandIn.DraftDocument)new SEStandIn.Application().Open(draft);
            foreach (FS.Dimension d in doc.ActiveSheet.Dimensions)
            {
                var info = new SEDimInfo(d, true);
                Console.WriteLine("{0}: {1}", info.Name, info);
                Console.WriteLine("  SEDimInfo: display name {0}, system name {1}, variable table {2}, angular {3}, driving {4}, error {5}, displayed text '{6}' (valid {7})",
                    info.DisplayName, info.SystemName, info.VarTableName, info.IsAngular, info.IsDriving, info.DimError, info.DimValueDisplayed, info.ValidDisplayedValue);
                foreach (var mode in new[] { SEDimTolInfo.ToleranceClassReadMode.ReadTolOrHole, SEDimTolInfo.ToleranceClassReadMode.ReadShaft })
                {
                    var t = new SEDimTolInfo(d, false, mode);
                    if (!t.HasClass && !t.HasTolerance && !t.HasHoleShaftClass) { Console.WriteLine("  SEDimTolInfo: no tolerance"); break; }
                    Console.WriteLine("  SEDimTolInfo ({0}): class '{1}' tolerance {2}/{3} limits {4} .. {5}{6}", mode, t.Class,
                        t.UpperTolString, t.LowerTolString, t.LowerLimitString, t.UpperLimitString, t.TolError ? " error: " + t.TolErrorMessage : "");
                    if (!t.HasHoleShaftClass) break;
                }
                foreach (var mode in new[] { SEDimToleranceInfo.ToleranceClassReadMode.ReadTolOrHole, SEDimToleranceInfo.ToleranceClassReadMode.ReadShaft })
                {
                    var t = new SEDimToleranceInfo(d, false, mode);
                    if (!t.HasClass && !t.HasTolerance && !t.HasHoleShaftClass) { Console.WriteLine("  SEDimToleranceInfo: {0} {1}, no tolerance", t.DimValueString, t.UnitName); break; }
                    Console.WriteLine("  SEDimToleranceInfo ({0}): {1} {2} class '{3}' tolerance {4}/{5} limits {6} .. {7} {2}{8}", mode, t.DimValueString, t.UnitName, t.Class,
                        t.UpperTolString, t.LowerTolString, t.LowerLimitString, t.UpperLimitString, t.TolError ? " error: " + t.TolErrorMessage : "");
                    if (!t.HasHoleShaftClass) break;
                }
            }
            return 0;
        }
    }
}
