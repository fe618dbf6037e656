// Stand-in declarations for Solid Edge's line styles (framework type library; Solid Edge is not
// rebuilt). Only the members that the suite calls; the SE stand-in implements them.
namespace SolidEdgeFramework_VALRETIA
{
    using System.Collections;
    using System.Runtime.InteropServices;

    [ComImport, Guid("5D9E5A60-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface LinearStyles : IEnumerable
    {
        string Active { get; set; }
        int Count { get; }
        LinearStyle Item(object Index);
        LinearStyle Add(string Name, string Parent);
    }

    [ComImport, Guid("5D9E5A61-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface LinearStyle
    {
        string Name { get; }
        double Width { get; set; }
    }
}
