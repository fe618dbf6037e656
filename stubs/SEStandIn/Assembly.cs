// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// Assembly documents: first line `assembly ...`, then one line per placed component:
//   occurrence file=parts/bracket.par quantity=1 [name=bracket.par:1] [itemnumber=1] [bom=0]
//              [visible=0] [nongraphic=1 ngquantity=2.5 ngdescription=m]
// `file` names the component's document file relative to the assembly file (a family member as
// "file.asm!Member"). The component's document is loaded through the application when asked for
// (OccurrenceDocument), so sub-assemblies reach their own occurrences: SubOccurrences walk them
// as seen from the top assembly. A sub-occurrence's visibility belongs to the top assembly and is
// kept there as a line `subvisible path=sub.asm:1/bolt.par:1 visible=0`. Other parts add their
// members in partial files Assembly.*.cs.
namespace SEStandIn
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using FA = SolidEdgeAssembly_VALRETIA;
    using FW = SolidEdgeFramework_VALRETIA;

    [DocKind("assembly")]
    public partial class AssemblyDocument : Document, FA.AssemblyDocument
    {
        public override FW.DocumentTypeConstants Type { get { return FW.DocumentTypeConstants.igAssemblyDocument; } }
        internal override string Environment { get { return "Assembly"; } }
        public override string EnvironmentCatid { get { return "{26618395-09D6-11d1-BA07-080036230602}"; } }

        public FA.Occurrences Occurrences { get { return new Occurrences(this); } }
        public bool WeldmentAssembly { get; set; }
        public bool InPlaceActivated { get; set; }

        internal override IEnumerable<string> UsedFiles
        {
            get { return Of<Occurrence>().Select(o => Occurrence.WithoutMember(o.OccurrenceFileName)).Distinct(StringComparer.OrdinalIgnoreCase); }
        }

        internal SubOccurrenceState SubState(string path)
        {
            return Of<SubOccurrenceState>().FirstOrDefault(s => s.Path == path);
        }
    }

    public class Occurrences : ElementList<Occurrence>, FA.Occurrences
    {
        internal Occurrences(Container c) : base(c) { }
        public FA.Occurrence Item(object Index) { return ItemOf(Index); }
        public object Application { get { return ((Document)Holder).App; } }
    }

    /// <summary>A component placed in an assembly (one line of the assembly's document file).</summary>
    [Kind("occurrence")]
    public partial class Occurrence : Element, FA.Occurrence
    {
        /// <summary>The file as the document file names it (relative to the assembly).</summary>
        public string File { get; set; } = "";
        public int Quantity { get; set; } = 1;
        public int ItemNumber { get; set; }
        public bool IncludeInBom { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool IsNongraphic { get; set; }
        public bool HasNongraphicQuantity { get; set; }
        public double NongraphicQuantity { get; set; }
        public string NongraphicDescription { get; set; } = "";

        public object Application { get { return OwnerDocument.App; } }
        public object TopLevelDocument { get { return OwnerDocument; } }
        public string OccurrenceFileName { get { return OwnerDocument.ResolvePath(File); } }
        public bool IsFamilyOfAssembly { get { return File.Contains("!"); } }

        /// <summary>The component's document, loaded through the application (null when its file is missing).</summary>
        public object OccurrenceDocument { get { return OwnerDocument.App.LoadModel(WithoutMember(OccurrenceFileName)); } }

        public bool Subassembly { get { return OccurrenceDocument is AssemblyDocument; } }

        /// <summary>The sub-assembly's occurrences as seen from this assembly (none for a part).</summary>
        public FA.SubOccurrences SubOccurrences
        {
            get { return new SubOccurrences((AssemblyDocument)OwnerDocument, Name, OccurrenceDocument as AssemblyDocument, this); }
        }

        internal static string WithoutMember(string file)
        {
            int i = file.LastIndexOf('!');
            return i < 0 ? file : file.Substring(0, i);
        }

        internal override void Read(Fields f)
        {
            File = f.Str("file");
            Quantity = f.Int("quantity", 1);
            ItemNumber = f.Int("itemnumber");
            IncludeInBom = f.Bool("bom", true);
            Visible = f.Bool("visible", true);
            IsNongraphic = f.Bool("nongraphic");
            HasNongraphicQuantity = f.Has("ngquantity");
            NongraphicQuantity = f.Num("ngquantity");
            NongraphicDescription = f.Str("ngdescription");
            if (!f.Has("name"))
            {
                // As Solid Edge names occurrences: file name and a running number per file.
                string stem = Path.GetFileName(WithoutMember(File.Replace('\\', '/')).Replace('/', Path.DirectorySeparatorChar));
                Name = stem + ":" + Owner.Of<Occurrence>().Count(o => o.File == File);
            }
        }

        internal override void Write(Fields f)
        {
            f.Set("file", File).Set("quantity", Quantity);
            if (ItemNumber != 0) f.Set("itemnumber", ItemNumber);
            if (!IncludeInBom) f.Set("bom", false);
            if (!Visible) f.Set("visible", false);
            if (IsNongraphic) f.Set("nongraphic", true);
            if (HasNongraphicQuantity) f.Set("ngquantity", NongraphicQuantity);
            if (NongraphicDescription.Length > 0) f.Set("ngdescription", NongraphicDescription);
        }
    }

    /// <summary>The occurrences of a sub-assembly, reached from the top assembly along a path of occurrence names.</summary>
    public class SubOccurrences : FA.SubOccurrences
    {
        private readonly AssemblyDocument _top;
        private readonly string _path;
        private readonly AssemblyDocument _sub;

        internal SubOccurrences(AssemblyDocument top, string path, AssemblyDocument sub, object parent)
        {
            _top = top;
            _path = path;
            _sub = sub;
            Parent = parent;
        }

        private List<SubOccurrence> List
        {
            get
            {
                if (_sub == null) return new List<SubOccurrence>();
                return _sub.Of<Occurrence>().Select(o => new SubOccurrence(_top, _path, o, Parent)).ToList();
            }
        }

        public int Count { get { return List.Count; } }
        public object Application { get { return _top.App; } }
        public object Parent { get; private set; }

        public FA.SubOccurrence Item(object Index)
        {
            if (Index is string) return List.First(s => s.Name == (string)Index);
            return List[Convert.ToInt32(Index) - 1];
        }

        public IEnumerator GetEnumerator() { return List.GetEnumerator(); }
    }

    /// <summary>An occurrence inside a sub-assembly as seen from the top assembly.</summary>
    public class SubOccurrence : FA.SubOccurrence
    {
        private readonly AssemblyDocument _top;
        private readonly Occurrence _inner;

        internal SubOccurrence(AssemblyDocument top, string parentPath, Occurrence inner, object parent)
        {
            _top = top;
            _inner = inner;
            Path = parentPath + "/" + inner.Name;
            Parent = parent;
        }

        /// <summary>The occurrence names from the top assembly down to this one, joined by '/'.</summary>
        public string Path { get; private set; }

        public string Name { get { return _inner.Name; } }
        public object Application { get { return _top.App; } }
        public object Parent { get; private set; }
        public object TopLevelDocument { get { return _top; } }
        public bool Subassembly { get { return _inner.Subassembly; } }
        public object SubOccurrenceDocument { get { return _inner.OccurrenceDocument; } }
        public string SubOccurrenceFileName { get { return _inner.OccurrenceFileName; } }
        public FA.Occurrence ThisAsOccurrence { get { return _inner; } }
        public int ItemNumber { get { return _inner.ItemNumber; } }
        public bool ExcludeFromReports { get { return !_inner.IncludeInBom; } }

        public FA.SubOccurrences SubOccurrences
        {
            get { return new SubOccurrences(_top, Path, _inner.OccurrenceDocument as AssemblyDocument, this); }
        }

        /// <summary>Shown unless the top assembly hides it (or the sub-assembly hides its occurrence).</summary>
        public bool Visible
        {
            get { var s = _top.SubState(Path); return s == null ? _inner.Visible : s.Visible; }
            set
            {
                var s = _top.SubState(Path) ?? _top.Add(new SubOccurrenceState { Path = Path });
                s.Visible = value;
                _top.Dirty = true;
            }
        }
    }

    /// <summary>The top assembly's setting for one sub-occurrence (its visibility).</summary>
    [Kind("subvisible")]
    public class SubOccurrenceState : Element
    {
        public string Path { get; set; }
        public bool Visible { get; set; } = true;

        internal override void Read(Fields f) { Path = f.Str("path"); Visible = f.Bool("visible", true); }
        internal override void Write(Fields f) { f.Set("path", Path).Set("visible", Visible); }
    }
}
