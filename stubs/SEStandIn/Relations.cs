// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// A sheet's 2D relations, as Intersection Point 2D (003) adds them: each is an element of the
// sheet, "relation type=keypoint obj1=Line3 key1=2 obj2=Line4 key2=2" or "relation type=colinear
// obj1=... obj2=...", naming the related elements (key points of a line: 1 = start, 2 = end).
namespace SEStandIn
{
    using System;
    using System.Linq;
    using FS = SolidEdgeFrameworkSupport_VALRETIA;

    [Kind("relation")]
    public class Relation2d : Element
    {
        public string RelationType { get; set; }
        public string Object1 { get; set; }
        public int Key1 { get; set; }
        public string Object2 { get; set; }
        public int Key2 { get; set; }

        internal override void Read(Fields f)
        {
            RelationType = f.Str("type"); Object1 = f.Str("obj1"); Key1 = f.Int("key1"); Object2 = f.Str("obj2"); Key2 = f.Int("key2");
        }

        internal override void Write(Fields f)
        {
            f.Set("type", RelationType).Set("obj1", Object1);
            if (Key1 != 0) f.Set("key1", Key1);
            f.Set("obj2", Object2);
            if (Key2 != 0) f.Set("key2", Key2);
        }
    }

    public class Relations2d : ElementList<Relation2d>, FS.Relations2d
    {
        internal Relations2d(Container c) : base(c) { }

        public object AddKeypoint(object Object1, int KeypointIndex1, object Object2, int KeypointIndex2)
        {
            return Holder.Add(new Relation2d { RelationType = "keypoint", Object1 = NameOf(Object1), Key1 = KeypointIndex1, Object2 = NameOf(Object2), Key2 = KeypointIndex2 });
        }

        public object AddColinear(object Object1, object Object2)
        {
            return Holder.Add(new Relation2d { RelationType = "colinear", Object1 = NameOf(Object1), Object2 = NameOf(Object2) });
        }

        /// <summary>The name of a related element, which must belong to the sheet's document.</summary>
        private string NameOf(object o)
        {
            var e = o as Element;
            if (e == null || e.OwnerDocument != Holder.OwnerDocument || !Holder.OwnerDocument.AllElements().Contains(e))
                throw new ArgumentException("Relations2d: not an element of the document: " + o);
            return e.Name;
        }
    }

    public partial class Sheet
    {
        public FS.Relations2d Relations2d { get { return new Relations2d(this); } }
    }
}
