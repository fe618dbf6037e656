// Stand-in for the outside ObjectListView library (BrightIdeasSoftware event argument classes):
// the data the list hands to its FormatRow/FormatCell, cell edit and right click handlers.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public class FormatRowEventArgs : EventArgs
    {
        public OLVListItem Item { get; internal set; }
        public object Model { get { return Item != null ? Item.RowObject : null; } }
        /// <summary>Set to true to have FormatCell raised for each cell of this row.</summary>
        public bool UseCellFormatEvents { get; set; }
    }

    public class FormatCellEventArgs : FormatRowEventArgs
    {
        public OLVColumn Column { get; internal set; }
        public OLVListSubItem SubItem { get; internal set; }
    }

    public class CellEditEventArgs : EventArgs
    {
        public CellEditEventArgs(OLVColumn column, Control control, Rectangle cellBounds, OLVListItem item)
        {
            Column = column;
            Control = control;
            CellBounds = cellBounds;
            ListViewItem = item;
            RowObject = item != null ? item.RowObject : null;
            Value = column != null ? column.GetValue(RowObject) : null;
        }

        public Control Control { get; private set; }
        public OLVColumn Column { get; private set; }
        public object RowObject { get; private set; }
        public OLVListItem ListViewItem { get; private set; }
        /// <summary>The aspect value before the edit.</summary>
        public object Value { get; private set; }
        /// <summary>The value the user entered.</summary>
        public object NewValue { get; set; }
        public Rectangle CellBounds { get; private set; }
    }

    public class CellEventArgs : EventArgs
    {
        public object Model { get; internal set; }
        public int ColumnIndex { get; internal set; }
        public OLVColumn Column { get; internal set; }
        public OLVListItem Item { get; internal set; }
        public OLVListSubItem SubItem { get; internal set; }
    }

    public class CellRightClickEventArgs : CellEventArgs
    {
        /// <summary>The menu to show at the click; the handler may set it.</summary>
        public ContextMenuStrip MenuStrip { get; set; }
    }
}
