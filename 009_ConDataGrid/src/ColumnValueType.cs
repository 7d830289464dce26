/*
 * Lists the value kinds a column can hold: text, numbers, date-time, binary.
 */
using System;
using System.Windows.Forms;

namespace ConDataGrid
{
    public enum ColumnValueType
    {
        Text,
        Numeric,
        DateTime,
        Binary
    }
}
