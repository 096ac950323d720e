// Stand-in for the Infragistics data source (not served by any registry): rows of values in bands of
// columns, each row holding one row collection per child band. Values are converted to the
// column's DataType; an unset value is DBNull. Every change is reported to the bound grid.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace Infragistics.Win
{
    /// <summary>Stand-in helper: a list that the designer fills with AddRange.</summary>
    public class ItemList<T> : IEnumerable<T>
    {
        protected readonly List<T> items = new List<T>();
        public int Count { get { return items.Count; } }
        public T this[int index] { get { return items[index]; } }
        public int IndexOf(T item) { return items.IndexOf(item); }
        public virtual void AddRange(T[] range) { items.AddRange(range); }
        public IEnumerator<T> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    public class ValueListItem
    {
        public object DataValue { get; set; }
        public string DisplayText { get; set; }
    }

    public class ValueListItemsCollection : ItemList<ValueListItem>
    {
        public ValueListItem Add(object dataValue) { return Add(dataValue, Convert.ToString(dataValue)); }

        public ValueListItem Add(object dataValue, string displayText)
        {
            var item = new ValueListItem { DataValue = dataValue, DisplayText = displayText };
            items.Add(item);
            return item;
        }

        internal int Find(object value) { return items.FindIndex(i => Convert.ToString(i.DataValue) == Convert.ToString(value)); }
    }

    public class ValueList
    {
        public ValueListItemsCollection ValueListItems { get; } = new ValueListItemsCollection();
    }
}

namespace Infragistics.Win.UltraWinDataSource
{
    public class UltraDataColumn
    {
        public UltraDataColumn(string key) { Key = key; DataType = typeof(string); }
        public string Key { get; set; }
        public Type DataType { get; set; }
    }

    public class UltraDataColumnsCollection : ItemList<UltraDataColumn>
    {
        internal int IndexOf(string key) { return items.FindIndex(c => c.Key == key); }
    }

    public class UltraDataBandsCollection : ItemList<UltraDataBand> { }

    public class UltraDataBand
    {
        public UltraDataBand(string key) { Key = key; }
        public string Key { get; set; }
        public UltraDataColumnsCollection Columns { get; } = new UltraDataColumnsCollection();
        public UltraDataBandsCollection ChildBands { get; } = new UltraDataBandsCollection();
    }

    public class UltraDataRow
    {
        private readonly object[] values;
        private readonly List<UltraDataRowsCollection> children;
        internal object GridRow;

        internal UltraDataRow(UltraDataRowsCollection owner)
        {
            ParentCollection = owner;
            values = Enumerable.Repeat<object>(DBNull.Value, owner.Band.Columns.Count).ToArray();
            children = owner.Band.ChildBands.Select(b => new UltraDataRowsCollection(owner.Source, b, this)).ToList();
        }

        public UltraDataRowsCollection ParentCollection { get; }
        public UltraDataBand Band { get { return ParentCollection.Band; } }
        public UltraDataRow ParentRow { get { return ParentCollection.ParentRow; } }
        /// <summary>Position in its collection; -1 once removed.</summary>
        public int Index { get { return ParentCollection.IndexOf(this); } }

        public UltraDataRowsCollection GetChildRows(int bandIndex) { return children[bandIndex]; }

        public object this[int column]
        {
            get { return values[column]; }
            set
            {
                Type type = Band.Columns[column].DataType;
                values[column] = value == null || value is DBNull ? DBNull.Value
                    : type.IsInstanceOfType(value) ? value : Convert.ChangeType(value, type);
                ParentCollection.Source.OnChanged();
            }
        }

        public object this[string key]
        {
            get { return this[Column(key)]; }
            set { this[Column(key)] = value; }
        }

        internal int Column(string key)
        {
            int i = Band.Columns.IndexOf(key);
            if (i < 0) throw new ArgumentException("Key not found: " + key);
            return i;
        }
    }

    public class UltraDataRowsCollection : IEnumerable<UltraDataRow>
    {
        private readonly List<UltraDataRow> rows = new List<UltraDataRow>();

        internal UltraDataRowsCollection(UltraDataSource source, UltraDataBand band, UltraDataRow parentRow)
        {
            Source = source;
            Band = band;
            ParentRow = parentRow;
        }

        internal UltraDataSource Source { get; }
        public UltraDataBand Band { get; }
        public UltraDataRow ParentRow { get; }
        public int Count { get { return rows.Count; } }
        public UltraDataRow this[int index] { get { return rows[index]; } }
        internal int IndexOf(UltraDataRow row) { return rows.IndexOf(row); }

        /// <summary>Adds empty rows at the end or removes rows from the end.</summary>
        public void SetCount(int count)
        {
            if (count < rows.Count) rows.RemoveRange(count, rows.Count - count);
            while (rows.Count < count) rows.Add(new UltraDataRow(this));
            Source.OnChanged();
        }

        public void RemoveAt(int index)
        {
            rows.RemoveAt(index);
            Source.OnChanged();
        }

        public IEnumerator<UltraDataRow> GetEnumerator() { return rows.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return rows.GetEnumerator(); }
    }

    public class UltraDataSource : Component, ISupportInitialize
    {
        public UltraDataSource()
        {
            Band = new UltraDataBand("Band 0");
            Rows = new UltraDataRowsCollection(this, Band, null);
        }

        public UltraDataBand Band { get; }
        public UltraDataRowsCollection Rows { get; }
        internal event EventHandler Changed;
        internal void OnChanged() { Changed?.Invoke(this, EventArgs.Empty); }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
