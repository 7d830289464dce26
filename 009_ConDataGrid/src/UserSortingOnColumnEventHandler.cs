/*
 * Declares the handler signature for a user sort request on a column.
 */
namespace ConDataGrid
{
    #region 事件定义
    public delegate void UserSortingOnColumnEventHandler(object sender, UserSortingOnColumnEventArgs e);
    #endregion
}
