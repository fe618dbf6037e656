// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// A pick on a line inside a drawing view hands over a Reference to it, as Solid Edge does: the
// element (Object) and the drawing view that holds it, directly or on its sheet (Parent,
// ImmediateParent).
namespace SEStandIn
{
    using FW = SolidEdgeFramework_VALRETIA;

    public class Reference : FW.Reference
    {
        private readonly Element _element;

        internal Reference(Element element) { _element = element; }

        public object Object { get { return _element; } }
        public object Parent { get { return _element.Owner is ViewSheet ? _element.Owner.Owner : _element.Parent; } }
        public object ImmediateParent { get { return Parent; } }
        public FW.ObjectType Type { get { return FW.ObjectType.igReference; } }
    }

    public partial class DVLine2d
    {
        internal override object Located { get { return new Reference(this); } }
    }

    public partial class Line2d
    {
        internal override object Located { get { return Owner is DrawingView || Owner is ViewSheet ? new Reference(this) : (object)this; } }
    }
}
