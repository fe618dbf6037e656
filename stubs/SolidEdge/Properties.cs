// Stand-in declarations for Solid Edge's file properties (framework type library; Solid Edge is a
// host program and is not rebuilt): a document's property sets (SummaryInformation,
// DocumentSummaryInformation, ExtendedSummaryInformation, ProjectInformation, MechanicalModeling,
// Custom), read by the properties library (005 SEProperties) and the ERP export (007). The SE
// stand-in (stubs/SEStandIn/Properties.cs) implements them; a document answers `Properties`
// late-bound.
namespace SolidEdgeFramework_VALRETIA
{
    using System.Collections;
    using System.Runtime.InteropServices;

    /// <summary>The property sets of a document (1-based or by set name, For Each).</summary>
    [ComImport, Guid("5D9E5A70-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface PropertySets : IEnumerable
    {
        int Count { get; }
        Properties Item(object Index);
    }

    /// <summary>One property set: its properties by name or by property ID within the set.</summary>
    [ComImport, Guid("5D9E5A71-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Properties : IEnumerable
    {
        string Name { get; }
        int Count { get; }
        Property Item(object Index);
        Property PropertyByID(int ID);
        Property Add(string Name, object Value);
        void Save();
    }

    /// <summary>One property: Type is the variant type code (3 long, 5 double, 11 boolean, 31 string, 64 date).</summary>
    [ComImport, Guid("5D9E5A72-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Property
    {
        string Name { get; }
        object Value { get; set; }
        int Type { get; }
        int ID { get; }
        void Delete();
    }
}
