/*
 * Declares the handler type and the set of causes for a change in the horizontal scroll bar's
 * range, grouped into setup and resize causes, column changes, and row-header width changes.
 */
using System.Windows.Forms;

namespace ConDataGrid
{
    #region 事件定义
    internal delegate void HScrollBarRangeChangedEventHandler(object sender, HScrollBarRangeChangedEventArgs e);
    #endregion

    #region 枚举定义
    internal enum HScrollBarRangeChangedReason
    {
        InitScrollBars,
        ClientSizeChanged,

        // columns 
        ColumnWidthChanged,
        ColumnDividerWidthChanged,
        ColumnIndexChanged,
        ColumnVisibled,
        ColumnUnvisibled,
        ColumnFrozen,
        ColumnUnfrozen,
        ColumnInDefaultState,

        // row
        RowHeadersWidthChanged,
    }
    #endregion
}
