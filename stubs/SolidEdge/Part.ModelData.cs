// Stand-in declarations (Solid Edge part type library; Solid Edge is not rebuilt): the hardware
// flag of part and sheet-metal documents and the global parameters the ERP export (007) reads.
// The SE stand-in (stubs/SEStandIn/Part.ModelData.cs) implements them.
namespace SolidEdgePart_VALRETIA
{
    public enum PartGlobalConstants
    {
        igPartMaterial = 7
    }

    public enum SheetMetalGlobalConstants
    {
        igMaterialThickness = 1
    }

    public partial interface PartDocument
    {
        bool HardwareFile { get; }
    }

    public partial interface SheetMetalDocument
    {
        bool HardwareFile { get; }
    }
}
