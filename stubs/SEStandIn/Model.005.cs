// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// The members that the 005 library (VALRETIA.SolidEdge: DraftBoundary, SE_2dArea,
// SECoordinateSystems, SEAttributes, SEVariables) calls on sheets, groups, dimensions and model
// documents, implemented plainly: a sheet's line strings, text boxes, balloons and block
// occurrences are the elements of those kinds it holds (no document-file kind reads them yet, so
// they are empty), its setup is the A4 landscape default and it shows no background; coordinate
// systems are kept by name; references and 3D relations are recorded as they are added.
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
    using FA = SolidEdgeAssembly_VALRETIA;
    using FD = SolidEdgeDraft_VALRETIA;
    using FP = SolidEdgePart_VALRETIA;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;
    using FW = SolidEdgeFramework_VALRETIA;

    public partial class Sheet
    {
        private readonly SheetSetup _setup = new SheetSetup();
        public FD.SheetSetup SheetSetup { get { return _setup; } }
        public bool BackgroundVisible { get; set; }
        public FD.Sheet Background { get; set; }
        public FS.LineStrings2d LineStrings2d { get { return new LineStrings2d(this); } }
        public FS.TextBoxes TextBoxes { get { return new TextBoxes(this); } }
        public FS.Balloons Balloons { get { return new Balloons(this); } }
        public FD.BlockOccurrences BlockOccurrences { get { return new BlockOccurrences(this); } }
    }

    public class SheetSetup : FD.SheetSetup
    {
        public double SheetWidth { get; set; } = 0.297;
        public double SheetHeight { get; set; } = 0.21;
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
            foreach (var l in Of<Line2d>())
            {
                x1 = Math.Min(x1, Math.Min(l.X1, l.X2)); x2 = Math.Max(x2, Math.Max(l.X1, l.X2));
                y1 = Math.Min(y1, Math.Min(l.Y1, l.Y2)); y2 = Math.Max(y2, Math.Max(l.Y1, l.Y2));
            }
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
        /// <summary>1 when the dimension's value is exposed as a property named ExposeName.</summary>
        public int Expose { get; set; }
        public string ExposeName { get; set; } = "";
    }

    public partial class PartDocument
    {
        public FP.CoordinateSystems CoordinateSystems { get { return new CoordinateSystems(this); } }
        public FP.ModelingModeConstants ModelingMode { get; set; } = FP.ModelingModeConstants.seModelingModeOrdered;
    }

    /// <summary>A coordinate system of a part, kept by name (its geometry is not modelled).</summary>
    public partial class CoordinateSystem : Element, FP.CoordinateSystem
    {
        public object Plane(FP.CoordinateSystemFeatureConstants Feature) { return null; }
        public object Axis(object Axis) { return null; }
    }

    public class CoordinateSystems : ElementList<CoordinateSystem>, FP.CoordinateSystems
    {
        internal CoordinateSystems(Container c) : base(c) { }
        public FP.CoordinateSystem Item(object Index) { return ItemOf(Index); }

        public FP.CoordinateSystem AddByGeometry(FP.CoordinateSystemFeatureConstants Axis1, object Element1, FP.FeaturePropertyConstants Property1,
            FP.CoordinateSystemFeatureConstants Axis2, object Element2, FP.FeaturePropertyConstants Property2,
            object Origin, FW.KeyPointType OriginKeyPoint, double x, double y, double z)
        {
            return Holder.Add(new CoordinateSystem { Name = Holder.NewName("Coordinate System ") });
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
        public double Angle { get; set; }
    }

    public class Relations3d : FA.Relations3d
    {
        public List<Relation3d> Items { get; } = new List<Relation3d>();

        private Relation3d Add(string kind, object r1, object r2)
        {
            var r = new Relation3d { Kind = kind, Reference1 = r1, Reference2 = r2 };
            Items.Add(r);
            return r;
        }

        public object AddPlanar(object Reference1, object Reference2, bool NormalsAligned, object ConstrainingPoint1, object ConstrainingPoint2) { return Add("planar", Reference1, Reference2); }
        public object AddAxial(object Reference1, object Reference2, bool NormalsAligned) { return Add("axial", Reference1, Reference2); }
        public object AddAngular(object Reference1, object Reference2, bool Flag1, bool Flag2, object Reference3, object Reference4,
            int Orientation, bool Flag3, bool Flag4, bool Flag5) { return Add("angular", Reference1, Reference2); }
    }

    public partial class Occurrence
    {
        /// <summary>True while the occurrence's document is loaded for editing in the assembly.</summary>
        public bool Activate { get; set; }
    }
}
