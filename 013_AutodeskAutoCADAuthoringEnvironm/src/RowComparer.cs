/*
 * Orders DataRows of a LookupTable by one named column, through the non-generic IComparer
 * interface. Null or DBNull values sort before any other value and equal each other. Columns
 * backed by a lookup descriptor hold strings, compared numerically for real properties and
 * ordinally otherwise. Other columns are compared by the DataColumn's type: int numerically,
 * string ordinally, and any other type counts as equal.
 */
using System;
using System.Collections.Generic;//for list
using System.Data;

using Autodesk.AutoCAD.Internal.DatabaseServices;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    class RowComparer : System.Collections.IComparer
    {
        LookupTable mLookupTable;
        string msSortColumn;

        public RowComparer(LookupTable dt, string sSortColumn)
        {
            mLookupTable = dt;
            msSortColumn = sSortColumn;
        }

        public int Compare(object x, object y)
        {
            System.Data.DataRow drx, dry;
            object xVal, yVal;
            int nCompareVal;

            try
            {
                drx = (DataRow)x;
                dry = (DataRow)y;

                xVal = drx[msSortColumn];
                yVal = dry[msSortColumn];

                if (Util.IsNull(xVal) && Util.IsNull(yVal))
                {
                    nCompareVal = 0;
                }
                else if (Util.IsNull(xVal))
                {
                    nCompareVal = -1;
                }
                else if (Util.IsNull(yVal))
                {
                    nCompareVal = 1;
                }
                else
                {
                    // Reached only when both values are non-null; the name must belong to a lookup
                    // column or the collection indexer throws ArgumentException.
                    LookupColumn lc = mLookupTable.LookupColumns[msSortColumn];
                    if (lc.LookupColumnDescriptor != null)
                    {

                        DwgDataType valType = (DwgDataType)lc.LookupColumnDescriptor.PropertyType;

                        string lhs = xVal as string;
                        string rhs = yVal as string;
                        // If either value is not a string the two count as equal.
                        if (lhs == null || rhs == null)
                        {
                            nCompareVal = 0;
                        }
                        else if (valType == DwgDataType.DwgReal)
                        {
                            // An empty string is compared ordinally, so it sorts before any
                            // non-empty text.
                            if (lhs.Length < 1 || rhs.Length < 1)
                            {
                                nCompareVal = String.Compare(lhs, rhs, StringComparison.Ordinal);
                            }
                            else
                            {
                                try
                                {
                                    double lhsD = Convert.ToDouble(lhs);
                                    double rhsD = Convert.ToDouble(rhs);
                                    // Numeric order differs from text order: "2.5" against "10"
                                    // gives -1 here, where an ordinal compare would give 1.
                                    nCompareVal = lhsD < rhsD ? -1 : (lhsD > rhsD) ? 1 : 0;
                                }
                                catch (FormatException)
                                {
                                    // Text that does not parse as a number counts as equal instead
                                    // of stopping the sort.
                                    nCompareVal = 0;
                                }

                            }
                        }
                        else
                        {
                            nCompareVal = String.Compare(lhs, rhs, StringComparison.Ordinal);
                        }
                    }
                    else
                    {
                        DataColumn dc = mLookupTable.Columns[msSortColumn];
                        if (dc.DataType == typeof(int))
                        {
                            // Unboxes directly, so a value of any other boxed type throws
                            // InvalidCastException.
                            int lhs = (int)xVal;
                            int rhs = (int)yVal;
                            nCompareVal = lhs < rhs ? -1 : (lhs > rhs) ? 1 : 0;
                        }
                        else if (dc.DataType == typeof(string))
                        {
                            string lhs = xVal as string;
                            string rhs = yVal as string;

                            nCompareVal = String.Compare(lhs, rhs, StringComparison.Ordinal);
                        }
                        else
                        {
                            nCompareVal = 0;
                        }
                    }
                }
            }
            catch (Exception)
            {
                // Rethrows unchanged, so cast and lookup errors reach the sort's caller.
                throw;
            }

            return nCompareVal;
        }
    }
}
