/*
 * Two comparers order grid columns, one by on-screen position (DisplayIndex) and one by place in
 * the column collection (Index). Both rank null below any column and treat two nulls as equal, so
 * nulls in a sorted list end up at the front.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace ConDataGrid
{
    public class ColumnDisplayIndexComparer : IComparer<DataGridViewColumn>
    {
        public int Compare(DataGridViewColumn x, DataGridViewColumn y)
        {
            if(x == null)
            {
                if(y == null)
                {
                    return 0;
                }
                else
                {
                    return -1;
                }
            }
            else
            {
                if(y == null)
                {
                    return 1;
                }
                else
                {
                    // Subtraction gives the sign directly: DisplayIndex 2 against 5 returns -3, so
                    // x sorts first.
                    return x.DisplayIndex - y.DisplayIndex;
                }
            }
        }
    }

    public class ColumnIndexComparer : IComparer<DataGridViewColumn>
    {
        public int Compare(DataGridViewColumn x, DataGridViewColumn y)
        {
            if (x == null)
            {
                if (y == null)
                {
                    return 0;
                }
                else
                {
                    return -1;
                }
            }
            else
            {
                if (y == null)
                {
                    return 1;
                }
                else
                {
                    // Same rule as the display comparer but on collection Index, which stays put
                    // when the user drags columns into a new display order.
                    return x.Index - y.Index;
                }
            }
        }
    }
}
