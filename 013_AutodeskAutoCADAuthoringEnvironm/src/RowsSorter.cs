using System;
using System.Collections;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    /// <summary>
    /// Simple wrapper class over IComparer interface, to support sorting bpt rows.
    /// </summary>
    internal class RowsSorter : System.Collections.IComparer
    {
        #region fields
        /// <summary>
        /// the associated bpt 
        /// </summary>
        private BlockPropertiesTable mTable;
        #endregion

        #region Constructor
        /// <summary>
        /// Create sorter based on a lookup table
        /// </summary>
        /// <param name="table">the BlockPropertiesTable owner of the rows to be sorted</param>
        public RowsSorter(BlockPropertiesTable table)
        {
            mTable = table;
        }
        #endregion

        #region IComparer Members
        /// <summary>
        /// Comparison function for 2 rows, using their index in the BlockPropertiesTable.
        /// </summary>
        /// <param name="x">first row to compare</param>
        /// <param name="y">second row to compare</param>
        /// <returns>
        /// Returns 0 if the two objects are equal, -1 if x is less than y (x.index < y.index) 
        /// or 1 if x is greater than y (x.index > y.index)
        /// </returns>
        public int Compare(Object x, Object y)
        {
            // The casts assume both items are DataGridViewRow objects whose Tag holds a
            // BlockPropertiesTableRow; any other item throws InvalidCastException.
            DataGridViewRow rowX = (DataGridViewRow)x;
            DataGridViewRow rowY = (DataGridViewRow)y;
            BlockPropertiesTableRow bptRowX = (BlockPropertiesTableRow)rowX.Tag;
            BlockPropertiesTableRow bptRowY = (BlockPropertiesTableRow)rowY.Tag;
            // Sorts rows into their order in the lookup table. The subtraction gives any negative,
            // zero or positive number rather than just -1, 0 or 1; for example index 2 against
            // index 5 returns -3.
            return mTable.Rows.GetIndex(bptRowX) - mTable.Rows.GetIndex(bptRowY);
        }
        #endregion
    }
}
