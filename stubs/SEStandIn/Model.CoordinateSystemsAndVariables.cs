// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// What the 005 library's model classes (SECoordinateSystems, SEAttributes, SEVariables) read and
// change on part documents, with its document-file lines (lengths in m, vectors as x,y,z):
//   coordsys name=Base origin=0,0,0 x=1,0,0 y=0,1,0 [size=0.05]
//       a coordinate system: Plane(XY|YZ|ZX) is the reference plane spanned by two of its axes
//       (the square size x size from the origin along them), Axis(1|2|3) its axis
//   face name=Top type=circularplane|plane|cylinder origin=.. normal=.. u=.. [radius=..] [size=..]
//       a face of the body: a plane through origin with its normal and in-plane direction u, or a
//       cylinder about the axis (origin, normal) whose seam lies along u
//   edge name=BoreTop type=circle center=.. normal=.. radius=.. faces=Top,Bore
//       a circular edge of the body and its two faces (reached as Models(1).Body.Edges)
//   variable name=Length value=0.1 [units=1] [comment=..] [expose=1 exposename=..]
//   attributeset name=<set> [of=<element name>] / attribute name=.. type=double|string value=.. / end
//       the attribute sets of the document (no `of`) or of the named element (a coordinate system)
// Variables.Query finds variables and dimensions by name (case-insensitive, '*' as a wildcard);
// exposing a variable or dimension makes a custom property of its name that holds its value.
// AddByGeometry builds the coordinate system: the element of each axis gives its direction (a
// face perpendicular: its normal; as feature: its direction u), the second is made square to the
// first, the third completes a right-handed system; the origin is the key point (a circle's
// centre) of the origin element, or x, y, z.
namespace SEStandIn
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Text.RegularExpressions;
    using FG = SolidEdgeGeometry_VALRETIA;
    using FP = SolidEdgePart_VALRETIA;
    using FW = SolidEdgeFramework_VALRETIA;

    internal static class V3
    {
        internal static double[] Parse(string s) { var v = s.Split(',').Select(x => double.Parse(x, CultureInfo.InvariantCulture)).ToArray(); if (v.Length != 3) throw new FormatException("vector x,y,z: " + s); return v; }
        internal static string Text(double[] v) { return string.Join(",", v.Select(x => x.ToString("R", CultureInfo.InvariantCulture))); }
        internal static double Dot(double[] a, double[] b) { return a[0] * b[0] + a[1] * b[1] + a[2] * b[2]; }
        internal static double[] Cross(double[] a, double[] b) { return new[] { a[1] * b[2] - a[2] * b[1], a[2] * b[0] - a[0] * b[2], a[0] * b[1] - a[1] * b[0] }; }
        internal static double[] Add(double[] a, double[] b, double k = 1) { return new[] { a[0] + k * b[0], a[1] + k * b[1], a[2] + k * b[2] }; }
        internal static double[] Unit(double[] a)
        {
            double l = Math.Sqrt(Dot(a, a));
            if (l < 1e-12) throw new ArgumentException("zero direction");
            return new[] { a[0] / l, a[1] / l, a[2] / l };
        }
    }

    // ---- coordinate systems ------------------------------------------------------------------

    [Kind("coordsys", Level = 1)]
    public partial class CoordinateSystem
    {
        public double[] Origin { get; set; } = { 0, 0, 0 };
        public double[] XAxis { get; set; } = { 1, 0, 0 };
        public double[] YAxis { get; set; } = { 0, 1, 0 };
        public double[] ZAxis { get { return V3.Cross(XAxis, YAxis); } }
        public double Size { get; set; } = 0.05;

        /// <summary>The reference plane of the feature (XY, YZ, ZX: numbers 4, 5, 6).</summary>
        public object Plane(FP.CoordinateSystemFeatureConstants Feature)
        {
            switch (Feature)
            {
                case FP.CoordinateSystemFeatureConstants.igXYPlaneFeature: return Face.RefPlane(Name + " XY", Origin, XAxis, YAxis, Size);
                case FP.CoordinateSystemFeatureConstants.igYZPlaneFeature: return Face.RefPlane(Name + " YZ", Origin, YAxis, ZAxis, Size);
                case FP.CoordinateSystemFeatureConstants.igZXPlaneFeature: return Face.RefPlane(Name + " ZX", Origin, ZAxis, XAxis, Size);
            }
            throw new ArgumentException("No plane feature " + Feature);
        }

        /// <summary>The axis 1 (X), 2 (Y) or 3 (Z).</summary>
        public object Axis(object Axis)
        {
            int n = Convert.ToInt32(Axis);
            if (n < 1 || n > 3) throw new ArgumentException("No axis " + Axis);
            return Edge.Line(Name + " " + "XYZ"[n - 1] + " axis", Origin, new[] { XAxis, YAxis, ZAxis }[n - 1]);
        }

        /// <summary>Attributes of this coordinate system.</summary>
        public bool IsAttributeSetPresent(string Name) { return SEStandIn.AttributeSets.Of(this).Any(s => s.Name == Name); }
        public FW.AttributeSets AttributeSets { get { return new AttributeSets(this); } }

        internal override void Read(Fields f)
        {
            Origin = V3.Parse(f.Str("origin", "0,0,0"));
            XAxis = V3.Unit(V3.Parse(f.Str("x", "1,0,0")));
            YAxis = V3.Unit(V3.Parse(f.Str("y", "0,1,0")));
            Size = f.Num("size", 0.05);
            if (Math.Abs(V3.Dot(XAxis, YAxis)) > 1e-9) throw new FormatException("coordsys " + Name + ": x and y are not square");
        }

        internal override void Write(Fields f) { f.Set("origin", V3.Text(Origin)).Set("x", V3.Text(XAxis)).Set("y", V3.Text(YAxis)).Set("size", Size); }

        internal static CoordinateSystem ByGeometry(FP.CoordinateSystemFeatureConstants axis1, object element1, FP.FeaturePropertyConstants property1,
            FP.CoordinateSystemFeatureConstants axis2, object element2, FP.FeaturePropertyConstants property2,
            object origin, FW.KeyPointType keyPoint, double x, double y, double z)
        {
            double[] d1 = V3.Unit(Direction(element1, property1));
            double[] d2 = Direction(element2, property2);
            d2 = V3.Unit(V3.Add(d2, d1, -V3.Dot(d1, d2))); // square to the first (throws when parallel)
            var axes = new double[4][];
            int a1 = (int)axis1, a2 = (int)axis2;
            if (a1 < 1 || a1 > 3 || a2 < 1 || a2 > 3 || a1 == a2) throw new ArgumentException("AddByGeometry: two different axes needed");
            axes[a1] = d1; axes[a2] = d2;
            int a3 = 6 - a1 - a2;
            // the third completes a right-handed system: z = x * y, x = y * z, y = z * x
            axes[a3] = V3.Cross(axes[a3 % 3 + 1], axes[(a3 + 1) % 3 + 1]);
            var edge = origin as Edge;
            double[] o = edge != null && keyPoint == FW.KeyPointType.igKeyPointCenter && edge.IsCircle ? edge.Center : new[] { x, y, z };
            return new CoordinateSystem { Origin = o, XAxis = axes[1], YAxis = axes[2] };
        }

        private static double[] Direction(object element, FP.FeaturePropertyConstants property)
        {
            var face = element as Face;
            if (face != null) return property == FP.FeaturePropertyConstants.igPerpendicular ? face.Normal : face.U;
            var edge = element as Edge;
            if (edge != null) return edge.Normal;
            throw new ArgumentException("AddByGeometry: not a face or edge: " + element);
        }
    }

    // ---- topology ------------------------------------------------------------------------------

    /// <summary>The geometry type of a face or an edge (read late-bound as .Type).</summary>
    public class GeometryInfo
    {
        internal GeometryInfo(int type) { Type = type; }
        public int Type { get; private set; }
    }

    /// <summary>A face of the body (a document-file line) or a coordinate system's reference plane.</summary>
    [Kind("face", Level = 1)]
    public class Face : Element, FG.Face
    {
        public SolidEdgeConstants.FaceGeometryType FaceType { get; set; } = SolidEdgeConstants.FaceGeometryType.igPlaneFace;
        public double[] Origin { get; set; } = { 0, 0, 0 };
        /// <summary>The plane's normal, or the cylinder's axis.</summary>
        public double[] Normal { get; set; } = { 0, 0, 1 };
        /// <summary>A direction in the plane, or the cylinder's seam direction.</summary>
        public double[] U { get; set; } = { 1, 0, 0 };
        public double[] V { get { return V3.Cross(Normal, U); } }
        public double Radius { get; set; }
        public double Size { get; set; } = 0.05;

        internal static Face RefPlane(string name, double[] origin, double[] u, double[] v, double size)
        {
            return new Face { Name = name, Origin = origin, U = u, Normal = V3.Cross(u, v), Size = size };
        }

        public object Geometry { get { return new GeometryInfo((int)FaceType); } }

        /// <summary>Plane: u and v from 0 to Size; cylinder: the angle from the seam (0 to 2 pi) and the height (0 to Size).</summary>
        public void GetParamRange(ref Array MinParam, ref Array MaxParam)
        {
            MinParam = new double[] { 0, 0 };
            MaxParam = new double[] { FaceType == SolidEdgeConstants.FaceGeometryType.igCylinderFace ? 2 * Math.PI : Size, Size };
        }

        /// <summary>The points (x, y, z each) at NumParams parameter pairs.</summary>
        public void GetPointAtParam(int NumParams, ref Array Params, ref Array Points)
        {
            var pts = new double[3 * NumParams];
            for (int i = 0; i < NumParams; i++)
            {
                double s = Convert.ToDouble(Params.GetValue(2 * i)), t = Convert.ToDouble(Params.GetValue(2 * i + 1));
                double[] p = FaceType == SolidEdgeConstants.FaceGeometryType.igCylinderFace
                    ? V3.Add(V3.Add(V3.Add(Origin, U, Radius * Math.Cos(s)), V, Radius * Math.Sin(s)), Normal, t)
                    : V3.Add(V3.Add(Origin, U, s), V, t);
                Array.Copy(p, 0, pts, 3 * i, 3);
            }
            if (Points != null && Points.Length >= pts.Length) for (int i = 0; i < pts.Length; i++) Points.SetValue(pts[i], i);
            else Points = pts;
        }

        public override string ToString() { return Name; }

        private static readonly Dictionary<string, SolidEdgeConstants.FaceGeometryType> Types = new Dictionary<string, SolidEdgeConstants.FaceGeometryType>
        {
            { "plane", SolidEdgeConstants.FaceGeometryType.igPlaneFace }, { "circularplane", SolidEdgeConstants.FaceGeometryType.igCircularPlaneFace },
            { "cylinder", SolidEdgeConstants.FaceGeometryType.igCylinderFace },
        };

        internal override void Read(Fields f)
        {
            if (!Types.ContainsKey(f.Str("type", "plane"))) throw new FormatException("face type " + f.Str("type"));
            FaceType = Types[f.Str("type", "plane")];
            Origin = V3.Parse(f.Str("origin", "0,0,0")); Normal = V3.Unit(V3.Parse(f.Str("normal", "0,0,1"))); U = V3.Unit(V3.Parse(f.Str("u", "1,0,0")));
            Radius = f.Num("radius"); Size = f.Num("size", 0.05);
        }

        internal override void Write(Fields f)
        {
            f.Set("type", Types.First(kv => kv.Value == FaceType).Key).Set("origin", V3.Text(Origin)).Set("normal", V3.Text(Normal)).Set("u", V3.Text(U));
            if (Radius != 0) f.Set("radius", Radius);
            f.Set("size", Size);
        }
    }

    /// <summary>An edge of the body (a circle: document-file line) or a coordinate system's axis (a line).</summary>
    [Kind("edge", Level = 1)]
    public class Edge : Element, FG.Edge, FG.Circle
    {
        public bool IsCircle { get; private set; } = true;
        public double[] Center { get; set; } = { 0, 0, 0 };
        /// <summary>The circle's axis, or the line's direction.</summary>
        public double[] Normal { get; set; } = { 0, 0, 1 };
        public double Radius { get; set; }
        public string FaceNames { get; set; } = "";

        internal static Edge Line(string name, double[] start, double[] direction) { return new Edge { Name = name, IsCircle = false, Center = start, Normal = direction }; }

        /// <summary>The edge's geometry type (read late-bound).</summary>
        public int Type { get { return (int)(IsCircle ? SolidEdgeConstants.EdgeGeometryType.igCircularEdge : SolidEdgeConstants.EdgeGeometryType.igLinearEdge); } }

        public object Geometry { get { if (!IsCircle) throw new InvalidOperationException(Name + " is not a circle"); return this; } }

        public void GetCircleData(ref Array Center, ref Array Axis, out double Radius)
        {
            Center = (double[])this.Center.Clone(); Axis = (double[])Normal.Clone(); Radius = this.Radius;
        }

        /// <summary>The faces the edge bounds, in the order of its line.</summary>
        public void GetFaces(out int NumFaces, ref Array Faces)
        {
            var doc = OwnerDocument;
            var list = FaceNames.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(n => doc.Of<Face>().FirstOrDefault(x => x.Name == n) ?? throw new InvalidOperationException("edge " + Name + ": no face " + n)).ToArray();
            NumFaces = list.Length;
            var arr = Array.CreateInstance(typeof(FG.Face), list.Length);
            for (int i = 0; i < list.Length; i++) arr.SetValue(list[i], i);
            Faces = arr;
        }

        public override string ToString() { return Name; }

        internal override void Read(Fields f)
        {
            if (f.Str("type", "circle") != "circle") throw new FormatException("edge: only circles are kept");
            Center = V3.Parse(f.Str("center", "0,0,0")); Normal = V3.Unit(V3.Parse(f.Str("normal", "0,0,1"))); Radius = f.Num("radius"); FaceNames = f.Str("faces");
        }

        internal override void Write(Fields f) { f.Set("type", "circle").Set("center", V3.Text(Center)).Set("normal", V3.Text(Normal)).Set("radius", Radius).Set("faces", FaceNames); }
    }

    /// <summary>A part's body, as SE reaches it: Models.Item(1).Body; its Faces and Edges (any type asked).</summary>
    public class Models
    {
        private readonly Document _doc;
        internal Models(Document doc) { _doc = doc; }
        public int Count { get { return 1; } }
        public Model Item(object Index) { if (Convert.ToInt32(Index) != 1) throw new ArgumentException("No model " + Index); return new Model(_doc); }
    }

    public class Model
    {
        internal Model(Document doc) { Body = new Body(doc); }
        public Body Body { get; private set; }
    }

    public class Body
    {
        private readonly Document _doc;
        internal Body(Document doc) { _doc = doc; }
        public TopologyList Edges(object EdgeType) { return new TopologyList(_doc.Of<Edge>().Cast<object>().ToList()); }
        public TopologyList Faces(object FaceType) { return new TopologyList(_doc.Of<Face>().Cast<object>().ToList()); }
    }

    public class TopologyList : IEnumerable
    {
        private readonly List<object> _items;
        internal TopologyList(List<object> items) { _items = items; }
        public int Count { get { return _items.Count; } }
        public object Item(object Index) { return Index is string ? _items.First(i => ((Element)i).Name == (string)Index) : _items[Convert.ToInt32(Index) - 1]; }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }

    public partial class PartDocument
    {
        public Models Models { get { return new Models(this); } }
    }

    // ---- attributes ----------------------------------------------------------------------------

    public abstract partial class Document
    {
        public bool IsAttributeSetPresent(string Name) { return SEStandIn.AttributeSets.Of(this).Any(s => s.Name == Name); }
        public FW.AttributeSets AttributeSets { get { return new AttributeSets(this); } }
        public FW.Variables Variables { get { return new Variables(this); } }
    }

    /// <summary>The attribute sets of one object (the document or a named element).</summary>
    public class AttributeSets : FW.AttributeSets
    {
        private readonly Element _owner;
        internal AttributeSets(Element owner) { _owner = owner; }

        internal static string Key(Element owner) { return owner is Document ? "" : owner.Name; }
        private static Document DocOf(Element owner) { return owner as Document ?? owner.OwnerDocument; }

        internal static IEnumerable<AttributeSet> Of(Element owner)
        {
            var doc = DocOf(owner);
            return doc == null ? Enumerable.Empty<AttributeSet>() : doc.AllElements().OfType<AttributeSet>().Where(s => s.OwnerName == Key(owner)).ToList();
        }

        public int Count { get { return Of(_owner).Count(); } }

        public FW.AttributeSet Add(string Name)
        {
            if (Of(_owner).Any(s => s.Name == Name)) throw new ArgumentException("Attribute set " + Name + " exists");
            var doc = DocOf(_owner);
            doc.Dirty = true;
            return doc.Add(new AttributeSet { Name = Name, OwnerName = Key(_owner) });
        }

        public void Remove(string Name)
        {
            var s = Of(_owner).FirstOrDefault(x => x.Name == Name);
            if (s == null) throw new ArgumentException("No attribute set " + Name);
            DocOf(_owner).Dirty = true;
            s.Delete();
        }

        public IEnumerator GetEnumerator() { return Of(_owner).GetEnumerator(); }
    }

    [Kind("attributeset", Level = 2)]
    public class AttributeSet : Container, FW.AttributeSet
    {
        /// <summary>The name of the element the set belongs to ("" for the document).</summary>
        public string OwnerName { get; set; } = "";
        public string SetName { get { return Name; } }
        public int Count { get { return Of<AttributeItem>().Count(); } }

        public FW.Attribute Add(string Name, FW.AttributeTypeConstants Type)
        {
            if (Of<AttributeItem>().Any(a => a.Name == Name)) throw new ArgumentException("Attribute " + Name + " exists");
            OwnerDocument.Dirty = true;
            return Add(new AttributeItem { Name = Name, Type = (int)Type, Value = Type == FW.AttributeTypeConstants.seDouble ? (object)0.0 : "" });
        }

        public void Remove(string Name)
        {
            var a = Of<AttributeItem>().FirstOrDefault(x => x.Name == Name);
            if (a == null) throw new ArgumentException("No attribute " + Name);
            OwnerDocument.Dirty = true;
            a.Delete();
        }

        public IEnumerator GetEnumerator() { return Of<AttributeItem>().ToList().GetEnumerator(); }

        internal override void Read(Fields f) { OwnerName = f.Str("of"); }
        internal override void Write(Fields f) { if (OwnerName.Length > 0) f.Set("of", OwnerName); }
    }

    /// <summary>One attribute: a double (type 5) or a string (type 64).</summary>
    [Kind("attribute")]
    public class AttributeItem : Element, FW.Attribute
    {
        private object _value = "";
        public int Type { get; set; } = 64;

        public object Value
        {
            get { return _value; }
            set
            {
                _value = Type == 5 ? (object)Convert.ToDouble(value, CultureInfo.InvariantCulture) : Convert.ToString(value, CultureInfo.InvariantCulture);
                if (OwnerDocument != null) OwnerDocument.Dirty = true;
            }
        }

        internal override void Read(Fields f)
        {
            Type = f.Str("type", "string") == "double" ? 5 : 64;
            _value = Type == 5 ? (object)f.Num("value") : f.Str("value");
        }

        internal override void Write(Fields f) { f.Set("type", Type == 5 ? "double" : "string").Set("value", _value); }
    }

    // ---- variables -----------------------------------------------------------------------------

    /// <summary>The variables of a document: its `variable` lines and its dimensions.</summary>
    public class Variables : FW.Variables
    {
        private readonly Document _doc;
        internal Variables(Document doc) { _doc = doc; }

        public object Parent { get { return _doc; } }

        private IEnumerable<Element> All { get { return _doc.AllElements().Where(e => e is Variable || e is Dimension); } }

        /// <summary>The variables and dimensions whose name matches (case-insensitive, '*' any text).</summary>
        public FW.VariableList Query(string Criteria)
        {
            var re = new Regex("^" + Regex.Escape(Criteria).Replace("\\*", ".*") + "$", RegexOptions.IgnoreCase);
            return new VariableList(All.Where(e => re.IsMatch(e.Name ?? "")).Cast<object>().ToList());
        }

        public object Translate(string Name)
        {
            var e = All.FirstOrDefault(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase));
            if (e == null) throw new ArgumentException("No variable " + Name);
            return e;
        }

        /// <summary>A new variable; the formula must be a number (m for lengths).</summary>
        public FW.Variable Add(string Name, string Formula, object UnitsType)
        {
            if (All.Any(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase))) throw new ArgumentException("Variable " + Name + " exists");
            _doc.Dirty = true;
            return _doc.Add(new Variable { Name = Name, Value = double.Parse(Formula, CultureInfo.InvariantCulture), Units = Convert.ToInt32(UnitsType) });
        }
    }

    public class VariableList : FW.VariableList
    {
        private readonly List<object> _items;
        internal VariableList(List<object> items) { _items = items; }
        public int Count { get { return _items.Count; } }
        public object Item(object Index) { return _items[Convert.ToInt32(Index) - 1]; }
        public void Remove(object Index) { _items.RemoveAt(Convert.ToInt32(Index) - 1); }
        public void Add(object variable) { _items.Add(variable); }
        public IEnumerator GetEnumerator() { return _items.ToList().GetEnumerator(); }
    }

    /// <summary>Exposing: a custom property named after the exposed variable that holds its value.</summary>
    internal static class Exposure
    {
        internal static void Apply(Element e, int expose, string exposeName, double value, ref string exposedAs)
        {
            var doc = e.OwnerDocument;
            if (doc == null) return;
            var custom = (Properties)doc.Properties.Item("Custom");
            if (exposedAs != null && (expose == 0 || exposedAs != exposeName))
            {
                string oldName = exposedAs;
                var old = doc.Of<Property>().FirstOrDefault(p => p.Set == "Custom" && p.Name == oldName);
                if (old != null) old.Delete();
                exposedAs = null;
            }
            if (expose != 0 && !string.IsNullOrEmpty(exposeName))
            {
                custom.Add(exposeName, value);
                exposedAs = exposeName;
            }
        }
    }

    [Kind("variable", Level = 1)]
    public class Variable : Element, FW.Variable
    {
        private double _value;
        private int _expose;
        private string _exposedAs;
        private string _comment = "";

        public FW.ObjectType Type { get { return FW.ObjectType.igVariable; } }
        public int Units { get; set; } = 1;
        public string ExposeName { get; set; } = "";

        public double Value
        {
            get { return _value; }
            set { _value = value; if (_expose != 0) Exposure.Apply(this, _expose, ExposeName, _value, ref _exposedAs); if (OwnerDocument != null) OwnerDocument.Dirty = true; }
        }

        public int Expose
        {
            get { return _expose; }
            set { _expose = value; Exposure.Apply(this, _expose, ExposeName, _value, ref _exposedAs); }
        }

        public string GetComment() { return _comment; }
        public void SetComment(string Comment) { _comment = Comment ?? ""; if (OwnerDocument != null) OwnerDocument.Dirty = true; }

        public override void Delete() { Expose = 0; if (OwnerDocument != null) OwnerDocument.Dirty = true; base.Delete(); }

        internal override void Read(Fields f)
        {
            _value = f.Num("value"); Units = f.Int("units", 1); _comment = f.Str("comment");
            _expose = f.Int("expose"); ExposeName = f.Str("exposename");
            if (_expose != 0) _exposedAs = ExposeName;
        }

        internal override void Write(Fields f)
        {
            f.Set("value", _value).Set("units", Units);
            if (_comment.Length > 0) f.Set("comment", _comment);
            if (_expose != 0) f.Set("expose", _expose).Set("exposename", ExposeName);
        }
    }
}
