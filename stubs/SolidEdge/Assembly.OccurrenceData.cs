// Stand-in declarations (Solid Edge assembly type library; Solid Edge is not rebuilt): the
// occurrence flags, kinds and custom values that the ERP export (007) reads for its BOM lines.
// The SE stand-in (stubs/SEStandIn/Assembly.OccurrenceData.cs) implements them.
namespace SolidEdgeAssembly_VALRETIA
{
    public partial interface AssemblyDocument
    {
        bool IsFileFamilyByDocument { get; }
    }

    public partial interface Occurrence
    {
        bool DisplayInSubAssembly { get; }
        bool DisplayAsReference { get; }
        bool DisplayInDrawings { get; }
        bool IncludeInPhysicalProperties { get; }
        bool IncludeInInterference { get; }
        bool Locatable { get; }
        bool IsStructuralFrameItem { get; }
        bool IsPipeFitting { get; }
        bool IsPipeSegment { get; }
        bool IsTube();
        /// <summary>The value of an occurrence (user-defined) property; the name itself when the occurrence has none.</summary>
        string CustomPropertyValue(string Name);
    }
}
