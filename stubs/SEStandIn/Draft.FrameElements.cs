// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// The document-file lines of what the 005 library (DraftBoundary, SE_2dArea) reads on a sheet
// (the members themselves: Model.SheetAndModelMembers.cs):
//   setup width=0.42 height=0.297 [background=<sheet name>] [showbackground=0]   (the sheet's setup)
//   linestring points=x1,y1;x2,y2;...                      (a polyline)
//   textbox x=.. y=.. width=.. height=.. [text=..]         (x, y: the top-left corner)
//   balloon x=.. y=.. textwidth=.. [height=0.0035] [callout=1] [leader=0] [rotation=0] [text=..]
//   block name=.. / lines and line strings / end          (a block occurrence, sheet coordinates)
// A background sheet is a `sheet section=igBackgroundSection` that a working sheet's setup names.
namespace SEStandIn
{
    using System;
    using System.Globalization;
    using System.Linq;

    [Kind("setup")]
    public partial class SheetSetup
    {
        internal override void Read(Fields f)
        {
            SheetWidth = f.Num("width", 0.297); SheetHeight = f.Num("height", 0.21);
            BackgroundName = f.Str("background"); ShowBackground = f.Bool("showbackground", true);
        }

        internal override void Write(Fields f)
        {
            f.Set("width", SheetWidth).Set("height", SheetHeight);
            if (BackgroundName.Length > 0) f.Set("background", BackgroundName);
            if (!ShowBackground) f.Set("showbackground", false);
        }
    }

    [Kind("linestring")]
    public partial class LineString2d
    {
        internal override void Read(Fields f)
        {
            foreach (var p in f.Str("points").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                Points.AddRange(p.Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)));
            if (Points.Count % 2 != 0) throw new FormatException("linestring: points must be x,y pairs");
        }

        internal override void Write(Fields f)
        {
            var pairs = Enumerable.Range(0, Points.Count / 2).Select(i => Points[2 * i].ToString("R", CultureInfo.InvariantCulture) + "," + Points[2 * i + 1].ToString("R", CultureInfo.InvariantCulture));
            f.Set("points", string.Join(";", pairs));
        }
    }

    [Kind("textbox")]
    public partial class TextBox
    {
        public string Text { get; set; } = "";
        internal override void Read(Fields f) { X = f.Num("x"); Y = f.Num("y"); Width = f.Num("width"); Height = f.Num("height"); Text = f.Str("text"); }
        internal override void Write(Fields f) { f.Set("x", X).Set("y", Y).Set("width", Width).Set("height", Height).Set("text", Text); }
    }

    [Kind("balloon")]
    public partial class Balloon
    {
        public string Text { get; set; } = "";

        internal override void Read(Fields f)
        {
            X = f.Num("x"); Y = f.Num("y"); CalloutTextWidth = f.Num("textwidth"); ((DimStyle)Style).Height = f.Num("height", 0.0035);
            Callout = f.Int("callout", 1); Leader = f.Bool("leader"); RotationAngle = f.Num("rotation"); Text = f.Str("text");
        }

        internal override void Write(Fields f)
        {
            f.Set("x", X).Set("y", Y).Set("textwidth", CalloutTextWidth).Set("height", ((DimStyle)Style).Height);
            f.Set("callout", Callout).Set("leader", Leader).Set("rotation", RotationAngle).Set("text", Text);
        }
    }

    [Kind("block", Level = 2)]
    public partial class BlockOccurrence
    {
    }
}
