/*
 * Looks up thread data for a hole diameter in a semicolon-separated table file. Each query opens
 * HolesFileName again with a CsvReader set up for the chosen MeasureSystem, scans every record and
 * matches column 0 against the diameter through DiameterMatch. The reader is disposed before the
 * query returns. The reader lives in a shared field for the length of one call, so calls on one
 * instance must not overlap.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Globalization;
using LumenWorks.Framework.IO.Csv;

namespace VALRETIA.SolidEdge.Basic
{
    public class clsSEHoles
    {
        /// <summary>
        /// Holds the reader during a single query only; it is set back to null on every exit path.
        /// </summary>
        private CsvReader _csv;
        public clsSEHoles()
        {

        }
        public enum MeasureSystemType
        {
            Metric = 0,
            Inch

        }
        public string HolesFileName { get; set; }
        public MeasureSystemType MeasureSystem { get; set; }
        /// <summary>
        /// Returns column 3 of every matching record, in file order and with duplicates. It returns
        /// null when the table does not have exactly five fields or the measure system is neither
        /// value. A null HolesFileName or a missing file throws from the StreamReader.
        /// </summary>
        public List<string> GetThreads(double Diameter)
        {
            if (MeasureSystem == MeasureSystemType.Metric)
            { _csv = new CsvReader(new StreamReader(this.HolesFileName), false, ';', '\x0014', '\x0014', '\\', ValueTrimmingOptions.UnquotedOnly ^ ValueTrimmingOptions.QuotedOnly, "BeginMetric", "EndMetric"); }
            else if (MeasureSystem == MeasureSystemType.Inch)
            { _csv = new CsvReader(new StreamReader(this.HolesFileName), false, ';', '\x0014', '\x0014', '\\', ValueTrimmingOptions.UnquotedOnly ^ ValueTrimmingOptions.QuotedOnly, "BeginInch", "EndInch"); }
            else { _csv?.Dispose(); _csv = null; return null; }
            try
            {
            // Five fields are required because the loops index fields 0, 3 and 4.
            if (_csv.FieldCount == 5)
            {
                List<string> LTypes = new List<string>();
                while (_csv.ReadNextRecord())
                { if (this.DiameterMatch(Diameter, _csv[0])) LTypes.Add(_csv[3]); }
                _csv.Dispose(); _csv = null;
                return LTypes;
            }
            else { _csv.Dispose(); _csv = null; return null; }
            }
            finally { if (_csv != null) { _csv.Dispose(); _csv = null; } }
        }
        /// <summary>
        /// Like GetThreads, but returns column 4 with each distinct value once, in first-seen
        /// order; e.g. classes "6H", "6g", "6H" give "6H", "6g".
        /// </summary>
        public List<string> GetThreadClasses(double Diameter)
        {
            if (this.MeasureSystem == MeasureSystemType.Metric)
            { _csv = new CsvReader(new StreamReader(this.HolesFileName), false, ';', '\x0014', '\x0014', '\\', ValueTrimmingOptions.UnquotedOnly ^ ValueTrimmingOptions.QuotedOnly, "BeginMetric", "EndMetric"); }
            else if (this.MeasureSystem == MeasureSystemType.Inch)
            { _csv = new CsvReader(new StreamReader(this.HolesFileName), false, ';', '\x0014', '\x0014', '\\', ValueTrimmingOptions.UnquotedOnly ^ ValueTrimmingOptions.QuotedOnly, "BeginInch", "EndInch"); }
            else { _csv?.Dispose(); _csv = null; return null; }
            try
            {
            if (_csv.FieldCount == 5)
            {
                List<string> LClass = new List<string>();
                while (_csv.ReadNextRecord())
                {
                    if (this.DiameterMatch(Diameter, _csv[0]) && LClass.IndexOf(_csv[4]) < 0)
                    { LClass.Add(_csv[4]); }
                }
                _csv.Dispose();
                _csv = null;
                return LClass;
            }
            else { _csv.Dispose(); _csv = null; return null; }
            }
            finally { if (_csv != null) { _csv.Dispose(); _csv = null; } }

        }
        /// <summary>
        /// True when the field parses as a number within 0.00001 of the search value, e.g.
        /// "10.000001" matches 10; text that does not parse never matches.
        /// </summary>
        private bool DiameterMatch(double SearchDiameter, string TableField)
        {
            CultureInfo myCi = new CultureInfo("");
            double result;
            if (double.TryParse(TableField, NumberStyles.Float, myCi, out result))
            {
                if (Math.Abs(result - SearchDiameter) < 0.00001) return true;
                else return false;
            }
            return false;

        }
    }
}
