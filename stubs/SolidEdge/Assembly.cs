// Stand-in declarations for Solid Edge's assembly type library (assembly documents and their
// occurrences). Solid Edge is a host program and is not rebuilt: only the members the suite
// calls; the SE stand-in (stubs/SEStandIn/Assembly.cs) implements them. Base file of the
// assembly types: other parts add their members in their own files (Assembly.*.cs).
namespace SolidEdgeAssembly_VALRETIA
{
    using System.Collections;
    using System.Runtime.InteropServices;
    using SolidEdgeFramework_VALRETIA;

    /// <summary>An assembly document (.asm).</summary>
    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8013000001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface AssemblyDocument : SolidEdgeDocument
    {
        Occurrences Occurrences { get; }
        bool WeldmentAssembly { get; }
        bool InPlaceActivated { get; }
    }

    /// <summary>The components placed directly in an assembly (1-based, For Each).</summary>
    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8013000002"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Occurrences : IEnumerable
    {
        int Count { get; }
        Occurrence Item(object Index);
        object Application { get; }
        object Parent { get; }
    }

    /// <summary>A component placed in an assembly: an occurrence of a part, sheet-metal or assembly file.</summary>
    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8013000003"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Occurrence
    {
        string Name { get; }
        object Application { get; }
        object Parent { get; }
        object TopLevelDocument { get; }
        bool Subassembly { get; }
        object OccurrenceDocument { get; }
        string OccurrenceFileName { get; }
        SubOccurrences SubOccurrences { get; }
        bool IsFamilyOfAssembly { get; }
        bool IsNongraphic { get; }
        bool HasNongraphicQuantity { get; }
        double NongraphicQuantity { get; }
        string NongraphicDescription { get; }
        int Quantity { get; }
        int ItemNumber { get; }
        bool IncludeInBom { get; }
        bool Visible { get; set; }
    }

    /// <summary>The occurrences of a sub-assembly seen from the top assembly (1-based, For Each).</summary>
    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8013000004"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface SubOccurrences : IEnumerable
    {
        int Count { get; }
        SubOccurrence Item(object Index);
        object Application { get; }
        object Parent { get; }
    }

    /// <summary>An occurrence inside a sub-assembly, reached from the top assembly.</summary>
    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8013000005"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface SubOccurrence
    {
        string Name { get; }
        object Application { get; }
        object Parent { get; }
        object TopLevelDocument { get; }
        bool Subassembly { get; }
        object SubOccurrenceDocument { get; }
        string SubOccurrenceFileName { get; }
        SubOccurrences SubOccurrences { get; }
        Occurrence ThisAsOccurrence { get; }
        int ItemNumber { get; }
        bool ExcludeFromReports { get; }
        bool Visible { get; set; }
    }
}
