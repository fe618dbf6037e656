// Stand-in for the outside ObjectListView library (BrightIdeasSoftware.ObjectListView): a WinForms
// ListView that shows a list of model objects through OLVColumns. It builds its rows (OLVListItem)
// from the objects, raises FormatRow/FormatCell while doing so, keeps check boxes and selection by
// model, edits cells in place, asks CellRightClick handlers for a context menu, opens hyperlink
// cells, and saves/restores its column layout.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace BrightIdeasSoftware
{
    public class ObjectListView : ListView, ISupportInitialize
    {
        public enum CellEditActivateMode
        {
            None = 0,
            SingleClick = 1,
            DoubleClick = 2,
            F2Only = 3,
            SingleClickAlways = 4
        }

        private readonly List<OLVColumn> allColumns = new List<OLVColumn>();
        private List<object> objects = new List<object>();
        private readonly Dictionary<object, OLVListItem> modelToItem = new Dictionary<object, OLVListItem>(new ReferenceComparer());
        private HashSet<ListViewItem> selectionAtRest = new HashSet<ListViewItem>();
        private bool pendingLeftClick;
        private Point mouseDownAt;
        private bool clampingWidth;
        private bool useSubItemCheckBoxes;
        private CellEditEventArgs cellEdit;
        private Font linkFont;
        private Font linkFontBase;
        private OLVColumn sortColumn;
        private SortOrder sortOrder = SortOrder.None;

        public ObjectListView()
        {
            View = View.Details;
            DoubleBuffered = true;
            ShowSortIndicators = true;
            CellEditActivation = CellEditActivateMode.None;
        }

        #region Events

        public event EventHandler<FormatRowEventArgs> FormatRow;
        public event EventHandler<FormatCellEventArgs> FormatCell;
        public event EventHandler<CellEditEventArgs> CellEditFinished;
        public event EventHandler<CellRightClickEventArgs> CellRightClick;

        protected virtual void OnFormatRow(FormatRowEventArgs args) { FormatRow?.Invoke(this, args); }
        protected virtual void OnFormatCell(FormatCellEventArgs args) { FormatCell?.Invoke(this, args); }
        protected virtual void OnCellEditFinished(CellEditEventArgs args) { CellEditFinished?.Invoke(this, args); }
        protected virtual void OnCellRightClick(CellRightClickEventArgs args) { CellRightClick?.Invoke(this, args); }

        #endregion

        #region Plain settings (looks only)

        /// <summary>
        /// These eight settings are only stored in this stub, and nothing here reads them. In
        /// ObjectListView they change how selection, alternate rows, groups, sort arrows and the
        /// cell editor look. For example, AlternateRowBackColor colours every other row there, and
        /// CellEditUseWholeCell sizes the editor to the whole cell.
        /// </summary>
        public bool UseExplorerTheme { get; set; }
        public bool UseTranslucentSelection { get; set; }
        public Color HighlightBackgroundColor { get; set; }
        public Color HighlightForegroundColor { get; set; }
        public Color AlternateRowBackColor { get; set; }
        public bool HasCollapsibleGroups { get; set; }
        public bool ShowSortIndicators { get; set; }
        public bool CellEditUseWholeCell { get; set; }
        private bool useHyperlinks;

        /// <summary>When on, cells of Hyperlink columns are shown and opened as links (the rows are rebuilt on a change).</summary>
        public bool UseHyperlinks
        {
            get { return useHyperlinks; }
            set
            {
                if (useHyperlinks == value) return;
                useHyperlinks = value;
                if (Items.Count > 0) BuildList(true);
            }
        }
        /// <summary>When on, FormatCell is raised for every cell of every row.</summary>
        public bool UseCellFormatEvents { get; set; }
        public CellEditActivateMode CellEditActivation { get; set; }

        /// <summary>When on, columns with CheckBoxes show their Boolean aspect as a check box.</summary>
        public bool UseSubItemCheckBoxes
        {
            // This stub only draws the check box. Clicking it leaves the Boolean aspect unchanged,
            // unlike ObjectListView, which toggles the value and writes it back to the model.
            get { return useSubItemCheckBoxes; }
            set { useSubItemCheckBoxes = value; UpdateOwnerDraw(); }
        }

        #endregion

        #region Columns

        /// <summary>Every column the list knows, shown or not. RebuildColumns shows them.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public List<OLVColumn> AllColumns
        {
            get { return allColumns; }
        }

        /// <summary>Puts the visible columns of AllColumns into the list and rebuilds its rows.</summary>
        public virtual void RebuildColumns()
        {
            FinishCellEdit();
            BeginUpdate();
            try
            {
                Columns.Clear();
                foreach (OLVColumn column in allColumns)
                {
                    if (!column.IsVisible) continue;
                    if (column.Width >= 0) column.Width = column.ClampWidth(column.Width);
                    Columns.Add(column);
                }
                UpdateOwnerDraw();
                BuildList(true);
            }
            finally
            {
                EndUpdate();
            }
        }

        /// <summary>The column shown at the given index (in Columns), or null.</summary>
        public OLVColumn GetColumn(int index)
        {
            return index >= 0 && index < Columns.Count ? Columns[index] as OLVColumn : null;
        }

        protected override void OnColumnWidthChanged(ColumnWidthChangedEventArgs e)
        {
            OLVColumn column = GetColumn(e.ColumnIndex);
            if (column != null && !clampingWidth && column.Width >= 0)
            {
                int clamped = column.ClampWidth(column.Width);
                if (clamped != column.Width)
                {
                    clampingWidth = true;
                    try { column.Width = clamped; } finally { clampingWidth = false; }
                }
            }
            FinishCellEdit();
            base.OnColumnWidthChanged(e);
        }

        #endregion

        #region Objects and rows

        /// <summary>The model objects the list shows.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual IEnumerable Objects
        {
            // The stub has no setter here. In ObjectListView, assigning Objects shows the new
            // collection the way SetObjects does.
            get { return objects; }
        }

        public virtual void SetObjects(IEnumerable collection)
        {
            SetObjects(collection, false);
        }

        /// <summary>Shows the objects. With preserveState the check and selection state of objects that stay is kept.</summary>
        public virtual void SetObjects(IEnumerable collection, bool preserveState)
        {
            FinishCellEdit();
            objects = collection == null ? new List<object>() : collection.Cast<object>().ToList();
            BuildList(preserveState);
        }

        public virtual void BuildList(bool preserveState)
        {
            HashSet<object> checkedModels = null;
            HashSet<object> selectedModels = null;
            if (preserveState)
            {
                checkedModels = new HashSet<object>(CheckedObjects.Cast<object>());
                selectedModels = new HashSet<object>(SelectedItems.OfType<OLVListItem>().Select(i => i.RowObject));
            }
            BeginUpdate();
            try
            {
                Items.Clear();
                modelToItem.Clear();
                List<object> shown = SortedObjects();
                var items = new ListViewItem[shown.Count];
                for (int i = 0; i < shown.Count; i++)
                {
                    OLVListItem item = MakeListViewItem(shown[i]);
                    if (checkedModels != null && shown[i] != null && checkedModels.Contains(shown[i])) item.Checked = true;
                    items[i] = item;
                }
                Items.AddRange(items);
                if (selectedModels != null && selectedModels.Count > 0)
                {
                    foreach (OLVListItem item in items)
                        if (item.RowObject != null && selectedModels.Contains(item.RowObject)) item.Selected = true;
                }
            }
            finally
            {
                EndUpdate();
            }
            selectionAtRest = new HashSet<ListViewItem>(SelectedItems.Cast<ListViewItem>());
        }

        /// <summary>Makes the row for a model object: one cell per shown column, then FormatRow/FormatCell.</summary>
        protected virtual OLVListItem MakeListViewItem(object model)
        {
            var item = new OLVListItem(model);
            if (model != null) modelToItem[model] = item;
            int columnCount = Columns.Count;
            if (columnCount == 0)
            {
                item.Text = model == null ? string.Empty : Convert.ToString(model);
                return item;
            }
            bool hasLinks = false;
            for (int i = 0; i < columnCount; i++)
            {
                OLVColumn column = Columns[i] as OLVColumn;
                object value = null;
                object image = null;
                string text = string.Empty;
                if (column != null)
                {
                    value = column.GetValue(model);
                    text = column.ValueToString(value);
                    image = column.GetImage(model);
                }
                var sub = new OLVListSubItem(value, text, image);
                if (column != null && UseHyperlinks && column.Hyperlink && text.Length > 0)
                {
                    sub.Url = text;
                    hasLinks = true;
                }
                if (i == 0)
                {
                    item.SubItems[0] = sub;
                    item.Text = text;
                    if (image is int) item.ImageIndex = (int)image;
                    else if (image is string) item.ImageKey = (string)image;
                }
                else
                {
                    item.SubItems.Add(sub);
                }
            }

            var rowArgs = new FormatRowEventArgs { Item = item, UseCellFormatEvents = UseCellFormatEvents };
            OnFormatRow(rowArgs);

            if (rowArgs.UseCellFormatEvents || hasLinks)
            {
                // Cells get their own style: start each from the row's colours and font.
                item.UseItemStyleForSubItems = false;
                for (int i = 0; i < item.SubItems.Count; i++)
                {
                    ListViewItem.ListViewSubItem sub = item.SubItems[i];
                    sub.BackColor = item.BackColor;
                    sub.ForeColor = item.ForeColor;
                    sub.Font = item.Font;
                    var olvSub = sub as OLVListSubItem;
                    if (olvSub != null && olvSub.Url != null)
                    {
                        sub.ForeColor = Color.Blue;
                        sub.Font = LinkFont(item.Font);
                    }
                }
                if (rowArgs.UseCellFormatEvents)
                {
                    for (int i = 0; i < columnCount; i++)
                    {
                        OnFormatCell(new FormatCellEventArgs
                        {
                            Item = item,
                            Column = Columns[i] as OLVColumn,
                            SubItem = item.GetSubItem(i)
                        });
                    }
                }
            }
            return item;
        }

        private Font LinkFont(Font baseFont)
        {
            if (linkFont == null || !Equals(linkFontBase, baseFont))
            {
                linkFontBase = baseFont;
                linkFont = new Font(baseFont, baseFont.Style | FontStyle.Underline);
            }
            return linkFont;
        }

        /// <summary>Reads the object's aspects again into its row.</summary>
        public virtual void RefreshObject(object modelObject)
        {
            OLVListItem item = ModelToItem(modelObject);
            if (item != null) RefreshItem(item);
        }

        /// <summary>Rebuilds the cells of the row in place (the OLVListItem stays the same object).</summary>
        public virtual void RefreshItem(OLVListItem item)
        {
            if (item == null) return;
            OLVListItem fresh = MakeListViewItem(item.RowObject);
            if (item.RowObject != null) modelToItem[item.RowObject] = item;
            item.UseItemStyleForSubItems = fresh.UseItemStyleForSubItems;
            item.BackColor = fresh.BackColor;
            item.ForeColor = fresh.ForeColor;
            if (!string.IsNullOrEmpty(fresh.ImageKey)) item.ImageKey = fresh.ImageKey;
            else item.ImageIndex = fresh.ImageIndex;
            int count = Math.Min(item.SubItems.Count, fresh.SubItems.Count);
            for (int i = 0; i < count; i++)
            {
                ListViewItem.ListViewSubItem dst = item.SubItems[i];
                ListViewItem.ListViewSubItem src = fresh.SubItems[i];
                dst.Text = src.Text;
                if (!fresh.UseItemStyleForSubItems)
                {
                    dst.BackColor = src.BackColor;
                    dst.ForeColor = src.ForeColor;
                    dst.Font = src.Font;
                }
                var dstOlv = dst as OLVListSubItem;
                var srcOlv = src as OLVListSubItem;
                if (dstOlv != null && srcOlv != null)
                {
                    dstOlv.ModelValue = srcOlv.ModelValue;
                    dstOlv.ImageSelector = srcOlv.ImageSelector;
                    dstOlv.Url = srcOlv.Url;
                }
            }
            for (int i = count; i < fresh.SubItems.Count; i++)
                item.SubItems.Add(fresh.SubItems[i].Text);
            item.Text = fresh.Text;
            Invalidate(item.Bounds);
        }

        public OLVListItem GetItem(int index)
        {
            return index >= 0 && index < Items.Count ? Items[index] as OLVListItem : null;
        }

        /// <summary>The row that shows the model object, or null.</summary>
        public OLVListItem ModelToItem(object modelObject)
        {
            if (modelObject == null) return null;
            OLVListItem item;
            if (modelToItem.TryGetValue(modelObject, out item) && item.ListView == this) return item;
            foreach (ListViewItem lvi in Items)
            {
                var olvi = lvi as OLVListItem;
                if (olvi != null && Equals(olvi.RowObject, modelObject)) return olvi;
            }
            return null;
        }

        #endregion

        #region Sorting

        /// <summary>Shows the rows ordered by the column's aspect values (the objects keep their order).</summary>
        public virtual void Sort(OLVColumn column, SortOrder order)
        {
            // No BeforeSorting or AfterSorting events are raised, and no sort arrow is drawn in
            // the header. ObjectListView raises both events, so a handler can cancel or take over
            // the sort, and it marks the sorted column when ShowSortIndicators is on.
            FinishCellEdit();
            sortColumn = column;
            sortOrder = column == null ? SortOrder.None : order;
            BuildList(true);
        }

        protected override void OnColumnClick(ColumnClickEventArgs e)
        {
            base.OnColumnClick(e);
            OLVColumn column = GetColumn(e.Column);
            if (column == null || !column.Sortable) return;
            Sort(column, column == sortColumn && sortOrder == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending);
        }

        private List<object> SortedObjects()
        {
            OLVColumn column = sortColumn;
            if (column == null || sortOrder == SortOrder.None || column.ListView != this) return objects;
            var keyed = objects.Select((model, index) => new { model, index, value = column.GetValue(model) }).ToList();
            int sign = sortOrder == SortOrder.Descending ? -1 : 1;
            keyed.Sort((a, b) =>
            {
                int c = CompareValues(a.value, b.value) * sign;
                return c != 0 ? c : a.index.CompareTo(b.index);
            });
            return keyed.Select(k => k.model).ToList();
        }

        private static int CompareValues(object x, object y)
        {
            bool xNull = x == null || x == DBNull.Value, yNull = y == null || y == DBNull.Value;
            if (xNull || yNull) return xNull == yNull ? 0 : (xNull ? -1 : 1);
            var comparable = x as IComparable;
            if (comparable != null && x.GetType() == y.GetType()) return comparable.CompareTo(y);
            return string.Compare(Convert.ToString(x), Convert.ToString(y), StringComparison.CurrentCulture);
        }

        #endregion

        #region Check boxes

        /// <summary>The models of the checked rows.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual IList CheckedObjects
        {
            // This stub only reads CheckedObjects. ObjectListView also lets it be set, which
            // checks exactly the given models and unchecks the rest.
            get
            {
                var list = new ArrayList();
                foreach (ListViewItem lvi in Items)
                {
                    var olvi = lvi as OLVListItem;
                    if (olvi != null && olvi.Checked) list.Add(olvi.RowObject);
                }
                return list;
            }
        }

        public virtual void CheckObject(object modelObject) { SetChecked(modelObject, true); }
        public virtual void UncheckObject(object modelObject) { SetChecked(modelObject, false); }

        public virtual void ToggleCheckObject(object modelObject)
        {
            OLVListItem item = ModelToItem(modelObject);
            if (item != null) item.Checked = !item.Checked;
        }

        public virtual void CheckAll() { SetAllChecked(true); }
        public virtual void UncheckAll() { SetAllChecked(false); }

        private void SetChecked(object modelObject, bool value)
        {
            OLVListItem item = ModelToItem(modelObject);
            if (item != null && item.Checked != value) item.Checked = value;
        }

        private void SetAllChecked(bool value)
        {
            BeginUpdate();
            try
            {
                foreach (ListViewItem lvi in Items)
                    if (lvi.Checked != value) lvi.Checked = value;
            }
            finally
            {
                EndUpdate();
            }
        }

        #endregion

        #region Selection

        /// <summary>The row selected when exactly one is; null otherwise.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual OLVListItem SelectedItem
        {
            get { return SelectedIndices.Count == 1 ? GetItem(SelectedIndices[0]) : null; }
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            // Remember the selection the user had before a click: SingleClick editing edits only
            // a row that was already selected.
            if (Control.MouseButtons == MouseButtons.None)
                selectionAtRest = new HashSet<ListViewItem>(SelectedItems.Cast<ListViewItem>());
            base.OnSelectedIndexChanged(e);
        }

        #endregion

        #region Hit testing

        /// <summary>Finds the row and shown column under a client point (row null off the rows, column -1 off the columns).</summary>
        protected void HitCell(Point client, out OLVListItem item, out int columnIndex, out Rectangle cellBounds)
        {
            item = null;
            columnIndex = -1;
            cellBounds = Rectangle.Empty;
            ListViewItem hit = null;
            try { hit = HitTest(client).Item; } catch (Exception) { }
            if (hit == null) hit = GetItemAt(client.X, client.Y);
            item = hit as OLVListItem;
            if (View != View.Details || Columns.Count == 0) return;

            Rectangle row;
            if (hit != null) row = hit.Bounds;
            else if (Items.Count > 0) row = new Rectangle(Items[0].Bounds.X, client.Y, 0, 0);
            else row = new Rectangle(0, client.Y, 0, 0);
            int left = row.X;
            foreach (ColumnHeader header in Columns.Cast<ColumnHeader>().OrderBy(c => c.DisplayIndex))
            {
                if (client.X >= left && client.X < left + header.Width)
                {
                    columnIndex = header.Index;
                    cellBounds = new Rectangle(left, row.Y, header.Width, row.Height);
                    return;
                }
                left += header.Width;
            }
        }

        protected Rectangle CellBounds(OLVListItem item, int columnIndex)
        {
            Rectangle row = item.Bounds;
            int left = row.X;
            foreach (ColumnHeader header in Columns.Cast<ColumnHeader>().OrderBy(c => c.DisplayIndex))
            {
                if (header.Index == columnIndex) return new Rectangle(left, row.Y, header.Width, row.Height);
                left += header.Width;
            }
            return row;
        }

        private T MakeCellArgs<T>(Point client) where T : CellEventArgs, new()
        {
            OLVListItem item;
            int columnIndex;
            Rectangle bounds;
            HitCell(client, out item, out columnIndex, out bounds);
            return new T
            {
                Item = item,
                Model = item != null ? item.RowObject : null,
                ColumnIndex = columnIndex,
                Column = GetColumn(columnIndex),
                SubItem = item != null ? item.GetSubItem(columnIndex) : null
            };
        }

        #endregion

        #region Mouse: clicks, hyperlinks, cell edit start, context menu

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                pendingLeftClick = true;
                mouseDownAt = e.Location;
            }
            base.OnMouseDown(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (e.Button == MouseButtons.Left) HandleLeftClick(e.Location);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (e.Button == MouseButtons.Left) HandleLeftClick(e.Location);
        }

        private void HandleLeftClick(Point client)
        {
            // MouseUp and MouseClick may both come for one click: act on the first only.
            if (!pendingLeftClick) return;
            pendingLeftClick = false;
            HashSet<ListViewItem> before = selectionAtRest;
            selectionAtRest = new HashSet<ListViewItem>(SelectedItems.Cast<ListViewItem>());
            if (Math.Abs(client.X - mouseDownAt.X) > SystemInformation.DragSize.Width ||
                Math.Abs(client.Y - mouseDownAt.Y) > SystemInformation.DragSize.Height) return;

            var args = MakeCellArgs<CellEventArgs>(client);
            if (args.Item == null || args.Column == null) return;

            if (args.SubItem != null && args.SubItem.Url != null && UseHyperlinks && args.Column.Hyperlink)
            {
                // The link opens straight away here. ObjectListView first raises HyperlinkClicked,
                // so a handler can take over or stop the opening, and it marks visited links with
                // their own colour.
                OpenUrl(args.SubItem.Url);
                return;
            }

            if (CellEditActivation == CellEditActivateMode.SingleClickAlways ||
                (CellEditActivation == CellEditActivateMode.SingleClick && before.Contains(args.Item)))
                StartCellEditLater(args.Item, args.ColumnIndex);
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            if (e.Button != MouseButtons.Left || CellEditActivation != CellEditActivateMode.DoubleClick) return;
            OLVListItem item;
            int columnIndex;
            Rectangle bounds;
            HitCell(e.Location, out item, out columnIndex, out bounds);
            if (item != null && columnIndex >= 0) StartCellEditLater(item, columnIndex);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || e.KeyCode != Keys.F2 || CellEditActivation == CellEditActivateMode.None) return;
            OLVListItem item = FocusedItem as OLVListItem ?? SelectedItem;
            if (item == null) return;
            for (int i = 0; i < Columns.Count; i++)
            {
                if (CanEditCell(item, i))
                {
                    StartCellEdit(item, i);
                    e.Handled = true;
                    return;
                }
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (!UseHyperlinks) return;
            OLVListItem item;
            int columnIndex;
            Rectangle bounds;
            HitCell(e.Location, out item, out columnIndex, out bounds);
            OLVListSubItem sub = item != null ? item.GetSubItem(columnIndex) : null;
            OLVColumn column = GetColumn(columnIndex);
            bool onLink = sub != null && sub.Url != null && column != null && column.Hyperlink;
            Cursor wanted = onLink ? Cursors.Hand : Cursors.Default;
            if (Cursor != wanted) Cursor = wanted;
        }

        private static void OpenUrl(string url)
        {
            try
            {
                Process.Start(url);
            }
            catch (Exception ex)
            {
                Trace.WriteLine("ObjectListView: cannot open " + url + ": " + ex.Message);
            }
        }

        private const int WM_CONTEXTMENU = 0x007B;

        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_CONTEXTMENU && HandleContextMenu(m.LParam)) return;
            base.WndProc(ref m);
        }

        /// <summary>Raises CellRightClick for the cell under the menu point and shows the menu a handler chose.</summary>
        protected virtual bool HandleContextMenu(IntPtr lParam)
        {
            if (DesignMode) return false;
            long lp = lParam.ToInt64();
            if (lp == -1 || lp == 0xFFFFFFFF) return false; // from the keyboard
            var screen = new Point((short)(lp & 0xFFFF), (short)((lp >> 16) & 0xFFFF));
            Point client = PointToClient(screen);
            return ShowCellMenu(client);
        }

        /// <summary>Raises CellRightClick for the client point; true when a handler dealt with it or a menu was shown.</summary>
        public virtual bool ShowCellMenu(Point client)
        {
            // A point above the first row is on the column headers: not a cell.
            ListViewItem top = Items.Count > 0 ? TopItem : null;
            if (View == View.Details && HeaderStyle != ColumnHeaderStyle.None && top != null && client.Y < top.Bounds.Top)
                return false;
            FinishCellEdit();
            var args = MakeCellArgs<CellRightClickEventArgs>(client);
            if (args.Item != null && !args.Item.Selected)
            {
                SelectedIndices.Clear();
                args.Item.Selected = true;
                args.Item.Focused = true;
            }
            OnCellRightClick(args);
            if (args.MenuStrip != null)
            {
                args.MenuStrip.Show(this, client);
                return true;
            }
            return false;
        }

        #endregion

        #region Cell editing

        public bool IsCellEditing { get { return cellEdit != null; } }

        /// <summary>True when the shown column may be edited for this row and its aspect can be written.</summary>
        public virtual bool CanEditCell(OLVListItem item, int columnIndex)
        {
            OLVColumn column = GetColumn(columnIndex);
            return item != null && column != null && column.IsEditable && CellEditActivation != CellEditActivateMode.None
                   && column.CanPutValue(item.RowObject);
        }

        private void StartCellEditLater(OLVListItem item, int columnIndex)
        {
            if (!CanEditCell(item, columnIndex)) return;
            // Let the click finish first, so the list does not take the focus back from the editor.
            if (IsHandleCreated) BeginInvoke((MethodInvoker)(() => StartCellEdit(item, columnIndex)));
            else StartCellEdit(item, columnIndex);
        }

        /// <summary>Opens a text box over the cell to edit its aspect.</summary>
        public virtual void StartCellEdit(OLVListItem item, int columnIndex)
        {
            // No CellEditStarting event is raised before the editor opens. In ObjectListView, a
            // handler of that event can cancel the edit or put in its own control.
            if (!CanEditCell(item, columnIndex) || item.ListView != this) return;
            FinishCellEdit();
            OLVColumn column = GetColumn(columnIndex);
            Rectangle bounds = CellBounds(item, columnIndex);
            // The editor is always a text box here. ObjectListView picks the editor by the
            // aspect's type, for example a check box for a Boolean or an up-down box for an
            // integer.
            var editor = new TextBox { BorderStyle = BorderStyle.FixedSingle };
            var args = new CellEditEventArgs(column, editor, bounds, item);
            editor.Text = args.Value == null || args.Value == DBNull.Value ? string.Empty : Convert.ToString(args.Value);
            cellEdit = args;
            Control control = args.Control;
            control.Bounds = args.CellBounds;
            control.KeyDown += EditorKeyDown;
            control.Leave += EditorLeave;
            control.LostFocus += EditorLeave;
            Controls.Add(control);
            control.BringToFront();
            control.Focus();
            var textBox = control as TextBoxBase;
            if (textBox != null) textBox.SelectAll();
        }

        private void EditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                e.Handled = e.SuppressKeyPress = true;
                FinishCellEdit();
            }
            else if (e.KeyCode == Keys.Escape)
            {
                e.Handled = e.SuppressKeyPress = true;
                CancelCellEdit();
            }
        }

        private void EditorLeave(object sender, EventArgs e)
        {
            FinishCellEdit();
        }

        /// <summary>Ends the edit: the new value is written to the aspect, then CellEditFinished.</summary>
        public virtual void FinishCellEdit()
        {
            CellEditEventArgs args = cellEdit;
            if (args == null) return;
            cellEdit = null;
            // The text box's text goes to PutValue as a string, whatever the aspect's type. No
            // CellEditFinishing event comes first. In ObjectListView, a handler of that event can
            // cancel the write or change the value before it is stored.
            args.NewValue = args.Control.Text;
            try
            {
                args.Column.PutValue(args.RowObject, args.NewValue);
            }
            catch (Exception ex)
            {
                // A value the aspect cannot take leaves the model as it was.
                Trace.WriteLine("ObjectListView: cannot set " + args.Column.AspectName + ": " + ex.Message);
                args.NewValue = args.Value;
            }
            if (args.ListViewItem.ListView == this) RefreshItem(args.ListViewItem);
            CleanupEditor(args);
            OnCellEditFinished(args);
        }

        /// <summary>Drops the edit: the model keeps its value; CellEditFinished comes with NewValue equal to Value.</summary>
        public virtual void CancelCellEdit()
        {
            CellEditEventArgs args = cellEdit;
            if (args == null) return;
            cellEdit = null;
            args.NewValue = args.Value;
            CleanupEditor(args);
            OnCellEditFinished(args);
        }

        private void CleanupEditor(CellEditEventArgs args)
        {
            Control control = args.Control;
            if (control == null) return;
            control.KeyDown -= EditorKeyDown;
            control.Leave -= EditorLeave;
            control.LostFocus -= EditorLeave;
            bool hadFocus = control.ContainsFocus;
            Controls.Remove(control);
            control.Dispose();
            if (hadFocus) Focus();
        }

        protected override void OnResize(EventArgs e)
        {
            FinishCellEdit();
            base.OnResize(e);
        }

        #endregion

        #region Drawing of sub-item images and check boxes

        private void UpdateOwnerDraw()
        {
            bool need = false;
            for (int i = 1; i < Columns.Count; i++)
            {
                OLVColumn column = Columns[i] as OLVColumn;
                if (column != null && (column.ImageGetter != null || (column.CheckBoxes && useSubItemCheckBoxes))) need = true;
            }
            if (OwnerDraw != need) OwnerDraw = need;
            Invalidate();
        }

        protected override void OnDrawColumnHeader(DrawListViewColumnHeaderEventArgs e)
        {
            e.DrawDefault = true;
            base.OnDrawColumnHeader(e);
        }

        protected override void OnDrawItem(DrawListViewItemEventArgs e)
        {
            // In Details view the cells are drawn one by one in OnDrawSubItem.
            if (View != View.Details) e.DrawDefault = true;
            base.OnDrawItem(e);
        }

        protected override void OnDrawSubItem(DrawListViewSubItemEventArgs e)
        {
            OLVColumn column = e.Header as OLVColumn;
            OLVListSubItem sub = e.SubItem as OLVListSubItem;
            bool checkBox = column != null && column.CheckBoxes && useSubItemCheckBoxes;
            Image image = sub != null ? ResolveImage(sub.ImageSelector) : null;
            if (e.ColumnIndex == 0 || column == null || sub == null || (!checkBox && image == null))
            {
                e.DrawDefault = true;
                base.OnDrawSubItem(e);
                return;
            }

            bool selected = e.Item.Selected && FullRowSelect && (Focused || !HideSelection);
            Color back = selected ? (Focused ? SystemColors.Highlight : SystemColors.Control)
                                  : (e.Item.UseItemStyleForSubItems ? e.Item.BackColor : e.SubItem.BackColor);
            Color fore = selected ? (Focused ? SystemColors.HighlightText : SystemColors.ControlText)
                                  : (e.Item.UseItemStyleForSubItems ? e.Item.ForeColor : e.SubItem.ForeColor);
            Font font = e.Item.UseItemStyleForSubItems ? e.Item.Font : e.SubItem.Font;
            using (var brush = new SolidBrush(back)) e.Graphics.FillRectangle(brush, e.Bounds);

            int x = e.Bounds.X + 3;
            if (checkBox)
            {
                bool isChecked = sub.ModelValue is bool && (bool)sub.ModelValue;
                Size glyph = CheckBoxRenderer.GetGlyphSize(e.Graphics, CheckBoxState.UncheckedNormal);
                CheckBoxRenderer.DrawCheckBox(e.Graphics, new Point(x, e.Bounds.Y + (e.Bounds.Height - glyph.Height) / 2),
                    isChecked ? CheckBoxState.CheckedNormal : CheckBoxState.UncheckedNormal);
                x += glyph.Width + 3;
            }
            if (image != null)
            {
                e.Graphics.DrawImage(image, x, e.Bounds.Y + (e.Bounds.Height - image.Height) / 2, image.Width, image.Height);
                x += image.Width + 3;
            }
            if (!checkBox && !string.IsNullOrEmpty(sub.Text))
            {
                var textBounds = new Rectangle(x, e.Bounds.Y, Math.Max(0, e.Bounds.Right - x), e.Bounds.Height);
                TextFormatFlags flags = TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix | TextFormatFlags.SingleLine;
                if (column.TextAlign == HorizontalAlignment.Right) flags |= TextFormatFlags.Right;
                else if (column.TextAlign == HorizontalAlignment.Center) flags |= TextFormatFlags.HorizontalCenter;
                TextRenderer.DrawText(e.Graphics, sub.Text, font, textBounds, fore, flags);
            }
            base.OnDrawSubItem(e);
        }

        private Image ResolveImage(object selector)
        {
            if (selector == null) return null;
            var image = selector as Image;
            if (image != null) return image;
            ImageList list = SmallImageList;
            if (list == null) return null;
            if (selector is int)
            {
                int index = (int)selector;
                return index >= 0 && index < list.Images.Count ? list.Images[index] : null;
            }
            var key = selector as string;
            if (!string.IsNullOrEmpty(key) && list.Images.ContainsKey(key)) return list.Images[key];
            return null;
        }

        #endregion

        #region State

        private const int StateMagic = 0x4F4C5653; // "OLVS"

        /// <summary>The column layout (widths, order, visibility of AllColumns) as bytes.</summary>
        public virtual byte[] SaveState()
        {
            // This stub writes only the width, display order and visibility of each column, in a
            // layout of its own. ObjectListView also saves the sort column, the sort order and the
            // view, so state bytes from one are not read by the other.
            using (var stream = new MemoryStream())
            using (var writer = new BinaryWriter(stream))
            {
                writer.Write(StateMagic);
                writer.Write(1);
                writer.Write(allColumns.Count);
                foreach (OLVColumn column in allColumns)
                {
                    bool shown = column.ListView == this;
                    writer.Write(column.Width);
                    writer.Write(shown ? column.DisplayIndex : -1);
                    writer.Write(column.IsVisible);
                }
                writer.Flush();
                return stream.ToArray();
            }
        }

        /// <summary>Applies a layout made by SaveState; false (nothing changed) when it does not fit the columns.</summary>
        public virtual bool RestoreState(byte[] state)
        {
            if (state == null) return false;
            int[] widths, order;
            bool[] visible;
            try
            {
                using (var reader = new BinaryReader(new MemoryStream(state)))
                {
                    if (reader.ReadInt32() != StateMagic || reader.ReadInt32() != 1) return false;
                    int count = reader.ReadInt32();
                    if (count != allColumns.Count) return false;
                    widths = new int[count];
                    order = new int[count];
                    visible = new bool[count];
                    for (int i = 0; i < count; i++)
                    {
                        widths[i] = reader.ReadInt32();
                        order[i] = reader.ReadInt32();
                        visible[i] = reader.ReadBoolean();
                    }
                }
            }
            catch (Exception)
            {
                return false;
            }

            bool visibilityChanged = false;
            for (int i = 0; i < allColumns.Count; i++)
            {
                if (allColumns[i].IsVisible != visible[i]) visibilityChanged = true;
                allColumns[i].IsVisible = visible[i];
                allColumns[i].Width = allColumns[i].ClampWidth(widths[i]);
            }
            if (visibilityChanged) RebuildColumns();
            foreach (int i in Enumerable.Range(0, allColumns.Count).Where(i => order[i] >= 0).OrderBy(i => order[i]))
            {
                OLVColumn column = allColumns[i];
                if (column.ListView == this && order[i] < Columns.Count) column.DisplayIndex = order[i];
            }
            return true;
        }

        #endregion

        #region ISupportInitialize

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
            if (allColumns.Count == 0) allColumns.AddRange(Columns.OfType<OLVColumn>());
        }

        #endregion

        private sealed class ReferenceComparer : IEqualityComparer<object>
        {
            bool IEqualityComparer<object>.Equals(object x, object y) { return ReferenceEquals(x, y); }
            int IEqualityComparer<object>.GetHashCode(object obj) { return RuntimeHelpers.GetHashCode(obj); }
        }
    }
}
