// Stands in for Infragistics.Win.UltraWinGrid.UltraGridBase: the bound, banded grid, shown here through a WinForms DataGridView in virtual mode.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>
    /// Binds a DataTable/DataView, DataSet, BindingSource, UltraDataSource or list, builds a band per
    /// list level (child relations and child bands become child bands) and shows the rows: the
    /// first band's columns in the DataGridView's columns, each expanded row's child rows below it
    /// under a caption row of the child band. Binding waits until the control is created or its
    /// rows are asked for, and InitializeLayout is raised then.
    /// </summary>
    public class UltraGridBase : DataGridView, ISupportInitialize
    {
        private object dataSource;
        private string dataMember = "";
        private bool initializing, bindPending, refreshQueued, displayDirty = true, applying;
        internal bool Bound;
        internal readonly RowsCollection RootRows;
        internal readonly Selected SelectedField;
        internal UltraGridRow ActiveRowField;
        internal int UpdateCount;

        /// <summary>One shown line: a row, or the caption line of a child band.</summary>
        internal sealed class Entry
        {
            public UltraGridRow Row;
            public UltraGridBand HeaderBand;
        }

        internal readonly List<Entry> Entries = new List<Entry>();
        private readonly Dictionary<UltraGridRow, int> entryIndex = new Dictionary<UltraGridRow, int>();
        internal readonly Dictionary<UltraGridBand, List<UltraGridColumn>> BandColumns = new Dictionary<UltraGridBand, List<UltraGridColumn>>();

        private enum Kind { Text, Check, Button, Combo }

        public UltraGridBase()
        {
            DisplayLayout = new UltraGridLayout(this);
            RootRows = new RowsCollection(this, null, null);
            SelectedField = new Selected(this);
            VirtualMode = true;
            AutoGenerateColumns = false;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AllowUserToResizeRows = false;
            RowHeadersWidth = 24;
            DoubleBuffered = true;
        }

        public UltraGridLayout DisplayLayout { get; }

        public event InitializeLayoutEventHandler InitializeLayout;

        public new object DataSource
        {
            get { return dataSource; }
            set { dataSource = value; RequestBind(); }
        }

        public new string DataMember
        {
            get { return dataMember; }
            set { dataMember = value ?? ""; RequestBind(); }
        }

        /// <summary>The top-level rows.</summary>
        public new RowsCollection Rows { get { EnsureBound(); return RootRows; } }

        private void RequestBind()
        {
            bindPending = true;
            if (!initializing && IsHandleCreated) Bind();
        }

        internal void EnsureBound()
        {
            if (bindPending && !initializing) Bind();
        }

        void ISupportInitialize.BeginInit() { initializing = true; }

        void ISupportInitialize.EndInit()
        {
            initializing = false;
            if (bindPending && IsHandleCreated) Bind();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            EnsureBound();
            RefreshDisplay();
        }

        #region Binding

        internal void Bind()
        {
            bindPending = false;
            IList list = ResolveList(dataSource, dataMember);
            ActiveRowField = null;
            SelectedField.Rows.List.Clear();
            if (list != null) BuildBands(list);
            RootRows.Attach(DisplayLayout.Bands.Count > 0 ? DisplayLayout.Bands[0] : null, list);
            Bound = true;
            if (dataSource != null) InitializeLayout?.Invoke(this, new InitializeLayoutEventArgs(DisplayLayout));
            LayoutChanged();
        }

        private static IList ResolveList(object source, string member)
        {
            if (source == null) return null;
            var set = source as DataSet;
            if (set != null && string.IsNullOrEmpty(member)) return set.Tables.Count > 0 ? set.Tables[0].DefaultView : null;
            if (!(source is Infragistics.Win.UltraWinDataSource.UltraDataSource) && !string.IsNullOrEmpty(member))
                return ListBindingHelper.GetList(source, member) as IList;
            return ListBindingHelper.GetList(source) as IList;
        }

        /// <summary>Makes the bands from the list's item properties, keeping the bands (and their column settings) already laid out under the same key.</summary>
        private void BuildBands(IList list)
        {
            var old = DisplayLayout.Bands.List.ToList();
            DisplayLayout.Bands.List.Clear();
            var typed = list as ITypedList;
            string rootKey = typed != null ? typed.GetListName(null) : null;
            var root = old.Count > 0 ? old[0] : new UltraGridBand("Band 0", -1);
            if (!string.IsNullOrEmpty(rootKey)) root.Key = rootKey;
            AddBand(root, null, list, new PropertyDescriptor[0], old, 0);
        }

        private void AddBand(UltraGridBand band, UltraGridBand parent, IList list, PropertyDescriptor[] accessors, List<UltraGridBand> old, int depth)
        {
            band.Layout = DisplayLayout;
            band.ParentBand = parent;
            band.ParentIndex = parent == null ? -1 : DisplayLayout.Bands.List.IndexOf(parent);
            band.ChildBandList.Clear();
            DisplayLayout.Bands.List.Add(band);
            foreach (var col in band.Columns) col.PropertyDescriptor = null;
            foreach (PropertyDescriptor pd in ListBindingHelper.GetListItemProperties(list, accessors))
            {
                if (IsChildList(pd))
                {
                    // Child lists nested eight or more levels deep are skipped here, at a fixed
                    // depth. The Infragistics grid instead limits band depth through the layout's
                    // MaxBandDepth setting.
                    if (depth >= 8) continue;
                    var child = old.Find(b => b != band && string.Equals(b.Key, pd.Name, StringComparison.OrdinalIgnoreCase))
                                ?? new UltraGridBand(pd.Name, DisplayLayout.Bands.List.IndexOf(band));
                    child.Key = pd.Name;
                    child.ChildProperty = pd;
                    band.ChildBandList.Add(child);
                    AddBand(child, band, list, accessors.Concat(new[] { pd }).ToArray(), old, depth + 1);
                }
                else
                {
                    var col = band.Columns.Find(pd.Name);
                    if (col == null)
                    {
                        col = new UltraGridColumn(pd.Name);
                        col.Header.VisiblePosition = band.Columns.Count == 0 ? 0 : band.Columns.List.Max(c => c.Header.VisiblePosition) + 1;
                        band.Columns.Add(col);
                    }
                    col.PropertyDescriptor = pd;
                }
            }
        }

        private static bool IsChildList(PropertyDescriptor pd)
        {
            var t = pd.PropertyType;
            return (typeof(IList).IsAssignableFrom(t) && !t.IsArray) || typeof(IListSource).IsAssignableFrom(t);
        }

        /// <summary>The bound list got or lost a column: the bands take it over at once.</summary>
        internal void SchemaChanged()
        {
            if (!Bound || RootRows.List == null) return;
            BuildBands(RootRows.List);
            RootRows.Band = DisplayLayout.Bands[0];
            LayoutChanged();
        }

        #endregion

        #region Model callbacks

        internal void LayoutChanged()
        {
            displayDirty = true;
            QueueRefresh();
        }

        internal void RowsChanged()
        {
            displayDirty = true;
            QueueRefresh();
        }

        private void QueueRefresh()
        {
            if (refreshQueued || !IsHandleCreated || UpdateCount > 0) return;
            refreshQueued = true;
            BeginInvoke((Action)RefreshDisplay);
        }

        internal void RowDataChanged(UltraGridRow row)
        {
            Invalidate();
            OnInitializeRow(row, true);
        }

        internal void OnInitializeRow(UltraGridRow row, bool reInitialize)
        {
            if (row.InInitializeRow) return;
            row.InInitializeRow = true;
            try { RaiseInitializeRow(new InitializeRowEventArgs(row, reInitialize)); }
            finally { row.InInitializeRow = false; }
        }

        internal void RowRemoved(UltraGridRow row)
        {
            SelectedField.Rows.List.Remove(row);
            if (ActiveRowField == row) ActiveRowField = null;
        }

        internal void ColumnWidthChanged(UltraGridColumn col)
        {
            var c = DgvColumn(col);
            if (c == null) return;
            applying = true;
            try { c.Width = Math.Max(c.MinimumWidth, col.Width); }
            finally { applying = false; }
        }

        internal void ColumnCaptionChanged(UltraGridColumn col)
        {
            var c = DgvColumn(col);
            if (c != null) c.HeaderText = col.Header.Caption;
            else Invalidate();
        }

        private DataGridViewColumn DgvColumn(UltraGridColumn col)
        {
            foreach (DataGridViewColumn c in Columns)
                if (c.Tag == col) return c;
            return null;
        }

        internal virtual void RaiseInitializeRow(InitializeRowEventArgs e) { }
        internal virtual void RaiseCellChange(UltraGridCell cell) { }
        internal virtual void RaiseClickCellButton(UltraGridCell cell) { }
        internal virtual void RaiseDoubleClickCell(UltraGridCell cell) { }
        internal virtual void RaiseAfterRowActivate() { }

        internal void SetActiveRow(UltraGridRow row)
        {
            EnsureBound();
            bool changed = row != ActiveRowField;
            ActiveRowField = row;
            for (var p = row?.ParentRow; p != null; p = p.ParentRow)
                if (!p.Expanded) { p.Expanded = true; displayDirty = true; }
            if (displayDirty) RefreshDisplay(); else ApplyCurrentCell();
            if (changed && row != null) RaiseAfterRowActivate();
        }

        internal void ApplySelection()
        {
            if (displayDirty) RefreshDisplay(); else ApplySelectionCore();
        }

        #endregion

        #region Display

        /// <summary>Rebuilds the columns and the shown lines from the layout and the rows.</summary>
        internal void RefreshDisplay()
        {
            refreshQueued = false;
            if (UpdateCount > 0) return;
            EnsureBound();
            displayDirty = false;
            if (IsCurrentCellInEditMode) EndEdit();
            applying = true;
            try
            {
                int firstRow = RowCount > 0 ? FirstDisplayedScrollingRowIndex : -1;
                int hOffset = HorizontalScrollingOffset;
                BuildColumns();
                BuildEntries();
                if (firstRow >= 0 && firstRow < RowCount) FirstDisplayedScrollingRowIndex = firstRow;
                if (hOffset > 0) HorizontalScrollingOffset = hOffset;
            }
            finally { applying = false; }
            ApplyCurrentCell();
            Invalidate();
        }

        private bool SingleBand { get { return DisplayLayout.ViewStyle == ViewStyle.SingleBand; } }

        private void BuildColumns()
        {
            var lay = DisplayLayout;
            var ov = lay.Override;
            BandColumns.Clear();
            var bands = lay.Bands.List;
            foreach (var band in SingleBand ? bands.Take(1) : bands) BandColumns[band] = band.DisplayColumns();
            var root = bands.Count > 0 ? BandColumns[bands[0]] : new List<UltraGridColumn>();
            int n = BandColumns.Count == 0 ? 0 : BandColumns.Values.Max(l => l.Count);

            base.Rows.Clear();
            Columns.Clear();
            for (int i = 0; i < n; i++)
            {
                var col = i < root.Count ? root[i] : BandColumns.Values.First(l => l.Count > i)[i];
                Columns.Add(CreateColumn(col, i < root.Count));
            }

            var back = lay.Appearance.BackColor;
            BackgroundColor = back.IsEmpty ? SystemColors.Window : back;
            BorderStyle = lay.BorderStyle == UIElementBorderStyle.Solid ? BorderStyle.FixedSingle : BorderStyle.Fixed3D;
            ScrollBars = lay.Scrollbars == Scrollbars.Vertical ? ScrollBars.Vertical : ScrollBars.Both;
            StandardTab = lay.TabNavigation == TabNavigation.NextControl;
            bool children = !SingleBand && bands.Any(b => b.ChildBandList.Count > 0);
            RowHeadersVisible = ov.RowSelectors != DefaultableBoolean.False || children;
            SelectionMode = ov.CellClickAction == CellClickAction.RowSelect ? DataGridViewSelectionMode.FullRowSelect : DataGridViewSelectionMode.RowHeaderSelect;
            MultiSelect = ov.SelectTypeRow != SelectType.Single && ov.SelectTypeRow != SelectType.None;
            EditMode = ov.CellClickAction == CellClickAction.EditAndSelectText ? DataGridViewEditMode.EditOnEnter : DataGridViewEditMode.EditOnKeystrokeOrF2;
            var border = (ov.Peek(UltraGridOverride.Cell) ?? ov.Peek(UltraGridOverride.Row))?.BorderColor ?? Color.Empty;
            GridColor = border.IsEmpty ? SystemColors.ControlDark : border;
            DefaultCellStyle.Padding = new Padding(ov.CellPadding);
            RowTemplate.DividerHeight = ov.RowSpacingAfter;
            var active = ov.Peek(UltraGridOverride.ActiveRow);
            if (active != null && !active.BackColor.IsEmpty) DefaultCellStyle.SelectionBackColor = active.BackColor;
            if (active != null && !active.ForeColor.IsEmpty) DefaultCellStyle.SelectionForeColor = active.ForeColor;
            var header = ov.Peek(UltraGridOverride.Header);
            if (header != null)
            {
                if (!header.BackColor.IsEmpty || !header.ForeColor.IsEmpty) EnableHeadersVisualStyles = false;
                ApplyAppearance(ColumnHeadersDefaultCellStyle, header);
            }
            int lines = bands.Count > 0 ? Math.Max(1, bands[0].ColHeaderLines) : 1;
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing;
            ColumnHeadersHeight = lines * Font.Height + 10;
        }

        private Kind KindOf(UltraGridColumn col)
        {
            if (col == null) return Kind.Text;
            if (col.Style == ColumnStyle.Button || col.Style == ColumnStyle.EditButton) return Kind.Button;
            if (col.Style == ColumnStyle.DropDownList || col.Style == ColumnStyle.DropDownValidate || col.ValueList != null) return Kind.Combo;
            if (col.Style == ColumnStyle.TriStateCheckBox || col.DataType == typeof(bool) || col.DataType == typeof(bool?)) return Kind.Check;
            return Kind.Text;
        }

        private DataGridViewColumn CreateColumn(UltraGridColumn col, bool rootColumn)
        {
            DataGridViewColumn c;
            switch (KindOf(col))
            {
                case Kind.Check:
                    c = new DataGridViewCheckBoxColumn { ThreeState = col.Style == ColumnStyle.TriStateCheckBox };
                    break;
                case Kind.Button:
                    c = new DataGridViewButtonColumn();
                    break;
                case Kind.Combo:
                    var combo = new DataGridViewComboBoxColumn { DisplayStyleForCurrentCellOnly = true };
                    FillCombo(combo, col.ValueList);
                    c = combo;
                    break;
                default:
                    c = new DataGridViewTextBoxColumn { MaxInputLength = col.MaxLength > 0 ? col.MaxLength : 32767 };
                    var t = Nullable.GetUnderlyingType(col.DataType) ?? col.DataType;
                    if (t != typeof(object)) c.ValueType = t;
                    break;
            }
            c.Tag = rootColumn ? col : null;
            c.Name = col.Key;
            c.HeaderText = rootColumn ? col.Header.Caption : "";
            c.ToolTipText = rootColumn ? col.Header.ToolTipText ?? "" : "";
            c.MinimumWidth = Math.Max(2, col.MinWidth);
            c.Width = Math.Max(c.MinimumWidth, col.Width);
            c.SortMode = DataGridViewColumnSortMode.Programmatic;
            c.Frozen = rootColumn && DisplayLayout.UseFixedHeaders && col.Header.Fixed;
            if (rootColumn && col.SortIndicator != SortIndicator.None)
                c.HeaderCell.SortGlyphDirection = col.SortIndicator == SortIndicator.Ascending ? SortOrder.Ascending : SortOrder.Descending;
            if (col.CellMultiLine == DefaultableBoolean.True) c.DefaultCellStyle.WrapMode = DataGridViewTriState.True;
            return c;
        }

        private static void FillCombo(object target, IValueList valueList)
        {
            object source = null;
            string valueMember = null, displayMember = null;
            var vl = valueList as ValueList;
            if (vl != null)
            {
                source = vl.ValueListItems.Items.ToList();
                valueMember = "DataValue";
                displayMember = "DisplayText";
            }
            var dd = valueList as UltraDropDown;
            if (dd != null)
            {
                dd.EnsureBound();
                source = dd.RootRows.List;
                valueMember = dd.ValueMember;
                displayMember = string.IsNullOrEmpty(dd.DisplayMember) ? dd.ValueMember : dd.DisplayMember;
            }
            if (source == null) return;
            var column = target as DataGridViewComboBoxColumn;
            if (column != null)
            {
                column.DataSource = source;
                column.ValueMember = valueMember;
                column.DisplayMember = displayMember;
            }
            var cell = target as DataGridViewComboBoxCell;
            if (cell != null)
            {
                cell.DataSource = source;
                cell.ValueMember = valueMember;
                cell.DisplayMember = displayMember;
            }
        }

        private DataGridViewCell CreateCell(UltraGridColumn col)
        {
            switch (KindOf(col))
            {
                case Kind.Check: return new DataGridViewCheckBoxCell { ThreeState = col.Style == ColumnStyle.TriStateCheckBox };
                case Kind.Button: return new DataGridViewButtonCell();
                case Kind.Combo:
                    var cell = new DataGridViewComboBoxCell();
                    FillCombo(cell, col.ValueList);
                    return cell;
                default: return new DataGridViewTextBoxCell();
            }
        }

        private void BuildEntries()
        {
            Entries.Clear();
            entryIndex.Clear();
            var bands = DisplayLayout.Bands.List;
            if (bands.Count > 0 && Bound)
                foreach (var row in RootRows) AddEntries(row);
            base.Rows.Clear();
            if (ColumnCount == 0) return;
            var root = bands.Count > 0 ? bands[0] : null;
            // Lines of the first band share the columns' cells; lines of child bands get cells of their own columns' kinds.
            int run = 0;
            for (int i = 0; i <= Entries.Count; i++)
            {
                var en = i < Entries.Count ? Entries[i] : null;
                if (en != null && en.HeaderBand == null && en.Row.Band == root)
                {
                    run++;
                    continue;
                }
                if (run > 0) base.Rows.Add(run);
                run = 0;
                if (en == null) break;
                var cols = BandColumns[en.HeaderBand ?? en.Row.Band];
                var line = new DataGridViewRow();
                for (int j = 0; j < ColumnCount; j++)
                    line.Cells.Add(CreateCell(en.HeaderBand == null && j < cols.Count ? cols[j] : null));
                if (en.HeaderBand != null) line.ReadOnly = true;
                base.Rows.Add(line);
            }
        }

        private void AddEntries(UltraGridRow row)
        {
            entryIndex[row] = Entries.Count;
            Entries.Add(new Entry { Row = row });
            if (SingleBand || !row.Expanded || row.ChildBands == null) return;
            foreach (var child in row.ChildBands)
            {
                if (child.Rows.Count == 0 || !BandColumns.ContainsKey(child.Band)) continue;
                Entries.Add(new Entry { HeaderBand = child.Band });
                foreach (var r in child.Rows) AddEntries(r);
            }
        }

        private void ApplyCurrentCell()
        {
            applying = true;
            try
            {
                int i;
                if (ActiveRowField != null && ColumnCount > 0 && entryIndex.TryGetValue(ActiveRowField, out i))
                {
                    int c = 0;
                    while (c < ColumnCount - 1 && !Columns[c].Visible) c++;
                    CurrentCell = base.Rows[i].Cells[c];
                }
                else if (CurrentCell != null)
                    CurrentCell = null;
            }
            catch (InvalidOperationException) { }
            finally { applying = false; }
            ApplySelectionCore();
        }

        private void ApplySelectionCore()
        {
            applying = true;
            try
            {
                ClearSelection();
                foreach (var row in SelectedField.Rows.List)
                {
                    int i;
                    if (entryIndex.TryGetValue(row, out i)) base.Rows[i].Selected = true;
                }
            }
            finally { applying = false; }
        }

        internal UltraGridColumn ColumnAt(Entry en, int columnIndex)
        {
            List<UltraGridColumn> cols;
            if (en?.Row == null || columnIndex < 0 || !BandColumns.TryGetValue(en.Row.Band, out cols)) return null;
            return columnIndex < cols.Count ? cols[columnIndex] : null;
        }

        private Entry EntryAt(int rowIndex)
        {
            return rowIndex >= 0 && rowIndex < Entries.Count ? Entries[rowIndex] : null;
        }

        private UltraGridCell CellAt(int rowIndex, int columnIndex)
        {
            var en = EntryAt(rowIndex);
            var col = ColumnAt(en, columnIndex);
            return col == null ? null : en.Row.Cells[col];
        }

        internal static void ApplyAppearance(DataGridViewCellStyle style, Appearance a)
        {
            if (a == null) return;
            if (!a.BackColor.IsEmpty) style.BackColor = a.BackColor;
            if (!a.ForeColor.IsEmpty) style.ForeColor = a.ForeColor;
            var align = a.Alignment;
            if (align.HasValue) style.Alignment = (DataGridViewContentAlignment)(int)align.Value;
            if (a.FontData.SizeInPoints > 0 || a.FontData.Italic != DefaultableBoolean.Default)
                style.Font = a.FontData.Apply(style.Font);
        }

        internal bool CanEdit(UltraGridCell cell)
        {
            if (cell == null || cell.Hidden) return false;
            var col = cell.Column;
            var band = cell.Row.Band;
            var ov = DisplayLayout.Override;
            if (KindOf(col) == Kind.Button) return false;
            if (ov.AllowUpdate == DefaultableBoolean.False || band.Override.AllowUpdate == DefaultableBoolean.False) return false;
            if (ov.CellClickAction == CellClickAction.RowSelect || band.Override.CellClickAction == CellClickAction.RowSelect) return false;
            if (col.CellActivation != Activation.AllowEdit) return false;
            return col.PropertyDescriptor == null || !col.PropertyDescriptor.IsReadOnly;
        }

        /// <summary>The width that shows the header and the cell texts of the first rows of the column's band.</summary>
        internal int MeasureColumn(UltraGridColumn col, bool includeHeader)
        {
            int w = includeHeader ? TextRenderer.MeasureText(col.Header.Caption ?? "", Font).Width + 18 : 0;
            if (KindOf(col) == Kind.Check) w = Math.Max(w, 24);
            IEnumerable<UltraGridRow> rows = col.Band == (DisplayLayout.Bands.Count > 0 ? DisplayLayout.Bands[0] : null)
                ? Rows
                : Entries.Where(e => e.Row != null && e.Row.Band == col.Band).Select(e => e.Row);
            int visible = Math.Max(30, Height / Math.Max(1, RowTemplate.Height));
            foreach (var row in rows.Take(visible))
                w = Math.Max(w, TextRenderer.MeasureText(FormatValue(row.GetValue(col), col), Font).Width + 10);
            return Math.Max(w, 20);
        }

        internal static string FormatValue(object value, UltraGridColumn col)
        {
            if (value == null || value == DBNull.Value) return "";
            var f = value as IFormattable;
            return f != null && !string.IsNullOrEmpty(col.Format) ? f.ToString(col.Format, null) : value.ToString();
        }

        internal UIElement ElementFromPoint(Point point)
        {
            var hit = HitTest(point.X, point.Y);
            var en = EntryAt(hit.RowIndex);
            if (en?.Row == null) return new UIElement(ElementFromPoint, this);
            var col = ColumnAt(en, hit.ColumnIndex);
            return new UIElement(ElementFromPoint, en.Row, col == null ? null : en.Row.Cells[col], col);
        }

        #endregion

        #region DataGridView events

        protected override void OnCellValueNeeded(DataGridViewCellValueEventArgs e)
        {
            base.OnCellValueNeeded(e);
            var en = EntryAt(e.RowIndex);
            if (en == null) return;
            if (en.HeaderBand != null)
            {
                var cols = BandColumns[en.HeaderBand];
                e.Value = e.ColumnIndex < cols.Count ? cols[e.ColumnIndex].Header.Caption : null;
                return;
            }
            var col = ColumnAt(en, e.ColumnIndex);
            if (col == null || en.Row.Cells[col].Hidden) return;
            object v = en.Row.GetValue(col);
            if (v == DBNull.Value) v = null;
            if (v != null && !(v is bool) && KindOf(col) == Kind.Check && v is IConvertible) v = Convert.ToBoolean(v);
            e.Value = v;
        }

        protected override void OnCellValuePushed(DataGridViewCellValueEventArgs e)
        {
            base.OnCellValuePushed(e);
            var cell = CellAt(e.RowIndex, e.ColumnIndex);
            if (cell != null && CanEdit(cell)) cell.Value = e.Value;
        }

        protected override void OnCellBeginEdit(DataGridViewCellCancelEventArgs e)
        {
            base.OnCellBeginEdit(e);
            if (!CanEdit(CellAt(e.RowIndex, e.ColumnIndex))) e.Cancel = true;
        }

        protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            base.OnCellFormatting(e);
            var en = EntryAt(e.RowIndex);
            if (en == null) return;
            if (en.HeaderBand != null)
            {
                e.CellStyle.BackColor = SystemColors.Control;
                e.CellStyle.Font = new Font(Font, FontStyle.Bold);
                ApplyAppearance(e.CellStyle, en.HeaderBand.Header.Appearance);
                return;
            }
            var col = ColumnAt(en, e.ColumnIndex);
            if (col == null) return;
            var row = en.Row;
            var ov = DisplayLayout.Override;
            ApplyAppearance(e.CellStyle, ov.Peek(UltraGridOverride.Row));
            ApplyAppearance(e.CellStyle, ov.Peek(UltraGridOverride.Cell));
            ApplyAppearance(e.CellStyle, row.Band.Override.Peek(UltraGridOverride.Row));
            ApplyAppearance(e.CellStyle, row.Band.Override.Peek(UltraGridOverride.Cell));
            if (row.index % 2 == 1) ApplyAppearance(e.CellStyle, ov.Peek(UltraGridOverride.RowAlternate));
            ApplyAppearance(e.CellStyle, row.PeekAppearance);
            ApplyAppearance(e.CellStyle, col.PeekCellAppearance);
            if (col.CellActivation == Activation.Disabled) e.CellStyle.ForeColor = SystemColors.GrayText;
            if (!string.IsNullOrEmpty(col.Format)) e.CellStyle.Format = col.Format;
        }

        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            base.OnCellPainting(e);
            if (e.Handled) return;
            var en = EntryAt(e.RowIndex);
            if (en?.Row == null) return;
            if (e.ColumnIndex < 0)
            {
                if (SingleBand || !en.Row.HasChildRows) return;
                // The row selector shows whether the row's child rows are expanded.
                e.Paint(e.CellBounds, DataGridViewPaintParts.All);
                var box = new Rectangle(e.CellBounds.Left + (e.CellBounds.Width - 9) / 2, e.CellBounds.Top + (e.CellBounds.Height - 9) / 2, 8, 8);
                e.Graphics.FillRectangle(SystemBrushes.Window, box);
                e.Graphics.DrawRectangle(SystemPens.ControlDark, box);
                e.Graphics.DrawLine(SystemPens.ControlText, box.Left + 2, box.Top + 4, box.Right - 2, box.Top + 4);
                if (!en.Row.Expanded) e.Graphics.DrawLine(SystemPens.ControlText, box.Left + 4, box.Top + 2, box.Left + 4, box.Bottom - 2);
                e.Handled = true;
                return;
            }
            var col = ColumnAt(en, e.ColumnIndex);
            if (col == null || en.Row.Cells[col].Hidden)
            {
                e.Paint(e.CellBounds, DataGridViewPaintParts.Background | DataGridViewPaintParts.Border | DataGridViewPaintParts.SelectionBackground);
                e.Handled = true;
            }
        }

        private Control editingControl;

        /// <summary>Typing in a cell raises CellChange on every change of its text or choice.</summary>
        protected override void OnEditingControlShowing(DataGridViewEditingControlShowingEventArgs e)
        {
            base.OnEditingControlShowing(e);
            if (editingControl != null)
            {
                editingControl.TextChanged -= EditingControlChanged;
                var oldCombo = editingControl as ComboBox;
                if (oldCombo != null) oldCombo.SelectionChangeCommitted -= EditingControlChanged;
            }
            editingControl = e.Control;
            var combo = editingControl as ComboBox;
            if (combo != null) combo.SelectionChangeCommitted += EditingControlChanged;
            else editingControl.TextChanged += EditingControlChanged;
        }

        private void EditingControlChanged(object sender, EventArgs e)
        {
            if (applying || CurrentCell == null || sender != EditingControl) return;
            var cell = CellAt(CurrentCell.RowIndex, CurrentCell.ColumnIndex);
            if (cell == null) return;
            if (KindOf(cell.Column) == Kind.Combo) ChangeAtOnce(cell);
            else RaiseCellChange(cell);
        }

        /// <summary>A check box or list choice raises CellChange with the old value still in the cell, then takes effect at once, unless the handler set the value itself.</summary>
        private void ChangeAtOnce(UltraGridCell cell)
        {
            object before = cell.Value;
            RaiseCellChange(cell);
            if (CurrentCell == null) return;
            int rowIndex = CurrentCell.RowIndex;
            if (Equals(before, cell.Value)) CommitEdit(DataGridViewDataErrorContexts.Commit);
            else CancelEdit();
            EndEdit();
            InvalidateRow(rowIndex);
        }

        protected override void OnCellContentClick(DataGridViewCellEventArgs e)
        {
            base.OnCellContentClick(e);
            var cell = CellAt(e.RowIndex, e.ColumnIndex);
            if (cell == null || cell.Hidden) return;
            var kind = KindOf(cell.Column);
            if (kind == Kind.Button) RaiseClickCellButton(cell);
            else if (kind == Kind.Check && IsCurrentCellInEditMode && CurrentCell != null && CurrentCell.RowIndex == e.RowIndex && CurrentCell.ColumnIndex == e.ColumnIndex)
                ChangeAtOnce(cell);
        }

        protected override void OnCellDoubleClick(DataGridViewCellEventArgs e)
        {
            base.OnCellDoubleClick(e);
            var cell = CellAt(e.RowIndex, e.ColumnIndex);
            if (cell != null) RaiseDoubleClickCell(cell);
        }

        protected override void OnBindingContextChanged(EventArgs e)
        {
            // The DataGridView makes its first line current here; the grid keeps its own active row.
            applying = true;
            try { base.OnBindingContextChanged(e); }
            finally { applying = false; }
            ApplyCurrentCell();
        }

        protected override void OnEnter(EventArgs e)
        {
            // Taking the focus makes the first line current; that activates its row but selects nothing.
            applying = true;
            try { base.OnEnter(e); }
            finally { applying = false; }
            if (ActiveRowField == null && CurrentCell != null) ActiveRowField = EntryAt(CurrentCell.RowIndex)?.Row;
            ApplySelectionCore();
        }

        protected override void OnCurrentCellChanged(EventArgs e)
        {
            base.OnCurrentCellChanged(e);
            if (applying) return;
            var row = CurrentCell != null ? EntryAt(CurrentCell.RowIndex)?.Row : null;
            if (row == ActiveRowField) return;
            ActiveRowField = row;
            if (row != null) RaiseAfterRowActivate();
        }

        protected override void OnSelectionChanged(EventArgs e)
        {
            base.OnSelectionChanged(e);
            if (applying) return;
            var list = SelectedField.Rows.List;
            list.Clear();
            foreach (DataGridViewRow r in SelectedRows)
            {
                var row = EntryAt(r.Index)?.Row;
                if (row != null) list.Add(row);
            }
            list.Sort((a, b) => entryIndex[a].CompareTo(entryIndex[b]));
        }

        protected override void OnColumnHeaderMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnColumnHeaderMouseClick(e);
            var col = e.ColumnIndex >= 0 ? Columns[e.ColumnIndex].Tag as UltraGridColumn : null;
            var action = DisplayLayout.Override.HeaderClickAction;
            if (col == null || (action != HeaderClickAction.SortMulti && action != HeaderClickAction.SortSingle)) return;
            var indicator = col.SortIndicator == SortIndicator.Ascending ? SortIndicator.Descending : SortIndicator.Ascending;
            if (action == HeaderClickAction.SortSingle || (ModifierKeys & Keys.Control) == 0) col.Band.SortedColumns.Clear();
            col.SortIndicator = indicator;
        }

        protected override void OnRowHeaderMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnRowHeaderMouseClick(e);
            var row = EntryAt(e.RowIndex)?.Row;
            if (row == null || !row.HasChildRows) return;
            row.Expanded = !row.Expanded;
            RowsChanged();
        }

        protected override void OnColumnWidthChanged(DataGridViewColumnEventArgs e)
        {
            base.OnColumnWidthChanged(e);
            if (applying) return;
            var col = e.Column.Tag as UltraGridColumn;
            if (col == null) return;
            applying = true;
            try { col.Width = e.Column.Width; }
            finally { applying = false; }
        }

        /// <summary>
        /// In this stub, data errors are dropped without any message. The Infragistics grid raises
        /// its Error event and shows an error message unless a handler cancels it.
        /// </summary>
        protected override void OnDataError(bool displayErrorDialogIfNoHandler, DataGridViewDataErrorEventArgs e)
        {
            e.ThrowException = false;
            base.OnDataError(false, e);
        }

        #endregion
    }

    /// <summary>A grid used as the drop-down list of another grid's column (ValueList).</summary>
    public class UltraDropDown : UltraGridBase, IValueList
    {
        public Size PreferredDropDownSize { get; set; }
        public string ValueMember { get; set; }
        public string DisplayMember { get; set; }

        /// <summary>Binds at once, so its bands and rows are there right after.</summary>
        public void SetDataBinding(object dataSource, string dataMember)
        {
            base.DataMember = dataMember;
            base.DataSource = dataSource;
            Bind();
        }
    }
}
