// Stands in for Infragistics.Win.UltraWinGrid's rows and cells: RowsCollection, UltraGridRow, UltraGridCell, child bands, selection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>The rows of one band under one parent row (or the top-level rows), following the bound list and sorted by the band's sorted columns.</summary>
    public class RowsCollection : IEnumerable<UltraGridRow>
    {
        internal readonly UltraGridBase Grid;
        internal UltraGridBand Band;
        internal readonly UltraGridRow ParentRow;
        internal IList List;
        private IBindingList bindingList;
        private List<UltraGridRow> rows = new List<UltraGridRow>();
        private Dictionary<object, UltraGridRow> cache = new Dictionary<object, UltraGridRow>(RefEq.Instance);
        private bool dirty = true;
        private int sortVersion = -1;

        internal RowsCollection(UltraGridBase grid, UltraGridBand band, UltraGridRow parentRow)
        {
            Grid = grid;
            Band = band;
            ParentRow = parentRow;
        }

        internal void Attach(UltraGridBand band, IList list)
        {
            Detach();
            Band = band;
            List = list;
            bindingList = list as IBindingList;
            if (bindingList != null) bindingList.ListChanged += OnListChanged;
        }

        internal void Detach()
        {
            if (bindingList != null) bindingList.ListChanged -= OnListChanged;
            bindingList = null;
            List = null;
            foreach (var row in cache.Values) row.DetachChildren();
            cache.Clear();
            rows.Clear();
            dirty = true;
        }

        internal void MarkDirty() { dirty = true; }

        internal void MarkDirtyDeep()
        {
            dirty = true;
            foreach (var row in cache.Values) row.MarkChildrenDirty();
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            switch (e.ListChangedType)
            {
                case ListChangedType.ItemChanged:
                    UltraGridRow row;
                    if (e.NewIndex >= 0 && e.NewIndex < List.Count && cache.TryGetValue(Key(List[e.NewIndex]), out row))
                        Grid.RowDataChanged(row);
                    else
                        Grid.Invalidate();
                    break;
                case ListChangedType.PropertyDescriptorAdded:
                case ListChangedType.PropertyDescriptorChanged:
                case ListChangedType.PropertyDescriptorDeleted:
                    Grid.SchemaChanged();
                    break;
                case ListChangedType.Reset:
                    MarkDirtyDeep();
                    Grid.RowsChanged();
                    break;
                default:
                    dirty = true;
                    Grid.RowsChanged();
                    break;
            }
        }

        private static object Key(object item)
        {
            var drv = item as DataRowView;
            return drv != null ? drv.Row : item;
        }

        /// <summary>Brings the rows in line with the list and the band's sort; new rows get InitializeRow.</summary>
        internal void EnsureSynced()
        {
            int bandSort = Band != null ? Band.SortVersion : 0;
            if (!dirty && sortVersion == bandSort) return;
            List<UltraGridRow> created = null;
            if (dirty)
            {
                dirty = false;
                var newRows = new List<UltraGridRow>();
                var newCache = new Dictionary<object, UltraGridRow>(RefEq.Instance);
                if (List != null)
                {
                    foreach (object item in List)
                    {
                        object key = Key(item);
                        if (newCache.ContainsKey(key)) continue;
                        UltraGridRow row;
                        if (cache.TryGetValue(key, out row))
                            row.ListObject = item;
                        else
                            (created ?? (created = new List<UltraGridRow>())).Add(row = new UltraGridRow(this, item));
                        newCache[key] = row;
                        newRows.Add(row);
                    }
                }
                foreach (var old in cache)
                {
                    if (!newCache.ContainsKey(old.Key))
                    {
                        old.Value.DetachChildren();
                        Grid.RowRemoved(old.Value);
                    }
                }
                cache = newCache;
                rows = newRows;
            }
            sortVersion = bandSort;
            if (Band != null && Band.SortedColumns.Count > 0)
                rows = rows.OrderBy(r => r, new RowComparer(Band.SortedColumns.List)).ToList();
            for (int i = 0; i < rows.Count; i++) rows[i].index = i;
            if (created != null)
                foreach (var row in created) Grid.OnInitializeRow(row, false);
        }

        public int Count { get { EnsureSynced(); return rows.Count; } }

        public UltraGridRow this[int index] { get { EnsureSynced(); return rows[index]; } }

        /// <summary>Shows the child rows of every row; with recursive, of their child rows too.</summary>
        public void ExpandAll(bool recursive)
        {
            foreach (var row in this)
            {
                if (row.ChildBands == null) continue;
                row.Expanded = true;
                if (recursive)
                    foreach (var child in row.ChildBands) child.Rows.ExpandAll(true);
            }
            Grid.RowsChanged();
        }

        public IEnumerator<UltraGridRow> GetEnumerator()
        {
            EnsureSynced();
            return rows.ToList().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }

        private sealed class RowComparer : IComparer<UltraGridRow>
        {
            private readonly List<UltraGridColumn> columns;
            public RowComparer(List<UltraGridColumn> columns) { this.columns = columns; }

            public int Compare(UltraGridRow a, UltraGridRow b)
            {
                foreach (var col in columns)
                {
                    int c = col.SortComparer != null
                        ? col.SortComparer.Compare(a.Cells[col], b.Cells[col])
                        : CompareValues(a.GetValue(col), b.GetValue(col));
                    if (col.SortIndicator == SortIndicator.Descending) c = -c;
                    if (c != 0) return c;
                }
                return 0;
            }

            private static int CompareValues(object x, object y)
            {
                bool xNull = x == null || x == DBNull.Value, yNull = y == null || y == DBNull.Value;
                if (xNull || yNull) return xNull == yNull ? 0 : xNull ? -1 : 1;
                if (x.GetType() == y.GetType() && x is IComparable) return ((IComparable)x).CompareTo(y);
                return string.Compare(x.ToString(), y.ToString(), StringComparison.CurrentCulture);
            }
        }

        private sealed class RefEq : IEqualityComparer<object>
        {
            public static readonly RefEq Instance = new RefEq();
            public new bool Equals(object x, object y) { return ReferenceEquals(x, y); }
            public int GetHashCode(object obj) { return RuntimeHelpers.GetHashCode(obj); }
        }
    }

    public class UltraGridRow
    {
        internal readonly RowsCollection Owner;
        internal int index;
        internal bool Expanded;
        private Dictionary<UltraGridColumn, object> unbound;
        private ChildBandsCollection childBands;
        private CellsCollection cells;
        private Appearance appearance;
        internal bool InInitializeRow;

        internal UltraGridRow(RowsCollection owner, object listObject)
        {
            Owner = owner;
            ListObject = listObject;
        }

        internal UltraGridBase Grid { get { return Owner.Grid; } }

        /// <summary>The bound item this row shows (a DataRowView, an UltraDataRow, a list item).</summary>
        public object ListObject { get; internal set; }
        public UltraGridBand Band { get { return Owner.Band; } }
        public UltraGridRow ParentRow { get { return Owner.ParentRow; } }
        public int Index { get { Owner.EnsureSynced(); return index; } }
        public CellsCollection Cells { get { return cells ?? (cells = new CellsCollection(this)); } }

        /// <summary>The child bands under this row; null when the row's band has none.</summary>
        public ChildBandsCollection ChildBands
        {
            get
            {
                if (Band == null || Band.ChildBandList.Count == 0) return null;
                return childBands ?? (childBands = new ChildBandsCollection(this));
            }
        }

        internal bool HasChildRows
        {
            get { return ChildBands != null && ChildBands.Any(c => c.Rows.Count > 0); }
        }

        public Appearance Appearance
        {
            get { return appearance ?? (Appearance = new Appearance()); }
            set { appearance = value; if (value != null) value.Changed = Grid.Invalidate; Grid.Invalidate(); }
        }

        internal Appearance PeekAppearance { get { return appearance; } }

        /// <summary>True while this row is the grid's active row; setting true activates it.</summary>
        public bool Activated
        {
            get { return Grid.ActiveRowField == this; }
            set
            {
                if (value) Grid.SetActiveRow(this);
                else if (Activated) Grid.SetActiveRow(null);
            }
        }

        public UltraGridRow GetSibling(SiblingRow sibling)
        {
            // Any value other than Next steps back one row in this stub, so First and Last act
            // like Previous; in Infragistics, SiblingRow.First and SiblingRow.Last give the first
            // and last row among the siblings.
            int i = Index + (sibling == SiblingRow.Next ? 1 : -1);
            return i >= 0 && i < Owner.Count ? Owner[i] : null;
        }

        public bool HasNextSibling() { return Index < Owner.Count - 1; }
        public bool HasPrevSibling() { return Index > 0; }

        /// <summary>Deletes the bound item from its list; the prompt is not shown.</summary>
        public bool Delete(bool displayPrompt)
        {
            var drv = ListObject as DataRowView;
            if (drv != null)
                drv.Delete();
            else if (Owner.List != null && !Owner.List.IsFixedSize && !Owner.List.IsReadOnly)
                Owner.List.Remove(ListObject);
            else
                return false;
            Owner.MarkDirty();
            Grid.RowRemoved(this);
            Grid.RowsChanged();
            return true;
        }

        internal object GetValue(UltraGridColumn col)
        {
            if (col.PropertyDescriptor != null) return col.PropertyDescriptor.GetValue(ListObject);
            object v = null;
            if (unbound != null) unbound.TryGetValue(col, out v);
            return v;
        }

        internal void SetValue(UltraGridColumn col, object value)
        {
            var type = col.DataType;
            if (value != null && value != DBNull.Value && !type.IsInstanceOfType(value)
                && value is IConvertible && typeof(IConvertible).IsAssignableFrom(type))
                value = Convert.ChangeType(value, type);
            if (col.PropertyDescriptor != null)
                col.PropertyDescriptor.SetValue(ListObject, value);
            else
                (unbound ?? (unbound = new Dictionary<UltraGridColumn, object>()))[col] = value;
            Grid.Invalidate();
        }

        internal void DetachChildren()
        {
            if (childBands == null) return;
            foreach (var cb in childBands) cb.Rows.Detach();
            childBands = null;
        }

        internal void MarkChildrenDirty()
        {
            if (childBands == null) return;
            foreach (var cb in childBands) cb.Rows.MarkDirtyDeep();
        }
    }

    public class ChildBandsCollection : IEnumerable<UltraGridChildBand>
    {
        private readonly List<UltraGridChildBand> bands = new List<UltraGridChildBand>();

        internal ChildBandsCollection(UltraGridRow row)
        {
            foreach (var band in row.Band.ChildBandList) bands.Add(new UltraGridChildBand(row, band));
        }

        public int Count { get { return bands.Count; } }
        public UltraGridChildBand this[int index] { get { return bands[index]; } }

        public IEnumerator<UltraGridChildBand> GetEnumerator() { return bands.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>The rows of one child band under one parent row.</summary>
    public class UltraGridChildBand
    {
        internal UltraGridChildBand(UltraGridRow parentRow, UltraGridBand band)
        {
            Band = band;
            Rows = new RowsCollection(parentRow.Grid, band, parentRow);
            var value = band.ChildProperty?.GetValue(parentRow.ListObject);
            Rows.Attach(band, value == null ? null : ListBindingHelper.GetList(value) as IList);
        }

        internal UltraGridBand Band { get; }
        public RowsCollection Rows { get; }
    }

    public class CellsCollection
    {
        private readonly UltraGridRow row;
        private readonly Dictionary<UltraGridColumn, UltraGridCell> cells = new Dictionary<UltraGridColumn, UltraGridCell>();

        internal CellsCollection(UltraGridRow row) { this.row = row; }

        public UltraGridCell this[string key] { get { return this[row.Band.Columns[key]]; } }

        internal UltraGridCell this[UltraGridColumn col]
        {
            get
            {
                UltraGridCell cell;
                if (!cells.TryGetValue(col, out cell)) cells[col] = cell = new UltraGridCell(row, col);
                return cell;
            }
        }
    }

    public class UltraGridCell
    {
        private bool hidden;

        internal UltraGridCell(UltraGridRow row, UltraGridColumn column)
        {
            Row = row;
            Column = column;
        }

        public UltraGridRow Row { get; }
        public UltraGridColumn Column { get; }

        /// <summary>The bound value (converted to the column's type when set), or the unbound cell's own value.</summary>
        public object Value
        {
            get { return Row.GetValue(Column); }
            set { Row.SetValue(Column, value); }
        }

        /// <summary>A hidden cell shows nothing and cannot be edited.</summary>
        public bool Hidden { get { return hidden; } set { hidden = value; Row.Grid.Invalidate(); } }
    }

    public class Selected
    {
        internal Selected(UltraGridBase grid) { Rows = new SelectedRowsCollection(grid); }
        public SelectedRowsCollection Rows { get; }
    }

    public class SelectedRowsCollection : IEnumerable<UltraGridRow>
    {
        private readonly UltraGridBase grid;
        internal readonly List<UltraGridRow> List = new List<UltraGridRow>();

        internal SelectedRowsCollection(UltraGridBase grid) { this.grid = grid; }

        public int Count { get { return List.Count; } }
        public UltraGridRow this[int index] { get { return List[index]; } }

        public void Add(UltraGridRow row)
        {
            if (List.Contains(row)) return;
            List.Add(row);
            grid.ApplySelection();
        }

        public void Clear()
        {
            List.Clear();
            grid.ApplySelection();
        }

        public IEnumerator<UltraGridRow> GetEnumerator() { return List.ToList().GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
