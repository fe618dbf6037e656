// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// A document's file properties (Document.Properties, read late-bound): the property sets
// SummaryInformation, DocumentSummaryInformation, ExtendedSummaryInformation, ProjectInformation,
// MechanicalModeling and Custom. The standard properties of each set always exist (empty until
// set) with their numbers within the set (PropertyByID); a document file line sets a value or
// adds a custom property:
//   property set=Custom name=Finish value=painted [type=string|long|double|bool|date]
// (set defaults to Custom). Title, Author, Last Author, Document Number and Revision are the
// document's summary information (first line: title, author, lastsavedby, documentnumber,
// revision), Material and Hardware its model data (Part.ModelData.cs): a property line naming one of
// them sets that data.
namespace SEStandIn
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using FW = SolidEdgeFramework_VALRETIA;

    public abstract partial class Document
    {
        /// <summary>The property sets (SE answers them late-bound as Document.Properties).</summary>
        public FW.PropertySets Properties { get { return new PropertySets(this); } }
    }

    /// <summary>A property value (document file line `property`), or a standard property of a set.</summary>
    [Kind("property")]
    public class Property : Element, FW.Property
    {
        private object _value = "";
        private Func<object> _get;
        private Action<object> _set;

        public string Set { get; set; } = "Custom";
        public int ID { get; set; }
        public int Type { get; set; } = 31;

        public object Value
        {
            get { return _get != null ? _get() : _value; }
            set
            {
                if (_set != null) { _set(value); return; }
                _value = value ?? "";
                Type = TypeOf(_value);
                if (Owner == null && Doc != null) Doc.Add(this); // a standard property gets its value
                if (Doc != null) Doc.Dirty = true;
            }
        }

        /// <summary>The document of a standard property that is not (yet) a line of the file.</summary>
        internal Document Doc;

        public void Delete()
        {
            if (Owner != null) { OwnerDocument.Dirty = true; base.Delete(); }
        }

        internal static int TypeOf(object v)
        {
            if (v is int || v is short || v is long) return 3;
            if (v is double || v is float) return 5;
            if (v is bool) return 11;
            if (v is DateTime) return 64;
            return 31;
        }

        private static readonly Dictionary<string, int> TypeCodes = new Dictionary<string, int> { { "long", 3 }, { "double", 5 }, { "bool", 11 }, { "string", 31 }, { "date", 64 } };

        internal override void Read(Fields f)
        {
            Set = f.Str("set", "Custom");
            string text = f.Str("value");
            int type;
            if (!TypeCodes.TryGetValue(f.Str("type", "string"), out type)) throw new FormatException("Unknown property type " + f.Str("type"));
            object v = text;
            if (type == 3) v = int.Parse(text, CultureInfo.InvariantCulture);
            else if (type == 5) v = double.Parse(text, CultureInfo.InvariantCulture);
            else if (type == 11) v = f.Bool("value");
            else if (type == 64) v = DateTime.Parse(text, CultureInfo.InvariantCulture);
            var standard = PropertySets.Standard(OwnerDocument, Set, Name);
            if (standard != null && standard._set != null)
            {
                standard._set(v); // summary information or model data: kept there, not as a line
                Owner.Elements.Remove(this);
                return;
            }
            _value = v;
            Type = type;
            ID = standard != null ? standard.ID : 0;
        }

        internal override void Write(Fields f)
        {
            f.Set("set", Set);
            f.Set("value", Type == 64 ? ((DateTime)_value).ToString("s", CultureInfo.InvariantCulture) : _value);
            if (Type != 31) f.Set("type", TypeCodes.First(kv => kv.Value == Type).Key);
        }

        internal static Property Bound(Document doc, string set, string name, int id, Func<object> get, Action<object> put)
        {
            return new Property { Name = name, Set = set, ID = id, Doc = doc, _get = get, _set = put };
        }
    }

    /// <summary>One property set of a document.</summary>
    public class Properties : FW.Properties
    {
        private readonly Document _doc;

        internal Properties(Document doc, string name) { _doc = doc; Name = name; }

        public string Name { get; private set; }

        private List<Property> List
        {
            get
            {
                var own = _doc.Of<Property>().Where(p => p.Set == Name).ToList();
                var all = PropertySets.StandardOf(_doc, Name).Select(s => own.FirstOrDefault(p => p.Name == s.Name) ?? s).ToList();
                all.AddRange(own.Where(p => !all.Contains(p)));
                return all;
            }
        }

        public int Count { get { return List.Count; } }

        public FW.Property Item(object Index)
        {
            var list = List;
            if (Index is string)
            {
                var p = list.FirstOrDefault(x => x.Name == (string)Index);
                if (p == null) throw new ArgumentException("No property " + Index + " in " + Name);
                return p;
            }
            return list[Convert.ToInt32(Index) - 1];
        }

        public FW.Property PropertyByID(int ID)
        {
            var p = List.FirstOrDefault(x => x.ID == ID && x.ID != 0);
            if (p == null) throw new ArgumentException("No property with ID " + ID + " in " + Name);
            return p;
        }

        /// <summary>Adds the property, or gives an existing one of that name the new value.</summary>
        public FW.Property Add(string Name, object Value)
        {
            var p = List.FirstOrDefault(x => x.Name == Name) ?? new Property { Name = Name, Set = this.Name, Doc = _doc };
            p.Value = Value;
            return p;
        }

        public void Save() { _doc.Dirty = true; }

        public IEnumerator GetEnumerator() { return List.GetEnumerator(); }
    }

    public class PropertySets : FW.PropertySets
    {
        private static readonly string[] SetNames = { "SummaryInformation", "DocumentSummaryInformation", "ExtendedSummaryInformation", "ProjectInformation", "MechanicalModeling", "Custom" };

        /// <summary>The standard properties: set, name, number within the set.</summary>
        private static readonly Tuple<string, string, int>[] Table =
        {
            T("SummaryInformation", "Title", 2), T("SummaryInformation", "Subject", 3), T("SummaryInformation", "Author", 4),
            T("SummaryInformation", "Keywords", 5), T("SummaryInformation", "Comments", 6), T("SummaryInformation", "Template", 7),
            T("SummaryInformation", "Last Author", 8), T("SummaryInformation", "Creation Date", 12), T("SummaryInformation", "Last Save Date", 13),
            T("SummaryInformation", "Application Name", 18),
            T("DocumentSummaryInformation", "Category", 2), T("DocumentSummaryInformation", "Manager", 9), T("DocumentSummaryInformation", "Company", 10),
            T("ExtendedSummaryInformation", "Saving Application", 2), T("ExtendedSummaryInformation", "Document ID", 6),
            T("ExtendedSummaryInformation", "Status", 7), T("ExtendedSummaryInformation", "Username", 8),
            T("ExtendedSummaryInformation", "Creation Locale", 9), T("ExtendedSummaryInformation", "Hardware", 14),
            T("ProjectInformation", "Document Number", 2), T("ProjectInformation", "Revision", 3), T("ProjectInformation", "Project Name", 4),
            T("MechanicalModeling", "Material", 3),
        };

        private static Tuple<string, string, int> T(string set, string name, int id) { return Tuple.Create(set, name, id); }

        private readonly Document _doc;

        internal PropertySets(Document doc) { _doc = doc; }

        internal static IEnumerable<Property> StandardOf(Document doc, string set)
        {
            return Table.Where(t => t.Item1 == set).Select(t => Standard(doc, set, t.Item2));
        }

        /// <summary>A standard property (bound to the document's data where it keeps it), or null.</summary>
        internal static Property Standard(Document doc, string set, string name)
        {
            var t = Table.FirstOrDefault(x => x.Item1 == set && x.Item2 == name);
            if (t == null) return null;
            var s = doc.SummaryInfo as SummaryInfo;
            if (s != null && name == "Title") return Property.Bound(doc, set, name, t.Item3, () => s.Title, v => s.Title = Convert.ToString(v, CultureInfo.InvariantCulture));
            if (s != null && name == "Author") return Property.Bound(doc, set, name, t.Item3, () => s.Author, v => s.Author = Convert.ToString(v, CultureInfo.InvariantCulture));
            if (s != null && name == "Last Author") return Property.Bound(doc, set, name, t.Item3, () => s.LastSavedBy, v => s.LastSavedBy = Convert.ToString(v, CultureInfo.InvariantCulture));
            if (s != null && name == "Document Number") return Property.Bound(doc, set, name, t.Item3, () => s.DocumentNumber, v => s.DocumentNumber = Convert.ToString(v, CultureInfo.InvariantCulture));
            if (s != null && name == "Revision") return Property.Bound(doc, set, name, t.Item3, () => s.RevisionNumber, v => s.RevisionNumber = Convert.ToString(v, CultureInfo.InvariantCulture));
            if (name == "Material") return Property.Bound(doc, set, name, t.Item3, () => doc.Material, v => doc.Material = Convert.ToString(v, CultureInfo.InvariantCulture));
            if (name == "Hardware") return Property.Bound(doc, set, name, t.Item3, () => doc.HardwareFile, v => doc.HardwareFile = Convert.ToBoolean(v, CultureInfo.InvariantCulture));
            return new Property { Name = name, Set = set, ID = t.Item3, Doc = doc, Type = name.EndsWith("Date") ? 64 : 31 };
        }

        public int Count { get { return SetNames.Length; } }

        public FW.Properties Item(object Index)
        {
            string name = Index is string ? SetNames.FirstOrDefault(n => string.Equals(n, (string)Index, StringComparison.OrdinalIgnoreCase))
                                          : SetNames[Convert.ToInt32(Index) - 1];
            if (name == null) throw new ArgumentException("No property set " + Index);
            return new Properties(_doc, name);
        }

        public IEnumerator GetEnumerator() { return SetNames.Select(n => new Properties(_doc, n)).ToList().GetEnumerator(); }
    }
}
