// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// Draft documents: sheets holding 2D lines, arcs, circles, dimensions and drawing views (whose own
// elements lie in view coordinates: sheet point = view origin + scale * view point). What a tool
// draws into a view goes onto the view's own sheet (DrawingView.Sheet, "viewsheet" lines), in view
// coordinates.
namespace SEStandIn
{
    using System;
    using System.Linq;
    using FD = SolidEdgeDraft_VALRETIA;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;
    using FW = SolidEdgeFramework_VALRETIA;

    [DocKind("draft")]
    public partial class DraftDocument : Document, FD.DraftDocument
    {
        private Sheet _active;

        public override FW.DocumentTypeConstants Type { get { return FW.DocumentTypeConstants.igDraftDocument; } }
        internal override string Environment { get { return "Detail"; } }
        public override string EnvironmentCatid { get { return "{08244193-B78D-11D2-9216-00C04F79BE98}"; } }
        internal override Container LocateRoot { get { return _active; } }

        public FD.Sheet ActiveSheet { get { return _active; } }
        public FD.Sheets Sheets { get { return new Sheets(this); } }

        internal void ActivateSheet(Sheet s) { _active = s; }

        internal override void Loaded()
        {
            if (_active == null) _active = Of<Sheet>().FirstOrDefault() ?? Add(new Sheet());
        }
    }

    public class Sheets : ElementList<Sheet>, FD.Sheets
    {
        internal Sheets(Container c) : base(c) { }
        public FD.Sheet Item(object Index) { return ItemOf(Index); }
    }

    [Kind("sheet", Level = 1)]
    public partial class Sheet : Container, FD.Sheet
    {
        public FD.SheetSectionTypeConstants SectionType { get; set; } = FD.SheetSectionTypeConstants.igWorkingSection;
        public FS.Lines2d Lines2d { get { return new Lines2d(this); } }
        public FS.Arcs2d Arcs2d { get { return new Arcs2d(this); } }
        public FS.Circles2d Circles2d { get { return new Circles2d(this); } }
        public FS.Dimensions Dimensions { get { return new Dimensions(this); } }
        public FD.DrawingViews DrawingViews { get { return new DrawingViews(this); } }

        public void Activate() { ((DraftDocument)OwnerDocument).ActivateSheet(this); }

        internal override void Read(Fields f)
        {
            SectionType = f.Enum("section", FD.SheetSectionTypeConstants.igWorkingSection);
            if (f.Bool("active")) ((DraftDocument)Owner).ActivateSheet(this);
        }

        internal override void Write(Fields f)
        {
            if (SectionType != FD.SheetSectionTypeConstants.igWorkingSection) f.Set("section", SectionType);
            if (((DraftDocument)OwnerDocument).ActiveSheet == this) f.Set("active", true);
        }
    }

    [Kind("view", Level = 2)]
    public partial class DrawingView : Container, FD.DrawingView
    {
        public double OriginX { get; set; }
        public double OriginY { get; set; }
        public double ScaleFactor { get; set; } = 1.0;
        public FW.ObjectType Type { get { return FW.ObjectType.igDrawingViewObject; } }
        /// <summary>The view's own sheet (a draft section unless the file says otherwise).</summary>
        public FD.Sheet Sheet
        {
            get { return Of<ViewSheet>().FirstOrDefault() ?? Add(new ViewSheet { SectionType = FD.SheetSectionTypeConstants.igDraftSection }); }
        }
        public int UpdateCount { get; private set; }
        /// <summary>
        /// Update only counts calls in this stub and leaves the view's elements as they are, unlike
        /// Solid Edge, where it recomputes the drawing view from its model.
        /// </summary>
        public void Update() { UpdateCount++; }

        internal override double Scale { get { return ScaleFactor; } }
        internal override void ToOwner(double x, double y, out double ox, out double oy) { ox = OriginX + ScaleFactor * x; oy = OriginY + ScaleFactor * y; }
        internal override void FromOwner(double ox, double oy, out double x, out double y) { x = (ox - OriginX) / ScaleFactor; y = (oy - OriginY) / ScaleFactor; }

        public void ViewToSheet(double xView, double yView, out double xSheet, out double ySheet) { ToOwner(xView, yView, out xSheet, out ySheet); }
        public void SheetToView(double xSheet, double ySheet, out double xView, out double yView) { FromOwner(xSheet, ySheet, out xView, out yView); }

        internal override void Read(Fields f) { OriginX = f.Num("x"); OriginY = f.Num("y"); ScaleFactor = f.Num("scale", 1.0); }
        internal override void Write(Fields f) { f.Set("x", OriginX).Set("y", OriginY).Set("scale", ScaleFactor); }
    }

    /// <summary>The 2D sheet of a drawing view: its elements lie in view coordinates.</summary>
    [Kind("viewsheet", Level = 3)]
    public partial class ViewSheet : Sheet
    {
        internal override bool Saved { get { return Elements.Count > 0; } }
    }

    public class DrawingViews : ElementList<DrawingView>, FD.DrawingViews
    {
        internal DrawingViews(Container c) : base(c) { }
        public FD.DrawingView Item(object Index) { return ItemOf(Index); }
    }

    /// <summary>Geometry shared by straight segments (sheet lines and drawing-view lines).</summary>
    public abstract class Segment : Element
    {
        public double X1 { get; set; }
        public double Y1 { get; set; }
        public double X2 { get; set; }
        public double Y2 { get; set; }

        public void GetStartPoint(out double x, out double y) { x = X1; y = Y1; }
        public void GetEndPoint(out double x, out double y) { x = X2; y = Y2; }
        public void SetStartPoint(double x, double y) { X1 = x; Y1 = y; }
        public void SetEndPoint(double x, double y) { X2 = x; Y2 = y; }
        public double Length { get { return Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)); } }

        internal override double Distance(double x, double y) { return Geometry.SegmentDistance(x, y, X1, Y1, X2, Y2); }
        internal override void Read(Fields f) { X1 = f.Num("x1"); Y1 = f.Num("y1"); X2 = f.Num("x2"); Y2 = f.Num("y2"); }
        internal override void Write(Fields f) { f.Set("x1", X1).Set("y1", Y1).Set("x2", X2).Set("y2", Y2); }
    }

    [Kind("line")]
    public partial class Line2d : Segment, FS.Line2d
    {
        public FW.ObjectType Type { get { return FW.ObjectType.igLine2d; } }
        internal override int[] LocateFilters { get { return new[] { 1 }; } }
    }

    public class Lines2d : ElementList<Line2d>, FS.Lines2d
    {
        internal Lines2d(Container c) : base(c) { }
        public FS.Line2d Item(object Index) { return ItemOf(Index); }

        public FS.Line2d AddBy2Points(double x1, double y1, double x2, double y2)
        {
            return Holder.Add(new Line2d { X1 = x1, Y1 = y1, X2 = x2, Y2 = y2 });
        }
    }

    [Kind("dvline")]
    public partial class DVLine2d : Segment, FD.DVLine2d
    {
        public FW.ObjectType Type { get { return FW.ObjectType.igDVLine2d; } }
        public FD.DrawingView DrawingView { get { return (DrawingView)Owner; } }
        internal override int[] LocateFilters { get { return new[] { 1 }; } }
    }

    [Kind("arc")]
    public partial class Arc2d : Element, FS.Arc2d
    {
        public double CenterX { get; set; }
        public double CenterY { get; set; }
        public double Radius { get; set; }
        public double StartAngle { get; set; }
        public double SweepAngle { get; set; }
        public FW.ObjectType Type { get { return FW.ObjectType.igArc2d; } }

        public void GetCenterPoint(out double x, out double y) { x = CenterX; y = CenterY; }
        public void GetStartPoint(out double x, out double y) { x = CenterX + Radius * Math.Cos(StartAngle); y = CenterY + Radius * Math.Sin(StartAngle); }
        public void GetEndPoint(out double x, out double y) { x = CenterX + Radius * Math.Cos(StartAngle + SweepAngle); y = CenterY + Radius * Math.Sin(StartAngle + SweepAngle); }

        internal override int[] LocateFilters { get { return new[] { 1 }; } }
        internal override double Distance(double x, double y) { return Geometry.ArcDistance(x, y, CenterX, CenterY, Radius, StartAngle, SweepAngle); }
        internal override void Read(Fields f) { CenterX = f.Num("xc"); CenterY = f.Num("yc"); Radius = f.Num("r"); StartAngle = f.Num("start"); SweepAngle = f.Num("sweep"); }
        internal override void Write(Fields f) { f.Set("xc", CenterX).Set("yc", CenterY).Set("r", Radius).Set("start", StartAngle).Set("sweep", SweepAngle); }
    }

    public class Arcs2d : ElementList<Arc2d>, FS.Arcs2d
    {
        internal Arcs2d(Container c) : base(c) { }
        public FS.Arc2d Item(object Index) { return ItemOf(Index); }

        /// <summary>A counter-clockwise arc about the centre from the start point to the end point's direction.</summary>
        public FS.Arc2d AddByCenterStartEnd(double xCenter, double yCenter, double xStart, double yStart, double xEnd, double yEnd)
        {
            double r = Math.Sqrt((xStart - xCenter) * (xStart - xCenter) + (yStart - yCenter) * (yStart - yCenter));
            double a0 = Math.Atan2(yStart - yCenter, xStart - xCenter);
            double a1 = Math.Atan2(yEnd - yCenter, xEnd - xCenter);
            double sweep = a1 - a0;
            while (sweep <= 0) sweep += 2 * Math.PI;
            return Holder.Add(new Arc2d { CenterX = xCenter, CenterY = yCenter, Radius = r, StartAngle = a0, SweepAngle = sweep });
        }
    }

    [Kind("circle")]
    public partial class Circle2d : Element, FS.Circle2d
    {
        public double CenterX { get; set; }
        public double CenterY { get; set; }
        public double Radius { get; set; }
        public double Circumference { get { return 2 * Math.PI * Radius; } }
        public FW.ObjectType Type { get { return FW.ObjectType.igCircle2d; } }

        public void GetCenterPoint(out double x, out double y) { x = CenterX; y = CenterY; }

        internal override int[] LocateFilters { get { return new[] { 1 }; } }
        internal override double Distance(double x, double y) { return Math.Abs(Math.Sqrt((x - CenterX) * (x - CenterX) + (y - CenterY) * (y - CenterY)) - Radius); }
        internal override void Read(Fields f) { CenterX = f.Num("xc"); CenterY = f.Num("yc"); Radius = f.Num("r"); }
        internal override void Write(Fields f) { f.Set("xc", CenterX).Set("yc", CenterY).Set("r", Radius); }
    }

    public class Circles2d : ElementList<Circle2d>, FS.Circles2d
    {
        internal Circles2d(Container c) : base(c) { }
        public FS.Circle2d Item(object Index) { return ItemOf(Index); }
        public FS.Circle2d AddByCenterRadius(double x, double y, double Radius) { return Holder.Add(new Circle2d { CenterX = x, CenterY = y, Radius = Radius }); }
    }

    internal static class Geometry
    {
        internal static double SegmentDistance(double x, double y, double x1, double y1, double x2, double y2)
        {
            double dx = x2 - x1, dy = y2 - y1, len2 = dx * dx + dy * dy;
            double t = len2 == 0 ? 0 : Math.Max(0, Math.Min(1, ((x - x1) * dx + (y - y1) * dy) / len2));
            double px = x1 + t * dx - x, py = y1 + t * dy - y;
            return Math.Sqrt(px * px + py * py);
        }

        internal static double ArcDistance(double x, double y, double xc, double yc, double r, double start, double sweep)
        {
            double a = Math.Atan2(y - yc, x - xc) - start;
            while (a < 0) a += 2 * Math.PI;
            while (a > 2 * Math.PI) a -= 2 * Math.PI;
            if (a <= sweep) return Math.Abs(Math.Sqrt((x - xc) * (x - xc) + (y - yc) * (y - yc)) - r);
            double sx = xc + r * Math.Cos(start), sy = yc + r * Math.Sin(start);
            double ex = xc + r * Math.Cos(start + sweep), ey = yc + r * Math.Sin(start + sweep);
            return Math.Min(Math.Sqrt((x - sx) * (x - sx) + (y - sy) * (y - sy)), Math.Sqrt((x - ex) * (x - ex) + (y - ey) * (y - ey)));
        }
    }
}
