// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// The model data of part and sheet-metal documents that the ERP export (007) reads, kept on the
// first line of the document file:
//   part documentnumber=P-100 revision=A material=Steel [hardware=1]
//   sheetmetal documentnumber=S-200 revision=B material=Aluminium thickness=0.002 gauge="Al 2 mm"
// (thickness in metres). GetGlobalParameter answers the material (igPartMaterial) and the
// sheet-metal thickness (igMaterialThickness); the material table (Application.GetMaterialTable)
// answers the gauge a sheet-metal document uses. The properties MechanicalModeling/Material and
// ExtendedSummaryInformation/Hardware are the same data (Properties.cs).
namespace SEStandIn
{
    using System;
    using FP = SolidEdgePart_VALRETIA;
    using FW = SolidEdgeFramework_VALRETIA;

    public abstract partial class Document
    {
        public string Material { get; set; } = "";
        public bool HardwareFile { get; set; }
        /// <summary>Sheet-metal thickness in metres (0 for other documents).</summary>
        public double Thickness { get; set; }
        /// <summary>The material table entry (gauge) of a sheet-metal document.</summary>
        public string Gauge { get; set; } = "";

        public void GetGlobalParameter(object Parameter, ref object Value)
        {
            if (Parameter is FP.PartGlobalConstants && (FP.PartGlobalConstants)Parameter == FP.PartGlobalConstants.igPartMaterial
                && (this is PartDocument || this is SheetMetalDocument))
                Value = Material;
            else if (Parameter is FP.SheetMetalGlobalConstants && (FP.SheetMetalGlobalConstants)Parameter == FP.SheetMetalGlobalConstants.igMaterialThickness
                && this is SheetMetalDocument)
                Value = Thickness;
            else
                throw new ArgumentException("No global parameter " + Parameter + " in a " + DocKind + " document");
        }

        internal void ReadModelData(Fields f)
        {
            Material = f.Str("material");
            HardwareFile = f.Bool("hardware");
            Thickness = f.Num("thickness");
            Gauge = f.Str("gauge");
        }

        internal void WriteModelData(Fields f)
        {
            if (Material.Length > 0) f.Set("material", Material);
            if (HardwareFile) f.Set("hardware", true);
            if (Thickness != 0) f.Set("thickness", Thickness);
            if (Gauge.Length > 0) f.Set("gauge", Gauge);
        }
    }

    public partial class PartDocument
    {
        internal override void Read(Fields f) { base.Read(f); ReadModelData(f); }
        internal override void Write(Fields f) { base.Write(f); WriteModelData(f); }
    }

    public partial class SheetMetalDocument
    {
        internal override void Read(Fields f) { base.Read(f); ReadModelData(f); }
        internal override void Write(Fields f) { base.Write(f); WriteModelData(f); }
    }

    public partial class Application
    {
        /// <summary>The material table (called late-bound through a document's Parent).</summary>
        public FW.MatTable GetMaterialTable() { return new MatTable(); }
    }

    public class MatTable : FW.MatTable
    {
        public void GetCurrentGageName(object pDocument, ref string GageName)
        {
            var doc = pDocument as Document;
            if (doc == null) throw new ArgumentException("not a document");
            GageName = doc.Gauge;
        }
    }
}
