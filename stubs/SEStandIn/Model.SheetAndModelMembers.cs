// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// The members that the 005 library (VALRETIA.SolidEdge: DraftBoundary, SE_2dArea,
// SECoordinateSystems, SEAttributes, SEVariables) calls on sheets, groups, dimensions and model
// documents: a sheet's line strings, text boxes, balloons and block occurrences are the elements
// of those kinds it holds (their document-file lines: Draft.FrameElements.cs), its setup is its `setup`
// line or the A4 landscape default, its background the sheet that line names; a dimension's
// Expose and a coordinate system's geometry are in Model.CoordinateSystemsAndVariables.cs; assembly references and 3D
// relations are recorded as they are added.
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using FA = SolidEdgeAssembly_VALRETIA;
    using FD = SolidEdgeDraft_VALRETIA;
    using FP = SolidEdgePart_VALRETIA;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;
    using FW = SolidEdgeFramework_VALRETIA;

    public partial class Sheet
    {
        private readonly SheetSetup _defaultSetup = new SheetSetup();
        /// <summary>The sheet's `setup` line (Draft.FrameElements.cs), or the A4 landscape default without a background.</summary>
        internal SheetSetup Setup { get { return Of<SheetSetup>().FirstOrDefault() ?? _defaultSetup; } }
        public FD.SheetSetup SheetSetup { get { return Setup; } }
        public bool BackgroundVisible { get { return Setup.ShowBackground && Background != null; } set { Setup.ShowBackground = value; } }
        /// <summary>The background sheet named on the setup line.</summary>
        public FD.Sheet Background
        {
            get { return OwnerDocument == null ? null : OwnerDocument.Of<Sheet>().FirstOrDefault(s => s.Name == Setup.BackgroundName); }
            set { Setup.BackgroundName = value == null ? "" : ((Sheet)value).Name; }
        }
        public FS.LineStrings2d LineStrings2d { get { return new LineStrings2d(this); } }
        public FS.TextBoxes TextBoxes { get { return new TextBoxes(this); } }
        public FS.Balloons Balloons { get { return new Balloons(this); } }
        public FD.BlockOccurrences BlockOccurrences { get { return new BlockOccurrences(this); } }
    }

    public partial class SheetSetup : Element, FD.SheetSetup
    {
        public double SheetWidth { get; set; } = 0.297;
        public double SheetHeight { get; set; } = 0.21;
        public string BackgroundName { get; set; } = "";
        public bool ShowBackground { get; set; } = true;
    }

    public partial class Group
    {
        public FS.Lines2d Lines2d { get { return new Lines2d(this); } }
        public FS.LineStrings2d LineStrings2d { get { return new LineStrings2d(this); } }
    }

    public partial class LineString2d : Element, FS.LineString2d
    {
        /// <summary>The vertices x1, y1, x2, y2, ...</summary>
        public List<double> Points { get; } = new List<double>();

        public void GetVertices(out int NumVertices, ref Array Points)
        {
            NumVertices = this.Points.Count / 2;
            Points = this.Points.ToArray();
        }
    }

    public class LineStrings2d : ElementList<LineString2d>, FS.LineStrings2d
    {
        internal LineStrings2d(Container c) : base(c) { }
        public FS.LineString2d Item(object Index) { return ItemOf(Index); }
    }

    public partial class TextBox : Element, FS.TextBox
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public void GetOrigin(out double x, out double y, out double z) { x = X; y = Y; z = 0; }
    }

    public class TextBoxes : ElementList<TextBox>, FS.TextBoxes
    {
        internal TextBoxes(Container c) : base(c) { }
        public FS.TextBox Item(object Index) { return ItemOf(Index); }
    }

    public partial class Balloon : Element, FS.Balloon
    {
        private readonly DimStyle _style = new DimStyle();
        public double X { get; set; }
        public double Y { get; set; }
        public int Callout { get; set; } = 1;
        public bool Leader { get; set; }
        public double RotationAngle { get; set; }
        public double CalloutTextWidth { get; set; }
        public FS.DimStyle Style { get { return _style; } }

        /// <summary>Key point 0 is the balloon's centre.</summary>
        public void GetKeyPoint(int Index, out double x, out double y, out double z, out FW.KeyPointType KeyPointType, out int HandleType)
        {
            x = X; y = Y; z = 0; KeyPointType = FW.KeyPointType.igKeyPointCenter; HandleType = 0;
        }
    }

    public class Balloons : ElementList<Balloon>, FS.Balloons
    {
        internal Balloons(Container c) : base(c) { }
        public FS.Balloon Item(object Index) { return ItemOf(Index); }
    }

    /// <summary>A placed block: its elements are its view's lines and line strings.</summary>
    public partial class BlockOccurrence : Container, FD.BlockOccurrence, FD.BlockView
    {
        public FD.BlockView BlockView { get { return this; } }
        public FS.Lines2d Lines2d { get { return new Lines2d(this); } }
        public FS.LineStrings2d LineStrings2d { get { return new LineStrings2d(this); } }

        public void Range(out double x1, out double y1, out double x2, out double y2)
        {
            x1 = y1 = double.MaxValue; x2 = y2 = double.MinValue;
            var xs = Of<Line2d>().SelectMany(l => new[] { l.X1, l.X2 }).Concat(Of<LineString2d>().SelectMany(l => l.Points.Where((v, i) => i % 2 == 0)));
            var ys = Of<Line2d>().SelectMany(l => new[] { l.Y1, l.Y2 }).Concat(Of<LineString2d>().SelectMany(l => l.Points.Where((v, i) => i % 2 == 1)));
            foreach (var x in xs) { x1 = Math.Min(x1, x); x2 = Math.Max(x2, x); }
            foreach (var y in ys) { y1 = Math.Min(y1, y); y2 = Math.Max(y2, y); }
            if (x1 > x2) x1 = y1 = x2 = y2 = 0;
        }
    }

    public class BlockOccurrences : ElementList<BlockOccurrence>, FD.BlockOccurrences
    {
        internal BlockOccurrences(Container c) : base(c) { }
        public FD.BlockOccurrence Item(object Index) { return ItemOf(Index); }
    }

    public partial class DimStyle
    {
        /// <summary>Gap above and below a balloon's text, in text heights.</summary>
        public double VerticalBoxGap { get; set; } = 0.2;
        /// <summary>Gap beside a balloon's text, in text heights.</summary>
        public double TextClearanceGap { get; set; } = 0.5;
    }

    public partial class Dimension
    {
        private int _expose;
        private string _exposedAs;
        /// <summary>1 when the dimension's value is exposed as a custom property named ExposeName (Model.CoordinateSystemsAndVariables.cs).</summary>
        public int Expose { get { return _expose; } set { _expose = value; Exposure.Apply(this, _expose, ExposeName, Value, ref _exposedAs); } }
        public string ExposeName { get; set; } = "";
    }

    public partial class PartDocument
    {
        public FP.CoordinateSystems CoordinateSystems { get { return new CoordinateSystems(this); } }
        public FP.ModelingModeConstants ModelingMode { get; set; } = FP.ModelingModeConstants.seModelingModeOrdered;
    }

    /// <summary>A coordinate system of a part (origin and axes: Model.CoordinateSystemsAndVariables.cs).</summary>
    public partial class CoordinateSystem : Element, FP.CoordinateSystem
    {
    }

    public class CoordinateSystems : ElementList<CoordinateSystem>, FP.CoordinateSystems
    {
        internal CoordinateSystems(Container c) : base(c) { }
        public FP.CoordinateSystem Item(object Index) { return ItemOf(Index); }

        public FP.CoordinateSystem AddByGeometry(FP.CoordinateSystemFeatureConstants Axis1, object Element1, FP.FeaturePropertyConstants Property1,
            FP.CoordinateSystemFeatureConstants Axis2, object Element2, FP.FeaturePropertyConstants Property2,
            object Origin, FW.KeyPointType OriginKeyPoint, double x, double y, double z)
        {
            var cs = CoordinateSystem.ByGeometry(Axis1, Element1, Property1, Axis2, Element2, Property2, Origin, OriginKeyPoint, x, y, z);
            cs.Name = Holder.NewName("Coordinate System ");
            Holder.OwnerDocument.Dirty = true;
            return Holder.Add(cs);
        }
    }

    public partial class AssemblyDocument
    {
        private readonly Relations3d _relations = new Relations3d();

        /// <summary>A reference to an entity of an occurrence's document, as seen in this assembly.</summary>
        public object CreateReference(FA.Occurrence Occurrence, object Entity) { return new OccurrenceReference(Occurrence, Entity); }

        public FA.Relations3d Relations3d { get { return _relations; } }
    }

    public class OccurrenceReference
    {
        internal OccurrenceReference(FA.Occurrence occurrence, object entity) { Occurrence = occurrence; Object = entity; }
        public FA.Occurrence Occurrence { get; private set; }
        public object Object { get; private set; }
    }

    /// <summary>A 3D relation between two references (kind: planar, axial, angular).</summary>
    public class Relation3d
    {
        public string Kind { get; set; }
        public object Reference1 { get; set; }
        public object Reference2 { get; set; }
        /// <summary>The constraining points (planar) or the measured references (angular), when given.</summary>
        public object Extra1 { get; set; }
        public object Extra2 { get; set; }
        public bool NormalsAligned { get; set; }
        public double Angle { get; set; }
    }

    public class Relations3d : FA.Relations3d
    {
        public List<Relation3d> Items { get; } = new List<Relation3d>();

        private Relation3d Add(string kind, object r1, object r2, bool aligned = false, object e1 = null, object e2 = null)
        {
            // constraining points are taken as values (the caller fills its arrays again for the next relation)
            var r = new Relation3d { Kind = kind, Reference1 = r1, Reference2 = r2, NormalsAligned = aligned,
                Extra1 = e1 is Array ? ((Array)e1).Clone() : e1, Extra2 = e2 is Array ? ((Array)e2).Clone() : e2 };
            Items.Add(r);
            return r;
        }

        public object AddPlanar(object Reference1, object Reference2, bool NormalsAligned, object ConstrainingPoint1, object ConstrainingPoint2) { return Add("planar", Reference1, Reference2, NormalsAligned, ConstrainingPoint1, ConstrainingPoint2); }
        public object AddAxial(object Reference1, object Reference2, bool NormalsAligned) { return Add("axial", Reference1, Reference2, NormalsAligned); }
        public object AddAngular(object Reference1, object Reference2, bool Flag1, bool Flag2, object Reference3, object Reference4,
            int Orientation, bool Flag3, bool Flag4, bool Flag5) { return Add("angular", Reference1, Reference2, false, Reference3, Reference4); }
    }

    public partial class Occurrence
    {
        /// <summary>True while the occurrence's document is loaded for editing in the assembly.</summary>
        public bool Activate { get; set; }
    }
}
