// Stand-in declarations (Solid Edge framework-support type library; Solid Edge is not rebuilt):
// the members that Welding Beads 2D (013) and the 005 library call on 2D geometry, geometry
// styles and groups. The SE stand-in (stubs/SEStandIn) implements them.
namespace SolidEdgeFrameworkSupport_VALRETIA
{
    using System.Collections;
    using System.Runtime.InteropServices;
    using SolidEdgeConstants_VALRETIA;
    using SolidEdgeFramework_VALRETIA;

    public partial interface Line2d
    {
        GeometryStyle2d Style { get; }
        void Range(out double x1, out double y1, out double x2, out double y2);
    }

    public partial interface Arc2d
    {
        GeometryStyle2d Style { get; }
        Geom2dOrientationConstants Orientation { get; }
        void Range(out double x1, out double y1, out double x2, out double y2);
    }

    public partial interface Circle2d
    {
        GeometryStyle2d Style { get; }
        void Range(out double x1, out double y1, out double x2, out double y2);
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00013001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface GeometryStyle2d
    {
        int LinearColor { get; set; }
        double Width { get; set; }
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00013002"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Groups : IEnumerable
    {
        int Count { get; }
        Group Item(object Index);
        Group Add();
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00013003"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Group
    {
        ObjectType Type { get; }
        object Parent { get; }
        string UserDefinedName { get; set; }
        /// <summary>Adds the first Count elements of Objects (an array, or one element when Count is 1).</summary>
        void AddToGroup(int Count, object Objects);
        void Range(out double x1, out double y1, out double x2, out double y2);
    }
}
