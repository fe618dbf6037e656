// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// What a dimension shows besides its value: prefix/suffix/superfix/subfix and override texts,
// inspection frame, tolerance and fit classes, terminator placement, text position, draw order,
// its own style (DimStyle) and its display data (terminators computed from the dimension line).
// The document file keeps these on a "dimformat dim=<dimension name> ..." line next to the
// dimension (only values that differ from the defaults are written).
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;

    public partial class Dimension
    {
        /// <summary>
        /// Keeps each dimension's display settings in a separate DimFormat element, which Format
        /// finds by DimName in the owner or else creates and inserts right after the dimension; the
        /// Dimension properties read and write through it, and BringToFront and Delete move or
        /// remove the dimension and its format together. DimFormat and DimStyle read their fields
        /// from the document line and write back only the values that differ from their defaults,
        /// through Put. DisplayData turns the dimension line and the style into terminator
        /// positions and directions.
        /// </summary>
        private DimFormat _format;

        /// <summary>This dimension's format line: found by name in the owner, else made and placed after the dimension.</summary>
        internal DimFormat Format
        {
            get
            {
                if (_format != null) return _format;
                _format = Owner == null ? null : Owner.Of<DimFormat>().FirstOrDefault(f => f.DimName == Name);
                if (_format == null)
                {
                    _format = new DimFormat { DimName = Name, Name = Name + ".format" };
                    if (Owner != null)
                    {
                        _format.Owner = Owner;
                        Owner.Elements.Insert(Owner.Elements.IndexOf(this) + 1, _format);
                    }
                }
                return _format;
            }
        }

        public FS.DimStyle Style { get { return Format.Style; } }
        public FS.DisplayData GetDisplayData() { return new DisplayData(this); }

        /// <summary>False: terminators inside the projection lines; True: outside.</summary>
        public bool TerminatorPosition { get { return Format.TerminatorPosition; } set { Format.TerminatorPosition = value; } }
        public FS.DimBreakPositionConstants BreakPosition { get { return Format.BreakPosition; } set { Format.BreakPosition = value; } }
        public double BreakDistance { get { return Format.BreakDistance; } set { Format.BreakDistance = value; } }
        public string PrefixString { get { return Format.Prefix; } set { Format.Prefix = value ?? ""; } }
        public string SuffixString { get { return Format.Suffix; } set { Format.Suffix = value ?? ""; } }
        public string SuperfixString { get { return Format.Superfix; } set { Format.Superfix = value ?? ""; } }
        public string SubfixString { get { return Format.Subfix; } set { Format.Subfix = value ?? ""; } }
        public string SubfixString2 { get { return Format.Subfix2; } set { Format.Subfix2 = value ?? ""; } }
        public string OverrideString { get { return Format.Override; } set { Format.Override = value ?? ""; } }
        public bool Inspection { get { return Format.Inspection; } set { Format.Inspection = value; } }
        public string PrimaryToleranceSymbol { get { return Format.ToleranceSymbol; } set { Format.ToleranceSymbol = value ?? ""; } }
        public string HoleClassString { get { return Format.HoleClass; } set { Format.HoleClass = value ?? ""; } }
        public string ShaftClassString { get { return Format.ShaftClass; } set { Format.ShaftClass = value ?? ""; } }

        /// <summary>Draws the dimension last (on top of the other elements of its sheet).</summary>
        public void BringToFront()
        {
            if (Owner == null) return;
            var f = Format;
            Owner.Elements.Remove(this);
            Owner.Elements.Remove(f);
            Owner.Elements.Add(this);
            Owner.Elements.Add(f);
        }

        public override void Delete()
        {
            var f = _format ?? (Owner == null ? null : Owner.Of<DimFormat>().FirstOrDefault(x => x.DimName == Name));
            if (f != null) f.Delete();
            base.Delete();
        }
    }

    /// <summary>The texts, placement and style of one dimension (its line in the document file).</summary>
    [Kind("dimformat")]
    public class DimFormat : Element
    {
        internal string DimName = "";
        internal string Prefix = "", Suffix = "", Superfix = "", Subfix = "", Subfix2 = "", Override = "";
        internal string ToleranceSymbol = "", HoleClass = "", ShaftClass = "";
        internal bool Inspection, TerminatorPosition;
        internal FS.DimBreakPositionConstants BreakPosition = FS.DimBreakPositionConstants.igMidText;
        internal double BreakDistance;
        internal readonly DimStyle Style = new DimStyle();

        internal override void Read(Fields f)
        {
            DimName = f.Str("dim");
            Prefix = f.Str("prefix"); Suffix = f.Str("suffix"); Superfix = f.Str("superfix");
            Subfix = f.Str("subfix"); Subfix2 = f.Str("subfix2"); Override = f.Str("override");
            ToleranceSymbol = f.Str("tolsymbol"); HoleClass = f.Str("holeclass"); ShaftClass = f.Str("shaftclass");
            Inspection = f.Bool("inspection"); TerminatorPosition = f.Bool("outside");
            BreakPosition = f.Enum("breakpos", FS.DimBreakPositionConstants.igMidText);
            BreakDistance = f.Num("breakdist");
            Style.Read(f);
        }

        internal override void Write(Fields f)
        {
            f.Set("dim", DimName);
            Put(f, "prefix", Prefix, ""); Put(f, "suffix", Suffix, ""); Put(f, "superfix", Superfix, "");
            Put(f, "subfix", Subfix, ""); Put(f, "subfix2", Subfix2, ""); Put(f, "override", Override, "");
            Put(f, "tolsymbol", ToleranceSymbol, ""); Put(f, "holeclass", HoleClass, ""); Put(f, "shaftclass", ShaftClass, "");
            Put(f, "inspection", Inspection, false); Put(f, "outside", TerminatorPosition, false);
            Put(f, "breakpos", BreakPosition, FS.DimBreakPositionConstants.igMidText); Put(f, "breakdist", BreakDistance, 0.0);
            Style.Write(f);
        }

        internal static void Put(Fields f, string key, object value, object fallback)
        {
            if (!Equals(value, fallback)) f.Set(key, value);
        }
    }

    /// <summary>A dimension's own style (terminators, projection lines, text).</summary>
    public partial class DimStyle : FS.DimStyle
    {
        public FS.DimTermDisplayTypeConstants TerminatorDisplay { get; set; }
        public FS.DimProjDisplayTypeConstants ProjectionLineDisplay { get; set; }
        public FS.DimTermTypeConstants OriginTerminatorType { get; set; } = FS.DimTermTypeConstants.igTermArrow;
        public FS.DimTermTypeConstants TerminatorType { get; set; } = FS.DimTermTypeConstants.igTermArrow;
        public FS.DimTextOrientationConstants TextOrientation { get; set; }
        public bool LineConnect { get; set; }
        /// <summary>Text height (m).</summary>
        public double Height { get; set; } = 0.0035;
        public bool TextAutoFillBackground { get; set; }
        public bool AutoSuppressDiameter { get; set; }
        public bool SuppressSymmetricDiameterSymbol { get; set; }
        public FS.DimSymbolPositionConstants SymbolPosition { get; set; }
        public FS.DimNTSTypeConstants NTSSymbol { get; set; }

        internal void Read(Fields f)
        {
            TerminatorDisplay = f.Enum("termdisplay", FS.DimTermDisplayTypeConstants.igTermDisp_None);
            ProjectionLineDisplay = f.Enum("projdisplay", FS.DimProjDisplayTypeConstants.igProjDisp_NoProjection);
            OriginTerminatorType = f.Enum("originterm", FS.DimTermTypeConstants.igTermArrow);
            TerminatorType = f.Enum("term", FS.DimTermTypeConstants.igTermArrow);
            TextOrientation = f.Enum("textorient", FS.DimTextOrientationConstants.igDimTextOrientationHorizontal);
            LineConnect = f.Bool("lineconnect");
            Height = f.Num("height", 0.0035);
            TextAutoFillBackground = f.Bool("fillbackground");
            AutoSuppressDiameter = f.Bool("suppressdiameter");
            SuppressSymmetricDiameterSymbol = f.Bool("suppresssymdiameter");
            SymbolPosition = f.Enum("symbolpos", FS.DimSymbolPositionConstants.igDimSymbolPositionStandard);
            NTSSymbol = f.Enum("nts", FS.DimNTSTypeConstants.igDimNTSNone);
        }

        internal void Write(Fields f)
        {
            DimFormat.Put(f, "termdisplay", TerminatorDisplay, FS.DimTermDisplayTypeConstants.igTermDisp_None);
            DimFormat.Put(f, "projdisplay", ProjectionLineDisplay, FS.DimProjDisplayTypeConstants.igProjDisp_NoProjection);
            DimFormat.Put(f, "originterm", OriginTerminatorType, FS.DimTermTypeConstants.igTermArrow);
            DimFormat.Put(f, "term", TerminatorType, FS.DimTermTypeConstants.igTermArrow);
            DimFormat.Put(f, "textorient", TextOrientation, FS.DimTextOrientationConstants.igDimTextOrientationHorizontal);
            DimFormat.Put(f, "lineconnect", LineConnect, false);
            DimFormat.Put(f, "height", Height, 0.0035);
            DimFormat.Put(f, "fillbackground", TextAutoFillBackground, false);
            DimFormat.Put(f, "suppressdiameter", AutoSuppressDiameter, false);
            DimFormat.Put(f, "suppresssymdiameter", SuppressSymmetricDiameterSymbol, false);
            DimFormat.Put(f, "symbolpos", SymbolPosition, FS.DimSymbolPositionConstants.igDimSymbolPositionStandard);
            DimFormat.Put(f, "nts", NTSSymbol, FS.DimNTSTypeConstants.igDimNTSNone);
        }
    }

    /// <summary>
    /// What a dimension draws, computed from its dimension line (x1,y1)-(x2,y2): the origin
    /// terminator at (x1,y1) and the other at (x2,y2) (a radius has only the one at the arc,
    /// (x2,y2)). igTermDisp_Right keeps only the origin terminator, igTermDisp_Left only the other.
    /// Each terminator points out along the line, or back in when placed outside.
    /// </summary>
    public partial class DisplayData : FS.DisplayData
    {
        private readonly List<double[]> _terms = new List<double[]>();
        private readonly List<FS.DimTermTypeConstants> _types = new List<FS.DimTermTypeConstants>();
        private readonly bool _outside;

        internal DisplayData(Dimension d)
        {
            Dim = d;
            var style = (DimStyle)d.Style;
            _outside = d.TerminatorPosition;
            double dx = d.X2 - d.X1, dy = d.Y2 - d.Y1, len = Math.Sqrt(dx * dx + dy * dy);
            if (len > 0) { dx /= len; dy /= len; }
            double sign = _outside ? -1.0 : 1.0;
            bool radius = d.DimensionType == FS.DimTypeConstants.igRadialDimension;
            if (!radius && style.TerminatorDisplay != FS.DimTermDisplayTypeConstants.igTermDisp_Left)
                Add(style.OriginTerminatorType, d.X1, d.Y1, -dx * sign, -dy * sign);
            if (radius || style.TerminatorDisplay != FS.DimTermDisplayTypeConstants.igTermDisp_Right)
                Add(style.TerminatorType, d.X2, d.Y2, dx * sign, dy * sign);
        }

        private void Add(FS.DimTermTypeConstants type, double x, double y, double ux, double uy)
        {
            _types.Add(type);
            _terms.Add(new[] { x, y, ux, uy });
        }

        public int GetTerminatorCount() { return _terms.Count; }

        public void GetTerminatorAtIndex(int Index, out FS.DimTermTypeConstants TerminatorType, out bool Flag, out double x, out double y, out double z,
            out double Value1, out double Value2, out double Value3, out double Value4, out double Value5, out double Value6, out double Value7)
        {
            double[] t = _terms[Index];
            TerminatorType = _types[Index];
            Flag = _outside;
            x = t[0]; y = t[1]; z = 0.0;
            Value1 = t[2]; Value2 = t[3]; Value3 = 0.0;
            Value4 = Value5 = Value6 = Value7 = 0.0;
        }
    }
}
