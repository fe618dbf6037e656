// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// A document's line styles: "style name=Visible width=0.00035" lines, which belong to the document
// wherever they stand; the active style is the one new geometry is drawn with ("active=1").
// Making a style active that doesn't exist fails, as in Solid Edge.
namespace SEStandIn
{
    using System.Linq;
    using FW = SolidEdgeFramework_VALRETIA;

    [Kind("style", Level = 1)]
    public partial class LinearStyle : Element, FW.LinearStyle
    {
        public double Width { get; set; } = 0.00035;
        internal bool IsActive;

        internal override void Read(Fields f) { Width = f.Num("width", 0.00035); IsActive = f.Bool("active"); }
        internal override void Write(Fields f) { f.Set("width", Width); if (IsActive) f.Set("active", true); }
    }

    public class LinearStyles : ElementList<LinearStyle>, FW.LinearStyles
    {
        internal LinearStyles(Container c) : base(c) { }

        public FW.LinearStyle Item(object Index) { return ItemOf(Index); }

        public string Active
        {
            get { var a = Holder.Of<LinearStyle>().FirstOrDefault(s => s.IsActive); return a == null ? "" : a.Name; }
            set
            {
                if (!Holder.Of<LinearStyle>().Any(s => s.Name == value)) throw new System.ArgumentException("No line style named " + value);
                foreach (var s in Holder.Of<LinearStyle>()) s.IsActive = s.Name == value;
            }
        }

        /// <summary>A new style named Name, copied from the style named Parent.</summary>
        public FW.LinearStyle Add(string Name, string Parent)
        {
            var from = Holder.Of<LinearStyle>().FirstOrDefault(s => s.Name == Parent);
            return Holder.Add(new LinearStyle { Name = Name, Width = from == null ? 0.00035 : from.Width });
        }
    }

    public partial class DraftDocument
    {
        public FW.LinearStyles LinearStyles { get { return new LinearStyles(this); } }
    }
}
