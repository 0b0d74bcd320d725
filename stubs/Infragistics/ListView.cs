// Stand-in for the Infragistics WinForms controls, which are not served: the list view with its
// items, sub-items, columns, sorting and selection event, on a WinForms ListView in details view.
// Own code written from the suite's forms.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinListView
{
    public enum UltraListViewStyle { List, Details, Icons, Tiles, Thumbnails }
    public enum SelectionType { Default, None, Single, Extended }
    public enum Sorting { None = 0, Ascending = 1, Descending = 2 }

    public class ItemSelectionChangedEventArgs : EventArgs { }
    public delegate void ItemSelectionChangedEventHandler(object sender, ItemSelectionChangedEventArgs e);

    public class UltraListViewColumnBase
    {
        private Sorting _sorting;
        internal UltraListView Owner;
        public string Key { get; set; }
        public string Text { get; set; }
        /// <summary>
        /// Width is read only when the columns are rebuilt, so setting it later leaves the shown
        /// column unchanged until the next rebuild; the real control resizes the column at once.
        /// </summary>
        public int Width { get; set; } = 100;
        public int VisiblePositionInDetailsView { get; set; }
        public DefaultableBoolean AllowMoving { get; set; }
        public DefaultableBoolean AllowSizing { get; set; }
        /// <summary>Sorts the items by this column's values.</summary>
        public Sorting Sorting { get => _sorting; set { _sorting = value; Owner?.SortBy(this); } }
    }

    public class UltraListViewMainColumn : UltraListViewColumnBase { }

    public class UltraListViewSubItemColumn : UltraListViewColumnBase
    {
        public UltraListViewSubItemColumn(string key) { Key = key; Text = key; }
    }

    public class UltraListViewSubItemColumnsCollection : IEnumerable
    {
        private readonly UltraListView _owner; internal readonly List<UltraListViewSubItemColumn> List = new List<UltraListViewSubItemColumn>();
        internal UltraListViewSubItemColumnsCollection(UltraListView owner) { _owner = owner; }
        public UltraListViewSubItemColumn this[int index] => List[index];
        public UltraListViewSubItemColumn this[string key] => List.First(c => c.Key == key);
        public int Count => List.Count;
        public void AddRange(UltraListViewSubItemColumn[] columns) { foreach (var c in columns) { c.Owner = _owner; List.Add(c); } _owner.Rebuild(); }
        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class UltraListViewSubItem
    {
        private object _value; internal UltraListViewItem Item;
        public object Value { get => _value; set { _value = value; Item?.Owner?.Rebuild(); } }
        public string Text => Convert.ToString(_value);
    }

    public class UltraListViewItem
    {
        internal UltraListView Owner; private object _value;
        internal readonly List<UltraListViewSubItem> SubItemList = new List<UltraListViewSubItem>();
        public UltraListViewItem(object key) { Key = Convert.ToString(key); _value = key; }
        public string Key { get; }
        /// <summary>What the main column shows.</summary>
        public object Value { get => _value; set { _value = value; Owner?.Rebuild(); } }
        public SubItemsCollection SubItems => new SubItemsCollection(this);

        public class SubItemsCollection
        {
            private readonly UltraListViewItem _item;
            internal SubItemsCollection(UltraListViewItem item) { _item = item; }
            public UltraListViewSubItem this[int index]
            {
                get { while (_item.SubItemList.Count <= index) _item.SubItemList.Add(new UltraListViewSubItem { Item = _item }); return _item.SubItemList[index]; }
            }
            public int Count => _item.SubItemList.Count;
        }
    }

    public class UltraListViewItemsCollection : IEnumerable
    {
        private readonly UltraListView _owner; internal readonly List<UltraListViewItem> List = new List<UltraListViewItem>();
        internal UltraListViewItemsCollection(UltraListView owner) { _owner = owner; }
        public UltraListViewItem this[int index] => List[index];
        public UltraListViewItem this[string key] => List.First(i => i.Key == key);
        public int Count => List.Count;
        public UltraListViewItem Add(UltraListViewItem item) { item.Owner = _owner; List.Add(item); _owner.Rebuild(); return item; }
        public void Clear() { List.Clear(); _owner.Rebuild(); }
        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class UltraListViewSelectedItemsCollection : IEnumerable
    {
        private readonly UltraListView _owner;
        internal UltraListViewSelectedItemsCollection(UltraListView owner) { _owner = owner; }
        private IEnumerable<UltraListViewItem> Items => _owner.Inner.SelectedItems.Cast<ListViewItem>().Select(i => (UltraListViewItem)i.Tag);
        public int Count => _owner.Inner.SelectedItems.Count;
        public UltraListViewItem this[int index] => Items.ElementAt(index);
        public void Add(UltraListViewItem item) { foreach (ListViewItem row in _owner.Inner.Items) if (row.Tag == item) row.Selected = true; }
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public class UltraListViewItemSettings
    {
        /// <summary>
        /// AllowEdit is never read, so items can't be edited in place here; in the real control
        /// True lets the user edit an item's text.
        /// </summary>
        public DefaultableBoolean AllowEdit { get; set; }
        public bool HideSelection { get; set; } = true;
        public SelectionType SelectionType { get; set; }
    }

    public class UltraListViewDetailsViewSettings
    {
        /// <summary>
        /// AllowColumnMoving and AllowColumnSizing are never read. Here columns can't be dragged to
        /// new places and can always be resized, whatever these say; the real control honours both.
        /// </summary>
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowColumnSizing { get; set; } = true;
        public bool FullRowSelect { get; set; }
        public Size ImageSize { get; set; }
        public string NullText { get; set; }
    }

    /// <summary>Items in rows and their sub-items in columns, placed by VisiblePositionInDetailsView; NullText shows while there are no items.</summary>
    public class UltraListView : Control, ISupportInitialize
    {
        internal readonly ListView Inner = new ListView { Dock = DockStyle.Fill, View = System.Windows.Forms.View.Details, MultiSelect = true };
        private readonly Label _nullText = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter, BackColor = SystemColors.Window };
        private UltraListViewColumnBase _sortedBy;

        public UltraListView()
        {
            Items = new UltraListViewItemsCollection(this);
            SubItemColumns = new UltraListViewSubItemColumnsCollection(this);
            MainColumn = new UltraListViewMainColumn { Owner = this };
            Inner.SelectedIndexChanged += (s, e) => ItemSelectionChanged?.Invoke(this, new ItemSelectionChangedEventArgs());
            Controls.Add(Inner); Controls.Add(_nullText);
            Rebuild();
        }

        public event ItemSelectionChangedEventHandler ItemSelectionChanged;
        public UltraListViewItemsCollection Items { get; }
        public UltraListViewSelectedItemsCollection SelectedItems => new UltraListViewSelectedItemsCollection(this);
        public UltraListViewSubItemColumnsCollection SubItemColumns { get; }
        public UltraListViewMainColumn MainColumn { get; }
        public UltraListViewItemSettings ItemSettings { get; } = new UltraListViewItemSettings();
        public UltraListViewDetailsViewSettings ViewSettingsDetails { get; } = new UltraListViewDetailsViewSettings();
        /// <summary>
        /// View is kept but never read: items always show in details view, whereas the real control
        /// draws them as a list, icons, tiles or thumbnails as this says.
        /// </summary>
        public UltraListViewStyle View { get; set; }

        internal void SortBy(UltraListViewColumnBase column) { _sortedBy = column; Rebuild(); }

        private object ValueIn(UltraListViewItem item, UltraListViewColumnBase column) =>
            column is UltraListViewSubItemColumn sub ? item.SubItems[SubItemColumns.List.IndexOf(sub)].Value : item.Value;

        internal void Rebuild()
        {
            var columns = new UltraListViewColumnBase[] { MainColumn }.Concat(SubItemColumns.List).OrderBy(c => c.VisiblePositionInDetailsView).ToList();
            var items = Items.List.AsEnumerable();
            if (_sortedBy != null && _sortedBy.Sorting != Sorting.None)
            {
                var keyed = items.OrderBy(i => ValueIn(i, _sortedBy) as IComparable, Comparer<IComparable>.Create((a, b) => a == null ? (b == null ? 0 : -1) : b == null ? 1 : a.CompareTo(b)));
                items = _sortedBy.Sorting == Sorting.Descending ? keyed.Reverse() : keyed;
            }
            var selected = SelectedItems.Cast<UltraListViewItem>().ToList();
            Inner.BeginUpdate();
            Inner.Columns.Clear(); Inner.Items.Clear();
            foreach (var c in columns) Inner.Columns.Add(c.Text ?? c.Key, c.Width);
            foreach (var item in items)
            {
                var row = new ListViewItem(columns.Select(c => Convert.ToString(ValueIn(item, c))).ToArray()) { Tag = item };
                Inner.Items.Add(row);
                row.Selected = selected.Contains(item);
            }
            Inner.EndUpdate();
            Inner.FullRowSelect = ViewSettingsDetails.FullRowSelect;
            Inner.HideSelection = ItemSettings.HideSelection;
            Inner.MultiSelect = ItemSettings.SelectionType != SelectionType.Single;
            _nullText.Text = ViewSettingsDetails.NullText;
            _nullText.Visible = Items.Count == 0 && !string.IsNullOrEmpty(ViewSettingsDetails.NullText);
            if (_nullText.Visible) _nullText.BringToFront(); else Inner.BringToFront();
        }

        public void BeginInit() { }
        public void EndInit() { Rebuild(); }
    }
}
