/*
 * Holds the reserved column names "__RowType" and "__RowWeight" as shared static strings.
 */
using System.Collections.Generic;//for list

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    class ColumnName
    {
        public ColumnName() { }

        public static string RowType = "__RowType";
        public static string RowWeight = "__RowWeight";
    }
}
