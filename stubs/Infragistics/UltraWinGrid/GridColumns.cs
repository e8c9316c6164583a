// Stands in for Infragistics.Win.UltraWinGrid's bands and columns: UltraGridBand, UltraGridColumn, their headers and collections.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>One level of the grid's rows: its columns, sort order and settings.</summary>
    public class UltraGridBand
    {
        private RowLayoutStyle rowLayoutStyle;
        private int colHeaderLines = 1;

        public UltraGridBand(string key, int parentIndex)
        {
            Key = key;
            ParentIndex = parentIndex;
            Columns = new ColumnsCollection(this);
            SortedColumns = new SortedColumnsCollection(this);
            Override = new UltraGridOverride(Changed);
        }

        public string Key { get; set; }
        public ColumnsCollection Columns { get; }
        public SortedColumnsCollection SortedColumns { get; }
        public UltraGridOverride Override { get; }
        public BandHeader Header { get; } = new BandHeader();
        public int Indentation { get; set; }
        /// <summary>ColumnLayout orders the columns by their RowLayoutColumnInfo origins.</summary>
        public RowLayoutStyle RowLayoutStyle { get { return rowLayoutStyle; } set { rowLayoutStyle = value; Changed(); } }
        public int ColHeaderLines { get { return colHeaderLines; } set { colHeaderLines = value; Changed(); } }

        internal int ParentIndex;
        internal UltraGridBand ParentBand;
        internal UltraGridLayout Layout;
        /// <summary>The property of the parent band's items that gives this band's list.</summary>
        internal PropertyDescriptor ChildProperty;
        internal readonly List<UltraGridBand> ChildBandList = new List<UltraGridBand>();
        internal int SortVersion;

        internal UltraGridBase Grid { get { return Layout?.Grid; } }
        internal void Changed() { Layout?.Changed(); }

        internal void SortChanged()
        {
            SortVersion++;
            Changed();
        }

        /// <summary>The columns shown, in display order.</summary>
        internal List<UltraGridColumn> DisplayColumns()
        {
            bool fixedFirst = Layout != null && Layout.UseFixedHeaders;
            return Columns.List.Where(c => !c.Hidden)
                .OrderBy(c => fixedFirst && c.Header.Fixed ? 0 : 1)
                .ThenBy(c => rowLayoutStyle == RowLayoutStyle.ColumnLayout ? Pos(c.RowLayoutColumnInfo.OriginX) : Pos(c.Header.VisiblePosition))
                .ThenBy(c => rowLayoutStyle == RowLayoutStyle.ColumnLayout ? Pos(c.RowLayoutColumnInfo.OriginY) : 0)
                .ThenBy(c => c.Order)
                .ToList();
        }

        private static int Pos(int p) { return p < 0 ? int.MaxValue : p; }
    }

    public class BandHeader
    {
        public Appearance Appearance { get; set; } = new Appearance();
    }

    public class ColumnsCollection : IEnumerable<UltraGridColumn>
    {
        private readonly UltraGridBand band;
        internal readonly List<UltraGridColumn> List = new List<UltraGridColumn>();
        private int order;

        internal ColumnsCollection(UltraGridBand band) { this.band = band; }

        internal int Count { get { return List.Count; } }

        public UltraGridColumn this[string key]
        {
            get
            {
                var col = Find(key);
                if (col == null) throw new ArgumentException("Key not found: " + key, nameof(key));
                return col;
            }
        }

        internal UltraGridColumn Find(string key)
        {
            return List.Find(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase));
        }

        public void AddRange(object[] columns)
        {
            foreach (UltraGridColumn col in columns) Add(col);
        }

        /// <summary>Adds an unbound column; its cells keep their values in the grid rows.</summary>
        public UltraGridColumn Add(string key)
        {
            var col = new UltraGridColumn(key);
            col.Header.VisiblePosition = List.Count == 0 ? 0 : List.Max(c => c.Header.VisiblePosition) + 1;
            Add(col);
            return col;
        }

        internal void Add(UltraGridColumn col)
        {
            if (Find(col.Key) != null) throw new ArgumentException("Key already exists: " + col.Key);
            col.Band = band;
            col.Order = order++;
            List.Add(col);
            if (col.SortIndicator != SortIndicator.None) band.SortedColumns.Add(col);
            band.Changed();
        }

        public IEnumerator<UltraGridColumn> GetEnumerator() { return List.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>The columns a band's rows are sorted by, first column first.</summary>
    public class SortedColumnsCollection
    {
        private readonly UltraGridBand band;
        internal readonly List<UltraGridColumn> List = new List<UltraGridColumn>();

        internal SortedColumnsCollection(UltraGridBand band) { this.band = band; }

        internal int Count { get { return List.Count; } }

        /// <summary>
        /// Adding is internal in this stub and happens through a column's SortIndicator.
        /// Infragistics's SortedColumns has a public Add that takes a column key and a descending
        /// flag.
        /// </summary>
        internal void Add(UltraGridColumn col)
        {
            if (!List.Contains(col)) List.Add(col);
            band.SortChanged();
        }

        internal void Remove(UltraGridColumn col)
        {
            List.Remove(col);
            band.SortChanged();
        }

        /// <summary>Unsorts the band: every column's SortIndicator goes back to None.</summary>
        public void Clear()
        {
            foreach (var col in List.ToArray()) col.SetSortIndicator(SortIndicator.None);
            List.Clear();
            band.SortChanged();
        }
    }

    public class UltraGridColumn
    {
        private int width = 100;
        private bool hidden;
        private SortIndicator sortIndicator;
        private Activation cellActivation;
        private ColumnStyle style;
        private IValueList valueList;
        private string format;
        private Appearance cellAppearance;
        private DefaultableBoolean cellMultiLine;
        private int maxLength;
        private Type dataType;

        public UltraGridColumn(string key)
        {
            Key = key;
            Header = new ColumnHeader(this);
        }

        /// <summary>The designer's form: key, visible position (-1 none), value list, sort index, sort indicator, hidden.</summary>
        public UltraGridColumn(string key, int visiblePosition, object valueList, int sortIndex, SortIndicator sortIndicator, bool hidden)
            : this(key)
        {
            if (visiblePosition >= 0) Header.VisiblePosition = visiblePosition;
            this.valueList = valueList as IValueList;
            this.sortIndicator = sortIndicator;
            this.hidden = hidden;
        }

        public string Key { get; }
        internal UltraGridBand Band { get; set; }
        internal int Order;
        /// <summary>The data property this column shows; null for an unbound column.</summary>
        internal PropertyDescriptor PropertyDescriptor;

        internal void Changed() { Band?.Changed(); }
        internal UltraGridBase Grid { get { return Band?.Grid; } }

        public ColumnHeader Header { get; }
        public RowLayoutColumnInfo RowLayoutColumnInfo { get; } = new RowLayoutColumnInfo();

        public int Width
        {
            get { return width; }
            set { width = value; Grid?.ColumnWidthChanged(this); }
        }

        public int MinWidth { get; set; }
        public bool Hidden { get { return hidden; } set { hidden = value; Changed(); } }
        public Activation CellActivation { get { return cellActivation; } set { cellActivation = value; Changed(); } }
        public ColumnStyle Style { get { return style; } set { style = value; Changed(); } }
        public ButtonDisplayStyle ButtonDisplayStyle { get; set; }
        /// <summary>The choices of a drop-down cell: a ValueList of the layout or an UltraDropDown.</summary>
        public IValueList ValueList { get { return valueList; } set { valueList = value; Changed(); } }
        public string Format { get { return format; } set { format = value; Changed(); } }
        public string MaskInput { get; set; }
        public int MaxLength { get { return maxLength; } set { maxLength = value; Changed(); } }
        public DefaultableBoolean CellMultiLine { get { return cellMultiLine; } set { cellMultiLine = value; Changed(); } }
        /// <summary>Compares two UltraGridCell objects of this column when the band is sorted by it.</summary>
        public IComparer SortComparer { get; set; }

        public Type DataType
        {
            get { return dataType ?? PropertyDescriptor?.PropertyType ?? typeof(string); }
            set { dataType = value; Changed(); }
        }

        public Appearance CellAppearance
        {
            get { return cellAppearance ?? (CellAppearance = new Appearance()); }
            set { cellAppearance = value; if (value != null) value.Changed = Changed; Changed(); }
        }

        internal Appearance PeekCellAppearance { get { return cellAppearance; } }

        public SortIndicator SortIndicator
        {
            get { return sortIndicator; }
            set
            {
                sortIndicator = value;
                if (Band == null) return;
                if (value == SortIndicator.None) Band.SortedColumns.Remove(this);
                else Band.SortedColumns.Add(this);
            }
        }

        internal void SetSortIndicator(SortIndicator value) { sortIndicator = value; }

        /// <summary>Sizes the column to its header and the cell texts of the rows in view.</summary>
        public void PerformAutoResize() { PerformAutoResize(PerformAutoSizeType.VisibleRows, true); }

        public void PerformAutoResize(PerformAutoSizeType autoSizeType) { PerformAutoResize(autoSizeType, true); }

        public void PerformAutoResize(PerformAutoSizeType autoSizeType, AutoResizeColumnWidthOptions options)
        {
            PerformAutoResize(autoSizeType, options == AutoResizeColumnWidthOptions.IncludeHeader);
        }

        public void PerformAutoResize(PerformAutoSizeType autoSizeType, bool includeHeader)
        {
            var grid = Grid;
            if (grid != null && autoSizeType != PerformAutoSizeType.None) Width = Math.Max(MinWidth, grid.MeasureColumn(this, includeHeader));
        }
    }

    public class ColumnHeader
    {
        private readonly UltraGridColumn column;
        private string caption;
        private int visiblePosition = -1;
        private bool isFixed;

        internal ColumnHeader(UltraGridColumn column) { this.column = column; }

        public string Caption
        {
            get { return caption ?? column.Key; }
            set { caption = value; column.Grid?.ColumnCaptionChanged(column); }
        }

        public string ToolTipText { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public FixedHeaderIndicator FixedHeaderIndicator { get; set; }
        public bool Fixed { get { return isFixed; } set { isFixed = value; column.Changed(); } }

        /// <summary>The column's place among its band's columns; setting it moves the columns at and after that place one on.</summary>
        public int VisiblePosition
        {
            get { return visiblePosition; }
            set
            {
                if (column.Band != null)
                    foreach (var other in column.Band.Columns.List)
                        if (other != column && other.Header.visiblePosition >= value) other.Header.visiblePosition++;
                visiblePosition = value;
                column.Changed();
            }
        }
    }

    public class RowLayoutColumnInfo
    {
        public int OriginX { get; set; } = -1;
        public int OriginY { get; set; } = -1;
        public int SpanX { get; set; }
        public int SpanY { get; set; }
    }
}
