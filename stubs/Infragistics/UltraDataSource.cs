// Stands in for Infragistics.Win.UltraWinDataSource: an in-memory data source of bands, columns and rows that grids bind to.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinDataSource
{
    public class UltraDataSource : Component, IListSource, ISupportInitialize
    {
        private int suspendCount;

        public UltraDataSource()
        {
            Band = new UltraDataBand("Band 0") { DataSource = this };
            Rows = new UltraDataRowsCollection(Band, null);
        }

        public UltraDataSource(IContainer container) : this()
        {
            container?.Add(this);
        }

        /// <summary>The root band: its columns and child bands.</summary>
        public UltraDataBand Band { get; }

        /// <summary>The rows of the root band.</summary>
        public UltraDataRowsCollection Rows { get; }

        internal bool Suspended { get { return suspendCount > 0; } }

        /// <summary>Stops change notices to bound grids until ResumeBindingNotifications.</summary>
        public void SuspendBindingNotifications() { suspendCount++; }

        /// <summary>Lets change notices through again and tells bound grids to reload all rows.</summary>
        public void ResumeBindingNotifications()
        {
            if (suspendCount > 0) suspendCount--;
            if (suspendCount == 0) Rows.RaiseListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        bool IListSource.ContainsListCollection { get { return false; } }
        IList IListSource.GetList() { return Rows; }
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }

    public class UltraDataBand
    {
        private string key;

        public UltraDataBand(string key)
        {
            this.key = key;
            Columns = new UltraDataColumnsCollection(this);
            ChildBands = new UltraDataBandsCollection(this);
        }

        public string Key { get { return key; } set { key = value; } }
        public UltraDataColumnsCollection Columns { get; }
        public UltraDataBandsCollection ChildBands { get; }

        internal UltraDataBand ParentBand;
        internal UltraDataSource DataSource;

        internal UltraDataSource Root
        {
            get { var b = this; while (b.ParentBand != null) b = b.ParentBand; return b.DataSource; }
        }
    }

    public class UltraDataColumn
    {
        public UltraDataColumn(string key) { Key = key; }

        public string Key { get; }
        public Type DataType { get; set; } = typeof(string);
        public object DefaultValue { get; set; } = DBNull.Value;
        public DefaultableBoolean ReadOnly { get; set; }
        internal UltraDataBand Band;
    }

    public class UltraDataColumnsCollection : IEnumerable<UltraDataColumn>
    {
        private readonly UltraDataBand band;
        private readonly List<UltraDataColumn> columns = new List<UltraDataColumn>();

        internal UltraDataColumnsCollection(UltraDataBand band) { this.band = band; }

        internal UltraDataColumn this[string key]
        {
            get
            {
                var col = Find(key);
                if (col == null) throw new ArgumentException("Key not found: " + key, nameof(key));
                return col;
            }
        }

        internal UltraDataColumn Find(string key)
        {
            return columns.Find(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase));
        }

        public void AddRange(object[] range)
        {
            foreach (UltraDataColumn col in range) Add(col);
        }

        public UltraDataColumn Add(string key, Type dataType)
        {
            var col = new UltraDataColumn(key) { DataType = dataType };
            Add(col);
            return col;
        }

        private void Add(UltraDataColumn col)
        {
            if (Find(col.Key) != null) throw new ArgumentException("Key already exists: " + col.Key);
            col.Band = band;
            columns.Add(col);
            // A grid bound to the root band takes the new column at once.
            band.Root?.Rows.RaiseSchemaChanged(band);
        }

        public IEnumerator<UltraDataColumn> GetEnumerator() { return columns.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class UltraDataBandsCollection : IEnumerable<UltraDataBand>
    {
        private readonly UltraDataBand parent;
        private readonly List<UltraDataBand> bands = new List<UltraDataBand>();

        internal UltraDataBandsCollection(UltraDataBand parent) { this.parent = parent; }


        internal UltraDataBand Find(string key)
        {
            return bands.Find(b => string.Equals(b.Key, key, StringComparison.OrdinalIgnoreCase));
        }

        public void AddRange(object[] range)
        {
            // Unlike columns, bands added here are not checked for a repeated key, and bound grids
            // get no schema notice. Infragistics keyed collections reject a key that already
            // exists.
            foreach (UltraDataBand band in range)
            {
                band.ParentBand = parent;
                bands.Add(band);
            }
        }

        public IEnumerator<UltraDataBand> GetEnumerator() { return bands.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class UltraDataRow
    {
        private readonly Dictionary<UltraDataColumn, object> values = new Dictionary<UltraDataColumn, object>();
        private Dictionary<UltraDataBand, UltraDataRowsCollection> childRows;

        internal UltraDataRow(UltraDataRowsCollection owner) { Owner = owner; }

        internal UltraDataRowsCollection Owner;
        internal UltraDataBand Band { get { return Owner.Band; } }

        /// <summary>The value of a column; a value never set is the column's DefaultValue.</summary>
        public object this[string columnKey]
        {
            get { return GetValue(Band.Columns[columnKey]); }
            set { SetValue(Band.Columns[columnKey], value); }
        }

        internal object GetValue(UltraDataColumn col)
        {
            object v;
            return values.TryGetValue(col, out v) ? v : col.DefaultValue;
        }

        internal void SetValue(UltraDataColumn col, object value)
        {
            if (value != null && value != DBNull.Value && col.DataType != null && !col.DataType.IsInstanceOfType(value)
                && value is IConvertible && typeof(IConvertible).IsAssignableFrom(col.DataType))
                value = Convert.ChangeType(value, col.DataType);
            values[col] = value;
            int index = Index;
            if (index >= 0) Owner.RaiseListChanged(new ListChangedEventArgs(ListChangedType.ItemChanged, index));
        }

        /// <summary>The index of this row among its siblings, -1 once removed.</summary>
        public int Index { get { return Owner.IndexOf(this); } }

        /// <summary>The rows of a child band below this row.</summary>
        public UltraDataRowsCollection GetChildRows(string childBandKey)
        {
            var band = Band.ChildBands.Find(childBandKey);
            if (band == null) throw new ArgumentException("Key not found: " + childBandKey, nameof(childBandKey));
            return GetChildRows(band);
        }

        internal UltraDataRowsCollection GetChildRows(UltraDataBand band)
        {
            if (childRows == null) childRows = new Dictionary<UltraDataBand, UltraDataRowsCollection>();
            UltraDataRowsCollection rows;
            if (!childRows.TryGetValue(band, out rows))
                childRows[band] = rows = new UltraDataRowsCollection(band, this);
            return rows;
        }
    }

    /// <summary>The rows of one band (under one parent row); a bindable list whose item properties are the band's columns and child bands.</summary>
    public class UltraDataRowsCollection : IBindingList, ITypedList, IEnumerable<UltraDataRow>
    {
        private readonly List<UltraDataRow> rows = new List<UltraDataRow>();

        internal UltraDataRowsCollection(UltraDataBand band, UltraDataRow parentRow)
        {
            Band = band;
            ParentRow = parentRow;
        }

        internal UltraDataBand Band { get; }
        internal UltraDataRow ParentRow { get; }

        public event ListChangedEventHandler ListChanged;

        internal void RaiseListChanged(ListChangedEventArgs e)
        {
            var root = Band.Root;
            if (root != null && root.Suspended) return;
            ListChanged?.Invoke(this, e);
        }

        internal void RaiseSchemaChanged(UltraDataBand band)
        {
            ListChanged?.Invoke(this, new ListChangedEventArgs(ListChangedType.PropertyDescriptorAdded, -1));
        }

        public int Count { get { return rows.Count; } }
        public UltraDataRow this[int index] { get { return rows[index]; } }

        internal int IndexOf(UltraDataRow row) { return rows.IndexOf(row); }

        /// <summary>Adds a row holding the columns' default values.</summary>
        public UltraDataRow Add()
        {
            var row = new UltraDataRow(this);
            rows.Add(row);
            RaiseListChanged(new ListChangedEventArgs(ListChangedType.ItemAdded, rows.Count - 1));
            return row;
        }

        public void RemoveAt(int index)
        {
            rows.RemoveAt(index);
            RaiseListChanged(new ListChangedEventArgs(ListChangedType.ItemDeleted, index));
        }

        public void Clear()
        {
            rows.Clear();
            RaiseListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        public IEnumerator<UltraDataRow> GetEnumerator() { return rows.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }

        // ITypedList: the band's columns, then its child bands as list properties.
        PropertyDescriptorCollection ITypedList.GetItemProperties(PropertyDescriptor[] listAccessors)
        {
            var band = Band;
            if (listAccessors != null)
                foreach (var pd in listAccessors)
                    if (pd is ChildBandDescriptor cb) band = cb.ChildBand;
            var props = new List<PropertyDescriptor>();
            foreach (var col in band.Columns) props.Add(new ColumnDescriptor(col));
            foreach (var child in band.ChildBands) props.Add(new ChildBandDescriptor(child));
            return new PropertyDescriptorCollection(props.ToArray());
        }

        string ITypedList.GetListName(PropertyDescriptor[] listAccessors) { return Band.Key; }

        private sealed class ColumnDescriptor : PropertyDescriptor
        {
            private readonly UltraDataColumn col;
            public ColumnDescriptor(UltraDataColumn col) : base(col.Key, null) { this.col = col; }
            public override Type ComponentType { get { return typeof(UltraDataRow); } }
            public override bool IsReadOnly { get { return col.ReadOnly == DefaultableBoolean.True; } }
            public override Type PropertyType { get { return col.DataType ?? typeof(object); } }
            public override object GetValue(object component) { return ((UltraDataRow)component).GetValue(col); }
            public override void SetValue(object component, object value) { ((UltraDataRow)component).SetValue(col, value); }
            public override bool CanResetValue(object component) { return false; }
            public override void ResetValue(object component) { }
            public override bool ShouldSerializeValue(object component) { return false; }
        }

        private sealed class ChildBandDescriptor : PropertyDescriptor
        {
            public readonly UltraDataBand ChildBand;
            public ChildBandDescriptor(UltraDataBand band) : base(band.Key, null) { ChildBand = band; }
            public override Type ComponentType { get { return typeof(UltraDataRow); } }
            public override bool IsReadOnly { get { return true; } }
            public override Type PropertyType { get { return typeof(UltraDataRowsCollection); } }
            public override object GetValue(object component) { return ((UltraDataRow)component).GetChildRows(ChildBand); }
            public override void SetValue(object component, object value) { throw new NotSupportedException(); }
            public override bool CanResetValue(object component) { return false; }
            public override void ResetValue(object component) { }
            public override bool ShouldSerializeValue(object component) { return false; }
        }

        // IList / IBindingList: what a binding needs; rows are added through Add().
        object IList.this[int index] { get { return rows[index]; } set { throw new NotSupportedException(); } }
        bool IList.IsReadOnly { get { return false; } }
        bool IList.IsFixedSize { get { return false; } }
        int IList.Add(object value) { throw new NotSupportedException(); }
        bool IList.Contains(object value) { return rows.Contains(value as UltraDataRow); }
        int IList.IndexOf(object value) { return rows.IndexOf(value as UltraDataRow); }
        void IList.Insert(int index, object value) { throw new NotSupportedException(); }
        void IList.Remove(object value)
        {
            int i = rows.IndexOf(value as UltraDataRow);
            if (i >= 0) RemoveAt(i);
        }
        bool ICollection.IsSynchronized { get { return false; } }
        object ICollection.SyncRoot { get { return this; } }
        void ICollection.CopyTo(Array array, int index) { ((ICollection)rows).CopyTo(array, index); }
        /// <summary>
        /// A bound grid cannot add rows through the binding: AllowNew is false, and AddNew and
        /// IList.Add throw, so rows come only from Add(). The Infragistics data source lets a grid
        /// add new rows.
        /// </summary>
        bool IBindingList.AllowNew { get { return false; } }
        bool IBindingList.AllowEdit { get { return true; } }
        bool IBindingList.AllowRemove { get { return true; } }
        bool IBindingList.SupportsChangeNotification { get { return true; } }
        bool IBindingList.SupportsSearching { get { return false; } }
        bool IBindingList.SupportsSorting { get { return false; } }
        bool IBindingList.IsSorted { get { return false; } }
        PropertyDescriptor IBindingList.SortProperty { get { return null; } }
        ListSortDirection IBindingList.SortDirection { get { return ListSortDirection.Ascending; } }
        object IBindingList.AddNew() { throw new NotSupportedException(); }
        void IBindingList.AddIndex(PropertyDescriptor property) { }
        void IBindingList.ApplySort(PropertyDescriptor property, ListSortDirection direction) { throw new NotSupportedException(); }
        int IBindingList.Find(PropertyDescriptor property, object key) { throw new NotSupportedException(); }
        void IBindingList.RemoveIndex(PropertyDescriptor property) { }
        void IBindingList.RemoveSort() { throw new NotSupportedException(); }
    }
}
