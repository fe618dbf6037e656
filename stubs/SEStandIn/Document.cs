// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// Documents: read from and saved to the plain-text document file (see Fields.cs). The first line
// names the document's kind (draft, part, sheetmetal, assembly); every later line is an element.
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Text;
    using FW = SolidEdgeFramework_VALRETIA;

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class DocKindAttribute : Attribute
    {
        public DocKindAttribute(string name) { Name = name; }
        public string Name { get; private set; }
    }

    public abstract partial class Document : Container, FW.SolidEdgeDocument
    {
        private string _fullName;
        internal Application App;
        private readonly List<HighlightSet> _highlightSets = new List<HighlightSet>();

        public string FullName { get { return _fullName; } }
        public new string Name { get { return Path.GetFileName(_fullName); } }
        public abstract FW.DocumentTypeConstants Type { get; }
        public object Application { get { return App; } }
        public override object Parent { get { return App; } }
        public bool ReadOnly { get; set; }
        public bool Dirty { get; set; }

        /// <summary>The environment the application reports while this document is active.</summary>
        internal abstract string Environment { get; }

        /// <summary>The CATID of the environment in which this document opens.</summary>
        public abstract string EnvironmentCatid { get; }

        /// <summary>The container whose elements a pick can find (e.g. a draft's active sheet).</summary>
        internal virtual Container LocateRoot { get { return null; } }

        public FW.HighlightSets HighlightSets { get { return new HighlightSets(this, _highlightSets); } }

        internal static Document Load(Application app, string path)
        {
            string[] lines = File.ReadAllLines(path, Encoding.UTF8);
            Document doc = null;
            var stack = new Stack<Container>();
            foreach (string raw in lines)
            {
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith("#")) continue;
                Fields f = Fields.Parse(line);
                if (doc == null)
                {
                    Type t = typeof(Document).Assembly.GetTypes().FirstOrDefault(x =>
                        x.GetCustomAttribute<DocKindAttribute>() != null && x.GetCustomAttribute<DocKindAttribute>().Name == f.Kind);
                    if (t == null) throw new FormatException(path + ": the first line must name the document kind, not " + f.Kind);
                    doc = (Document)Activator.CreateInstance(t, true);
                    doc.App = app;
                    doc._fullName = Path.GetFullPath(path);
                    doc.Read(f);
                    stack.Push(doc);
                    continue;
                }
                if (f.Kind == "end") { if (stack.Count > 1) stack.Pop(); continue; }
                Type kind = Kinds.Find(f.Kind);
                int level = Kinds.Level(kind);
                if (level > 0) while (stack.Count > level) stack.Pop();
                var e = (Element)Activator.CreateInstance(kind, true);
                e.Name = f.Str("name", null);
                stack.Peek().Add(e);
                e.Read(f);
                if (e is Container && level > 0) stack.Push((Container)e);
            }
            if (doc == null) throw new FormatException(path + ": empty document file");
            doc.Loaded();
            return doc;
        }

        /// <summary>Called once all lines are read.</summary>
        internal virtual void Loaded() { }

        /// <summary>The document as the lines of its file.</summary>
        public string ToText()
        {
            var sb = new StringBuilder();
            var head = new Fields(DocKind);
            Write(head);
            sb.AppendLine(head.ToString());
            WriteElements(this, sb, "");
            return sb.ToString();
        }

        private static void WriteElements(Container c, StringBuilder sb, string indent)
        {
            foreach (var e in c.Elements)
            {
                string kind = KindOf(e.GetType());
                if (kind == null || !e.Saved) continue;
                var f = new Fields(kind);
                f.Set("name", e.Name);
                e.Write(f);
                sb.Append(indent).AppendLine(f.ToString());
                var inner = e as Container;
                if (inner != null && inner.Elements.Count > 0)
                {
                    WriteElements(inner, sb, indent + "  ");
                    if (Kinds.Level(e.GetType()) > 1) sb.Append(indent).AppendLine("end");
                }
            }
        }

        internal string DocKind { get { return GetType().GetCustomAttribute<DocKindAttribute>().Name; } }

        public void Save() { SaveAs(_fullName); }

        public void SaveAs(string NewName)
        {
            File.WriteAllText(NewName, ToText(), new UTF8Encoding(false));
            _fullName = Path.GetFullPath(NewName);
            Dirty = false;
        }

        public void Close(object SaveChanges)
        {
            if (SaveChanges is bool && (bool)SaveChanges) Save();
            App.CloseDocument(this);
        }
    }

    /// <summary>A set of elements drawn highlighted.</summary>
    public class HighlightSet : FW.HighlightSet
    {
        internal readonly List<object> Items = new List<object>();
        private readonly List<HighlightSet> _owner;

        internal HighlightSet(List<HighlightSet> owner) { _owner = owner; }

        public int Color { get; set; }
        public int Count { get { return Items.Count; } }
        public void AddItem(object Item) { Items.Add(Item); }
        public void RemoveAll() { Items.Clear(); }
        /// <summary>
        /// Draw has an empty body in this stub, so a highlight set only collects its items in Items
        /// and nothing is drawn, unlike Solid Edge, where Draw shows the set's highlighting in the
        /// window.
        /// </summary>
        public void Draw() { }
        public void Delete() { _owner.Remove(this); }
    }

    public class HighlightSets : FW.HighlightSets
    {
        private readonly List<HighlightSet> _sets;

        internal HighlightSets(Document doc, List<HighlightSet> sets) { _sets = sets; Parent = doc; }

        public object Parent { get; private set; }
        public int Count { get { return _sets.Count; } }
        public FW.HighlightSet Add() { var h = new HighlightSet(_sets); _sets.Add(h); return h; }
        public FW.HighlightSet Item(object Index) { return _sets[Convert.ToInt32(Index) - 1]; }
        public System.Collections.IEnumerator GetEnumerator() { return _sets.ToList().GetEnumerator(); }
    }
}
