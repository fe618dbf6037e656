// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// The occurrence settings that the ERP export (007) reads. They are kept on a line `occdata`
// right after the occurrence's line (it applies to the occurrence above it):
//   occurrence file=bolt.par quantity=4
//   occdata reference=1 drawings=0 subassembly=0 physical=0 interference=0 locatable=0
//           frame=1 tube=1 pipefitting=1 pipesegment=1 custom="Position=12;Finish=painted"
// Without such a line an occurrence shows in sub-assemblies and drawings, counts for physical
// properties and interference, can be located, is no reference and no frame, tube or pipe part,
// and has no occurrence properties (CustomPropertyValue then answers the name itself).
namespace SEStandIn
{
    using System.Collections.Generic;
    using System.Linq;

    public partial class AssemblyDocument
    {
        /// <summary>True for an assembly that is a family member document (not modelled: False).</summary>
        public bool IsFileFamilyByDocument { get { return false; } }
    }

    public partial class Occurrence
    {
        internal OccurrenceData Data;

        private OccurrenceData D { get { return Data ?? OccurrenceData.Default; } }

        public bool DisplayInSubAssembly { get { return D.DisplayInSubAssembly; } }
        public bool DisplayAsReference { get { return D.DisplayAsReference; } }
        public bool DisplayInDrawings { get { return D.DisplayInDrawings; } }
        public bool IncludeInPhysicalProperties { get { return D.IncludeInPhysicalProperties; } }
        public bool IncludeInInterference { get { return D.IncludeInInterference; } }
        public bool Locatable { get { return D.Locatable; } }
        public bool IsStructuralFrameItem { get { return D.Frame; } }
        public bool IsPipeFitting { get { return D.PipeFitting; } }
        public bool IsPipeSegment { get { return D.PipeSegment; } }
        public bool IsTube() { return D.Tube; }

        public string CustomPropertyValue(string Name)
        {
            string value;
            return D.Custom.TryGetValue(Name, out value) ? value : Name;
        }
    }

    /// <summary>The settings of the occurrence on the line above.</summary>
    [Kind("occdata")]
    public class OccurrenceData : Element
    {
        internal static readonly OccurrenceData Default = new OccurrenceData();

        public bool DisplayInSubAssembly { get; set; } = true;
        public bool DisplayAsReference { get; set; }
        public bool DisplayInDrawings { get; set; } = true;
        public bool IncludeInPhysicalProperties { get; set; } = true;
        public bool IncludeInInterference { get; set; } = true;
        public bool Locatable { get; set; } = true;
        public bool Frame { get; set; }
        public bool Tube { get; set; }
        public bool PipeFitting { get; set; }
        public bool PipeSegment { get; set; }
        public Dictionary<string, string> Custom { get; } = new Dictionary<string, string>();

        private static readonly string[] Keys = { "subassembly", "reference", "drawings", "physical", "interference", "locatable", "frame", "tube", "pipefitting", "pipesegment" };

        internal override void Read(Fields f)
        {
            var occ = Owner.Elements.OfType<Occurrence>().LastOrDefault();
            if (occ == null) throw new System.FormatException("occdata must follow an occurrence line");
            occ.Data = this;
            DisplayInSubAssembly = f.Bool("subassembly", true);
            DisplayAsReference = f.Bool("reference");
            DisplayInDrawings = f.Bool("drawings", true);
            IncludeInPhysicalProperties = f.Bool("physical", true);
            IncludeInInterference = f.Bool("interference", true);
            Locatable = f.Bool("locatable", true);
            Frame = f.Bool("frame");
            Tube = f.Bool("tube");
            PipeFitting = f.Bool("pipefitting");
            PipeSegment = f.Bool("pipesegment");
            foreach (string pair in f.Str("custom").Split(new[] { ';' }, System.StringSplitOptions.RemoveEmptyEntries))
            {
                int eq = pair.IndexOf('=');
                if (eq > 0) Custom[pair.Substring(0, eq)] = pair.Substring(eq + 1);
            }
        }

        internal override void Write(Fields f)
        {
            bool[] values = { DisplayInSubAssembly, DisplayAsReference, DisplayInDrawings, IncludeInPhysicalProperties, IncludeInInterference, Locatable, Frame, Tube, PipeFitting, PipeSegment };
            bool[] defaults = { true, false, true, true, true, true, false, false, false, false };
            for (int i = 0; i < Keys.Length; i++) if (values[i] != defaults[i]) f.Set(Keys[i], values[i]);
            if (Custom.Count > 0) f.Set("custom", string.Join(";", Custom.Select(kv => kv.Key + "=" + kv.Value)));
        }
    }
}
