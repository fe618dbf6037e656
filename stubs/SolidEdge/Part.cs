// Stand-in declarations for Solid Edge's part type library (part and sheet-metal documents).
// Solid Edge is a host program and is not rebuilt: only the members the suite calls; the SE
// stand-in (stubs/SEStandIn/Part.cs) implements them. Base file of the model documents: other
// parts add their members in their own files (Part.*.cs) as partial interfaces.
namespace SolidEdgePart_VALRETIA
{
    using System.Runtime.InteropServices;
    using SolidEdgeFramework_VALRETIA;

    /// <summary>A part document (.par). FullName, Application, Status, SummaryInfo: SolidEdgeDocument.</summary>
    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8012000001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface PartDocument : SolidEdgeDocument
    {
    }

    /// <summary>A sheet-metal document (.psm).</summary>
    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8012000002"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface SheetMetalDocument : SolidEdgeDocument
    {
    }
}
