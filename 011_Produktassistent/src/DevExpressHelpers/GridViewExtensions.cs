using DevExpress.XtraEditors;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Tile;

namespace DevExpressHelpers
{
    /// <summary>The row objects and tile elements that the grid events refer to.</summary>
    public static class GridViewExtensions
    {
        /// <summary>The newly focused row as T, or null when no row is focused or it is no T.</summary>
        public static T GetRowData<T>(this FocusedRowObjectChangedEventArgs e) where T : class
            => e.Row as T;

        /// <summary>The row of the drawn cell as T, or null.</summary>
        public static T GetRowData<T>(this RowCellCustomDrawEventArgs e) where T : class
            => e.Column?.View?.GetRow(e.RowHandle) as T;

        /// <summary>The row of the customized tile as T, or null.</summary>
        public static T GetObjectRow<T>(this TileViewItemCustomizeEventArgs e) where T : class
            => e.Item.View.GetRow(e.RowHandle) as T;

        /// <summary>The element of the customized tile that stands for the template element of this name.</summary>
        public static TileItemElement GetElementByName(this TileViewItemCustomizeEventArgs e, string name)
        {
            var index = e.Item.View.TileTemplate.IndexOf(e.Item.View.TileTemplate[name]);
            return index < 0 ? null : e.Item.Elements[index];
        }
    }
}
