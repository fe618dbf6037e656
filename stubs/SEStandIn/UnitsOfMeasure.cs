// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// A document's units of measure: distances are entered and shown in millimetres (the draft's
// unit), kept in metres. ParseUnit reads "5", "5 mm", "0,5 cm", "0.2 in" ...; FormatUnit shows a
// distance as "5 mm" (to 0.001 mm). Only distances (igUnitDistance) are handled.
namespace SEStandIn
{
    using System;
    using System.Collections;
    using System.Globalization;
    using System.Text.RegularExpressions;
    using FW = SolidEdgeFramework_VALRETIA;

    public class UnitsOfMeasure : FW.UnitsOfMeasure
    {
        private static readonly Regex Quantity = new Regex(@"^\s*([-+]?(?:\d+(?:[.,]\d*)?|[.,]\d+)(?:[eE][-+]?\d+)?)\s*(mm|cm|m|in|""|ft)?\s*$");
        private readonly Document _doc;

        internal UnitsOfMeasure(Document doc) { _doc = doc; }

        public FW.Application Application { get { return _doc.App; } }
        public object Parent { get { return _doc; } }
        public int Count { get { throw new NotSupportedException("UnitsOfMeasure.Count: not used by the tools"); } }
        public FW.UnitOfMeasure Item(object Index) { throw new NotSupportedException("UnitsOfMeasure.Item: not used by the tools"); }
        public IEnumerator GetEnumerator() { throw new NotSupportedException("UnitsOfMeasure: enumeration not used by the tools"); }

        /// <summary>A distance typed by the user, in metres; without a unit it is in millimetres.</summary>
        public object ParseUnit(int Index, string UnitString)
        {
            CheckDistance(Index);
            Match m = Quantity.Match(UnitString ?? "");
            if (!m.Success) throw new ArgumentException("Not a distance: " + UnitString);
            double value = double.Parse(m.Groups[1].Value.Replace(',', '.'), CultureInfo.InvariantCulture);
            switch (m.Groups[2].Value)
            {
                case "m": return value;
                case "cm": return value / 100.0;
                case "in": case "\"": return value * 0.0254;
                case "ft": return value * 0.3048;
                default: return value / 1000.0;
            }
        }

        /// <summary>A distance in metres as the draft shows it, e.g. 0.005 -> "5 mm".</summary>
        public object FormatUnit(int Index, double Dbus, object PrecisionConstant = null)
        {
            CheckDistance(Index);
            return Math.Round(Dbus * 1000.0, 3).ToString("0.###", CultureInfo.CurrentCulture) + " mm";
        }

        private static void CheckDistance(int index)
        {
            if (index != (int)FW.UnitTypeConstants.igUnitDistance) throw new NotSupportedException("The stand-in's units of measure handle distances only, not unit type " + index);
        }
    }
}
