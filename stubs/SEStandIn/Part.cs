// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// Part and sheet-metal documents: a document file whose first line is `part ...` or
// `sheetmetal ...` (summary fields: see Document.Summary.cs). They hold no elements of their own
// here; other parts add theirs (properties, material, ...) in partial files Part.*.cs.
// A kind that reads more fields of the first line overrides Read/Write and calls base first.
namespace SEStandIn
{
    using FP = SolidEdgePart_VALRETIA;
    using FW = SolidEdgeFramework_VALRETIA;

    [DocKind("part")]
    public partial class PartDocument : Document, FP.PartDocument
    {
        public override FW.DocumentTypeConstants Type { get { return FW.DocumentTypeConstants.igPartDocument; } }
        internal override string Environment { get { return "Part"; } }
        public override string EnvironmentCatid { get { return "{26618396-09D6-11d1-BA07-080036230602}"; } }
    }

    [DocKind("sheetmetal")]
    public partial class SheetMetalDocument : Document, FP.SheetMetalDocument
    {
        public override FW.DocumentTypeConstants Type { get { return FW.DocumentTypeConstants.igSheetMetalDocument; } }
        internal override string Environment { get { return "SheetMetal"; } }
        public override string EnvironmentCatid { get { return "{26618398-09D6-11D1-BA07-080036230602}"; } }
    }
}
