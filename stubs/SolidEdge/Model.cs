// Stand-in declarations (Solid Edge part, assembly, geometry and framework type libraries; Solid
// Edge is not rebuilt): what the 005 library's model classes call - coordinate systems
// (SECoordinateSystems), 3D relations between occurrences, topology (edges, faces, circles),
// attribute sets (SEAttributes) and variables (SEVariables). The SE stand-in
// (stubs/SEStandIn/Model.SheetAndModelMembers.cs) implements the members of the documents and occurrences.
namespace SolidEdgePart_VALRETIA
{
    using System.Collections;
    using System.Runtime.InteropServices;
    using SolidEdgeFramework_VALRETIA;

    public enum ModelingModeConstants { seModelingModeSynchronous = 1, seModelingModeOrdered = 2 }

    public enum CoordinateSystemFeatureConstants
    {
        igXAxis = 1, igYAxis = 2, igZAxis = 3,
        igXYPlaneFeature = 4, igYZPlaneFeature = 5, igZXPlaneFeature = 6
    }

    public enum FeaturePropertyConstants { igFeature = 0, igPerpendicular = 1 }

    public partial interface PartDocument
    {
        CoordinateSystems CoordinateSystems { get; }
        ModelingModeConstants ModelingMode { get; set; }
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8012005001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface CoordinateSystems : IEnumerable
    {
        int Count { get; }
        CoordinateSystem Item(object Index);
        CoordinateSystem AddByGeometry(CoordinateSystemFeatureConstants Axis1, object Element1, FeaturePropertyConstants Property1,
            CoordinateSystemFeatureConstants Axis2, object Element2, FeaturePropertyConstants Property2,
            object Origin, KeyPointType OriginKeyPoint, double x, double y, double z);
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8012005002"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface CoordinateSystem
    {
        string Name { get; }
        object Plane(CoordinateSystemFeatureConstants Feature);
        object Axis(object Axis);
    }
}

namespace SolidEdgeAssembly_VALRETIA
{
    using System.Runtime.InteropServices;

    public partial interface AssemblyDocument
    {
        object CreateReference(Occurrence Occurrence, object Entity);
        Relations3d Relations3d { get; }
    }

    public partial interface Occurrence
    {
        /// <summary>Loads (True) the occurrence's document for editing in the assembly.</summary>
        bool Activate { get; set; }
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8013005001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Relations3d
    {
        object AddPlanar(object Reference1, object Reference2, bool NormalsAligned, object ConstrainingPoint1, object ConstrainingPoint2);
        object AddAxial(object Reference1, object Reference2, bool NormalsAligned);
        object AddAngular(object Reference1, object Reference2, bool Flag1, bool Flag2, object Reference3, object Reference4,
            int Orientation, bool Flag3, bool Flag4, bool Flag5);
    }
}

namespace SolidEdgeGeometry_VALRETIA
{
    using System.Runtime.InteropServices;

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8014005001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Edge
    {
        object Geometry { get; }
        void GetFaces(out int NumFaces, ref System.Array Faces);
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8014005002"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Face
    {
        object Geometry { get; }
        void GetParamRange(ref System.Array MinParam, ref System.Array MaxParam);
        void GetPointAtParam(int NumParams, ref System.Array Params, ref System.Array Points);
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8014005003"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Circle
    {
        void GetCircleData(ref System.Array Center, ref System.Array Axis, out double Radius);
    }
}

namespace SolidEdgeConstants
{
    public enum EdgeGeometryType { igLinearEdge = 1, igCircularEdge = 2, igEllipticalEdge = 3, igSplineEdge = 4 }

    public enum FaceGeometryType { igPlaneFace = 1, igCircularPlaneFace = 2, igCylinderFace = 3 }
}

namespace SolidEdgeFramework_VALRETIA
{
    using System.Collections;
    using System.Runtime.InteropServices;

    /// <summary>Value types of attributes (VARIANT codes: 5 double, 64 string).</summary>
    public enum AttributeTypeConstants { seDouble = 5, seStringUnicode = 64 }

    [ComImport, Guid("5D9E5A80-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface AttributeSets : IEnumerable
    {
        int Count { get; }
        AttributeSet Add(string Name);
        void Remove(string Name);
    }

    [ComImport, Guid("5D9E5A81-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface AttributeSet : IEnumerable
    {
        string SetName { get; }
        int Count { get; }
        Attribute Add(string Name, AttributeTypeConstants Type);
        void Remove(string Name);
    }

    [ComImport, Guid("5D9E5A82-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Attribute
    {
        string Name { get; }
        int Type { get; }
        object Value { get; set; }
    }

    [ComImport, Guid("5D9E5A83-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Variables
    {
        object Parent { get; }
        VariableList Query(string Criteria);
        object Translate(string Name);
        Variable Add(string Name, string Formula, object UnitsType);
    }

    [ComImport, Guid("5D9E5A84-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Variable
    {
        ObjectType Type { get; }
        string Name { get; }
        int Expose { get; set; }
        string ExposeName { get; set; }
        string GetComment();
        void SetComment(string Comment);
        void Delete();
    }
}

namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public partial interface Dimension
    {
        int Expose { get; set; }
        string ExposeName { get; set; }
    }
}
