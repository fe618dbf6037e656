// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// What Welding Beads 2D (013) needs on a draft: the geometry style (colour, width) of each 2D
// element, the extent (Range) of lines, arcs, circles and groups, the arc's orientation, the
// sheet's groups and application, and the document's units of measure. A group is a container
// on a sheet ("group username=... / end"): AddToGroup moves the elements into it, so their Parent
// is the group, as the tool expects of grouped elements.
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using FC = SolidEdgeConstants_VALRETIA;
    using FD = SolidEdgeDraft_VALRETIA;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;
    using FW = SolidEdgeFramework_VALRETIA;

    /// <summary>The display style of one 2D element (kept in memory; colour as an RGB integer, width in m).</summary>
    public class GeometryStyle2d : FS.GeometryStyle2d
    {
        public int LinearColor { get; set; }
        public double Width { get; set; } = 0.00035;
    }

    public partial class Line2d
    {
        private GeometryStyle2d _style;
        public FS.GeometryStyle2d Style { get { return _style ?? (_style = new GeometryStyle2d()); } }
        public void Range(out double x1, out double y1, out double x2, out double y2) { Extent.Of(this, out x1, out y1, out x2, out y2); }
    }

    public partial class Arc2d
    {
        private GeometryStyle2d _style;
        public FS.GeometryStyle2d Style { get { return _style ?? (_style = new GeometryStyle2d()); } }

        /// <summary>The stand-in keeps an arc as a start angle and a signed sweep: positive runs counter-clockwise.</summary>
        public FC.Geom2dOrientationConstants Orientation
        {
            get { return SweepAngle < 0 ? FC.Geom2dOrientationConstants.igGeom2dOrientClockwise : FC.Geom2dOrientationConstants.igGeom2dOrientCounterClockwise; }
        }

        public void Range(out double x1, out double y1, out double x2, out double y2) { Extent.Of(this, out x1, out y1, out x2, out y2); }
    }

    public partial class Circle2d
    {
        private GeometryStyle2d _style;
        public FS.GeometryStyle2d Style { get { return _style ?? (_style = new GeometryStyle2d()); } }
        public void Range(out double x1, out double y1, out double x2, out double y2) { Extent.Of(this, out x1, out y1, out x2, out y2); }
    }

    [Kind("group", Level = 2)]
    public partial class Group : Container, FS.Group
    {
        public string UserDefinedName { get; set; } = "";
        public FW.ObjectType Type { get { return FW.ObjectType.igGroup; } }
        public FS.Arcs2d Arcs2d { get { return new Arcs2d(this); } }

        public void AddToGroup(int Count, object Objects)
        {
            var many = Objects as Array;
            IEnumerable<object> items = many != null ? many.Cast<object>().Take(Count) : new[] { Objects };
            foreach (object o in items)
            {
                var e = o as Element;
                if (e == null) throw new ArgumentException("AddToGroup: not an element of the document: " + o);
                if (e.Owner != null) e.Owner.Elements.Remove(e);
                Add(e);
            }
        }

        public void Range(out double x1, out double y1, out double x2, out double y2) { Extent.Of(this, out x1, out y1, out x2, out y2); }

        internal override void Read(Fields f) { UserDefinedName = f.Str("username", ""); }
        internal override void Write(Fields f) { f.Set("username", UserDefinedName); }
    }

    public class Groups : ElementList<Group>, FS.Groups
    {
        internal Groups(Container c) : base(c) { }
        public FS.Group Item(object Index) { return ItemOf(Index); }
        public FS.Group Add() { return Holder.Add(new Group()); }
    }

    public partial class Sheet
    {
        public FS.Groups Groups { get { return new Groups(this); } }
        public FW.Application Application { get { return OwnerDocument.App; } }
    }

    public partial class DraftDocument
    {
        public FW.UnitsOfMeasure UnitsOfMeasure { get { return new UnitsOfMeasure(this); } }
    }

    /// <summary>The bounding box of 2D elements (owner's coordinates, m).</summary>
    internal static class Extent
    {
        internal static void Of(Element e, out double x1, out double y1, out double x2, out double y2)
        {
            x1 = y1 = double.PositiveInfinity;
            x2 = y2 = double.NegativeInfinity;
            foreach (var p in Points(e))
            {
                x1 = Math.Min(x1, p.Item1); y1 = Math.Min(y1, p.Item2);
                x2 = Math.Max(x2, p.Item1); y2 = Math.Max(y2, p.Item2);
            }
        }

        private static IEnumerable<Tuple<double, double>> Points(Element e)
        {
            var s = e as Segment;
            if (s != null) { yield return Tuple.Create(s.X1, s.Y1); yield return Tuple.Create(s.X2, s.Y2); }
            var c = e as Circle2d;
            if (c != null) { yield return Tuple.Create(c.CenterX - c.Radius, c.CenterY - c.Radius); yield return Tuple.Create(c.CenterX + c.Radius, c.CenterY + c.Radius); }
            var a = e as Arc2d;
            if (a != null)
            {
                double from = Math.Min(a.StartAngle, a.StartAngle + a.SweepAngle), to = Math.Max(a.StartAngle, a.StartAngle + a.SweepAngle);
                yield return Tuple.Create(a.CenterX + a.Radius * Math.Cos(from), a.CenterY + a.Radius * Math.Sin(from));
                yield return Tuple.Create(a.CenterX + a.Radius * Math.Cos(to), a.CenterY + a.Radius * Math.Sin(to));
                // The axis directions (multiples of pi/2) that the sweep passes.
                for (double k = Math.Ceiling(from / (Math.PI / 2)); k * Math.PI / 2 <= to; k++)
                    yield return Tuple.Create(a.CenterX + a.Radius * Math.Cos(k * Math.PI / 2), a.CenterY + a.Radius * Math.Sin(k * Math.PI / 2));
            }
            var g = e as Group;
            if (g != null)
                foreach (var inner in g.Elements)
                    foreach (var p in Points(inner)) yield return p;
        }
    }
}
