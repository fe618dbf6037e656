// Stand-in for the outside ObjectListView library (BrightIdeasSoftware event argument classes):
// the data the list hands to its FormatRow/FormatCell, cell edit, right click and hyperlink
// handlers.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public class FormatRowEventArgs : EventArgs
    {
        public ObjectListView ListView { get; internal set; }
        public OLVListItem Item { get; internal set; }
        public object Model { get { return Item != null ? Item.RowObject : null; } }
        public int RowIndex { get; internal set; }
        public int DisplayIndex { get { return RowIndex; } }
        /// <summary>Set to true to have FormatCell raised for each cell of this row.</summary>
        public bool UseCellFormatEvents { get; set; }
    }

    public class FormatCellEventArgs : FormatRowEventArgs
    {
        public int ColumnIndex { get; internal set; }
        public OLVColumn Column { get; internal set; }
        public OLVListSubItem SubItem { get; internal set; }
        public object CellValue { get { return SubItem != null ? SubItem.ModelValue : null; } }
    }

    public class CellEditEventArgs : EventArgs
    {
        public CellEditEventArgs(OLVColumn column, Control control, Rectangle cellBounds, OLVListItem item, int subItemIndex)
        {
            Column = column;
            Control = control;
            CellBounds = cellBounds;
            ListViewItem = item;
            SubItemIndex = subItemIndex;
            RowObject = item != null ? item.RowObject : null;
            Value = column != null ? column.GetValue(RowObject) : null;
            AutoDispose = true;
        }

        public bool Cancel { get; set; }
        public Control Control { get; set; }
        public OLVColumn Column { get; private set; }
        public object RowObject { get; private set; }
        public OLVListItem ListViewItem { get; private set; }
        public OLVListSubItem SubItem { get { return ListViewItem != null ? ListViewItem.GetSubItem(SubItemIndex) : null; } }
        public int SubItemIndex { get; private set; }
        /// <summary>The aspect value before the edit.</summary>
        public object Value { get; private set; }
        /// <summary>The value the user entered.</summary>
        public object NewValue { get; set; }
        public Rectangle CellBounds { get; private set; }
        public ObjectListView ListView { get; internal set; }
        public bool AutoDispose { get; set; }
    }

    public class CellEventArgs : EventArgs
    {
        public ObjectListView ListView { get; internal set; }
        public object Model { get; internal set; }
        public int RowIndex { get; internal set; }
        public int ColumnIndex { get; internal set; }
        public OLVColumn Column { get; internal set; }
        public OLVListItem Item { get; internal set; }
        public OLVListSubItem SubItem { get; internal set; }
        public Point Location { get; internal set; }
        public Keys ModifierKeys { get; internal set; }
        public bool Handled { get; set; }
    }

    public class CellRightClickEventArgs : CellEventArgs
    {
        /// <summary>The menu to show at the click; the handler may set it.</summary>
        public ContextMenuStrip MenuStrip { get; set; }
    }

    public class HyperlinkClickedEventArgs : CellEventArgs
    {
        public string Url { get; set; }
    }
}
