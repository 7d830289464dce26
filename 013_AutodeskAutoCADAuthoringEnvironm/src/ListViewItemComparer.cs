using System.Windows.Forms;
using System.Collections;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    #region List View Sorter & Comparer


    ///
    /// <summary>
    /// A class that implements the sorting interface to sort list view items
    /// </summary>
    ///
    internal class ListViewItemComparer : IComparer
    {
        /// <summary>
        /// Property <c>SortOrder</c>  gets or sets the sort order for list items
        /// </summary>
        public SortOrder SortOrder
        {
            get
            {
                return _order;
            }
            set
            {
                _order = value;
            }
        }

        /// <summary>
        /// Property <c>ColumnIndex</c> gets or sets the column index
        /// which needs be sorted
        /// </summary>
        public int ColumnIndex
        {
            get
            {
                return _column;
            }
            set
            {
                _column = value;
            }
        }


        /// <summary>
        /// a Compare method that just does string comparison
        /// of the coloumn in the list view items
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public int Compare(object x, object y)
        {
            string name1;
            string name2;
            // Items that are not ListViewItem throw InvalidCastException here, so the comparer
            // must only be used on a ListView's own items.
            ListViewItem item = (ListViewItem)x;
            // A column index outside the item's sub-items, including the default of -1, compares
            // as an empty string, so short rows sort ahead of filled ones in ascending order.
            if (_column >= 0 && _column < item.SubItems.Count)
                name1 = item.SubItems[_column].Text;
            else
                name1 = string.Empty;


            item = (ListViewItem)y;
            if (_column >= 0 && _column < item.SubItems.Count)
                name2 = item.SubItems[_column].Text;
            else
                name2 = string.Empty;


            // Any order other than Ascending, including None, sorts descending by swapping the
            // operands rather than negating the result.
            if (_order == SortOrder.Ascending)
            {
                // Ordinal comparison is case-sensitive, so "Zeta" sorts before "alpha".
                return (string.Compare(name1, name2, System.StringComparison.Ordinal));
            }
            else
            {
                return (string.Compare(name2, name1, System.StringComparison.Ordinal));
            }
        }

        private SortOrder _order;
        /// <summary>
        /// Starts at -1 so that, until a column is chosen, every item compares equal.
        /// </summary>
        private int       _column = -1;
    }
    #endregion
}
