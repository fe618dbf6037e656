// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// The in-memory model: elements, containers (document, sheet, drawing view) and the registry of
// element kinds of the document file. A class marked [Kind("x")] reads and writes the lines
// "x key=value ..."; a container kind opens a level that later lines fill.
namespace SEStandIn
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class KindAttribute : Attribute
    {
        public KindAttribute(string name) { Name = name; }
        public string Name { get; private set; }
        /// <summary>1 = child of the document (wherever its line stands), 2 = child of a sheet; 0 = of the container read last.</summary>
        public int Level { get; set; }
    }

    /// <summary>Anything a document holds: one line of the document file.</summary>
    public abstract class Element
    {
        public string Name { get; set; }
        internal Container Owner;
        public virtual object Parent { get { return Owner; } }

        internal virtual void Read(Fields f) { }
        internal virtual void Write(Fields f) { }

        /// <summary>Distance of a point (owner's coordinates, m) to the element, for the locate.</summary>
        internal virtual double Distance(double x, double y) { return double.PositiveInfinity; }

        /// <summary>Locate filter numbers (as the tools pass them) that let this element be found.</summary>
        internal virtual int[] LocateFilters { get { return new int[0]; } }

        /// <summary>False for an element that the document file leaves out (e.g. an empty view sheet).</summary>
        internal virtual bool Saved { get { return true; } }

        /// <summary>What a pick on this element hands over to the tool.</summary>
        internal virtual object Located { get { return this; } }

        public virtual void Delete() { if (Owner != null) Owner.Elements.Remove(this); }

        internal Document OwnerDocument
        {
            get { Element e = this; while (e != null && !(e is Document)) e = e.Owner; return (Document)e; }
        }

        internal static string KindOf(Type t)
        {
            var k = t.GetCustomAttribute<KindAttribute>();
            return k == null ? null : k.Name;
        }
    }

    /// <summary>An element that holds other elements (document, sheet, drawing view).</summary>
    public abstract class Container : Element
    {
        internal readonly List<Element> Elements = new List<Element>();

        internal IEnumerable<T> Of<T>() { return Elements.OfType<T>(); }

        internal T Add<T>(T e) where T : Element
        {
            e.Owner = this;
            if (string.IsNullOrEmpty(e.Name)) e.Name = NewName(Element.KindOf(e.GetType()) ?? "Element");
            Elements.Add(e);
            return e;
        }

        internal string NewName(string kind)
        {
            string stem = char.ToUpperInvariant(kind[0]) + kind.Substring(1);
            int n = 1;
            while (OwnerDocument != null && OwnerDocument.AllElements().Any(x => x.Name == stem + n)) n++;
            return stem + n;
        }

        internal IEnumerable<Element> AllElements()
        {
            foreach (var e in Elements)
            {
                yield return e;
                var c = e as Container;
                if (c != null) foreach (var d in c.AllElements()) yield return d;
            }
        }

        /// <summary>Maps a point of this container's coordinates to its owner's (identity here).</summary>
        internal virtual void ToOwner(double x, double y, out double ox, out double oy) { ox = x; oy = y; }
        internal virtual void FromOwner(double ox, double oy, out double x, out double y) { x = ox; y = oy; }

        /// <summary>The nearest element within tol of (x, y) that passes the filter, searching nested containers.</summary>
        internal Element Locate(double x, double y, ICollection<int> filter, double tol, ref double best)
        {
            Element found = null;
            foreach (var e in Elements)
            {
                var c = e as Container;
                if (c != null)
                {
                    double cx, cy;
                    c.FromOwner(x, y, out cx, out cy);
                    var inner = c.Locate(cx, cy, filter, tol / c.Scale, ref best);
                    if (inner != null) found = inner;
                }
                bool passes = filter.Count == 0 || filter.Contains(0) || e.LocateFilters.Any(filter.Contains);
                double d = e.Distance(x, y);
                if (passes && d <= tol && d < best) { best = d; found = e; }
            }
            return found;
        }

        internal virtual double Scale { get { return 1.0; } }
    }

    /// <summary>A typed, 1-based collection view over a container's elements (Count, Item, For Each).</summary>
    public class ElementList<T> : IEnumerable where T : Element
    {
        protected readonly Container Holder;

        internal ElementList(Container holder) { Holder = holder; }

        public int Count { get { return Holder.Of<T>().Count(); } }

        public T ItemOf(object index)
        {
            if (index is string) return Holder.Of<T>().First(e => e.Name == (string)index);
            return Holder.Of<T>().ElementAt(Convert.ToInt32(index) - 1);
        }

        public object Parent { get { return Holder; } }

        public IEnumerator GetEnumerator() { return Holder.Of<T>().ToList().GetEnumerator(); }
    }

    /// <summary>Finds the classes of each element kind.</summary>
    internal static class Kinds
    {
        private static Dictionary<string, Type> _types;

        internal static Type Find(string kind)
        {
            if (_types == null)
            {
                _types = new Dictionary<string, Type>();
                foreach (var t in typeof(Kinds).Assembly.GetTypes())
                {
                    var k = t.GetCustomAttribute<KindAttribute>();
                    if (k != null) _types[k.Name] = t;
                }
            }
            Type found;
            if (!_types.TryGetValue(kind, out found)) throw new FormatException("Unknown element kind in document file: " + kind);
            return found;
        }

        internal static int Level(Type t)
        {
            var k = t.GetCustomAttribute<KindAttribute>();
            return k == null ? 0 : k.Level;
        }
    }
}
