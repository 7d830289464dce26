/*
 * Models one column of a lookup table, plus an ordered collection of such columns. A column is
 * either private, built from a bare name, or a lookup column tied to a parameter property through
 * a LookupColumnDescriptor. A lookup column opens the lookup action, its owning graph and the
 * parameter node in a read transaction. From these it reads the parameter name, the matching
 * property descriptor and, for input columns with a value set, the allowed values.
 * ValueToDisplayValue and DisplayValueToValue translate cell strings to and from shown text, using
 * constraint labels or RangeParser unit conversion for reals, and they and CanEdit give unmatched
 * and invertible rows, recognised through LookupTable, their own treatment.
 */
using System;
using System.Collections.Generic;//for list
using System.Text;
using System.Data;
using System.Globalization;
using System.Resources ;
using System.Threading;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using R = Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{

    internal class LookupColumn
    {

        /// <summary>
        /// Null for private columns; most members test it to choose between lookup and private
        /// behaviour.
        /// </summary>
        private LookupColumnDescriptor mColumnDesc;
        /// <summary>
        /// Set only when Initialize finds a property whose connection name matches; while null,
        /// ColumnDisplayName returns the stored column name.
        /// </summary>
        private BlockParameterPropertyDescriptor mPropertyDesc;
        private string msParameterName;
        private string msColumnName;
        private ColumnType mnColumnType;
        private bool mbVisible;
        private bool mbInvertibleEnabled;
        private Constraint mConstraint;

        //
        // Constructors

        internal static string FormatColumnName(LookupColumnDescriptor colDesc)
        {
            // Uses the descriptor's connectable id and connection name, so equal descriptors give
            // equal names.
            return FormatColumnName(colDesc.ConnectableId, colDesc.ConnectionName);
        }

        /// <summary>
        /// Joins id and connection name with a dot, e.g. id 5 and "Distance" give "5.Distance"; the
        /// collection's string indexer matches against names built this way.
        /// </summary>
        internal static string FormatColumnName(uint connectableId, string sConnectionName)
        {
            return String.Format("{0}.{1}", connectableId.ToString(), sConnectionName);
        }

        internal static string FormatColumnDisplayName(BlockParameterPropertyDescriptor desc)
        {
            string sDisplayName = desc.PropertyName;
            // An empty property name falls back to the connection name.
            if (sDisplayName.Length < 1)
            {
                sDisplayName = desc.ConnectionName;
            }

            return sDisplayName;
        }

        /// <summary>
        /// Private column: hidden, no descriptor, and no constraint values, so CanEdit returns
        /// false and ColumnName returns sColName unchanged.
        /// </summary>
        public LookupColumn(string sColName)
        {
            msParameterName = "";
            msColumnName = sColName;
            mnColumnType = ColumnType.Private;
            mbVisible = false;
            mConstraint = new Constraint();
            mbInvertibleEnabled = true;
        }

        public LookupColumn(LookupColumnDescriptor colDesc, ObjectId lookupActionId)
        {
            Initialize(colDesc, lookupActionId);
        }

        /// <summary>
        /// Builds a descriptor from the property, marked not invertible, then takes the same
        /// Initialize path as a supplied descriptor.
        /// </summary>
        internal LookupColumn(
            uint connectableId,
            BlockParameterPropertyDescriptor propDesc,
            bool bOutput,
            ObjectId lookupActionId
        )
        {

            LookupColumnDescriptor colDesc = new LookupColumnDescriptor();
            colDesc.ConnectableId = connectableId;
            colDesc.ConnectionName = propDesc.ConnectionName;
            colDesc.PropertyType = propDesc.PropertyType;
            colDesc.PropertyUnits = propDesc.UnitsType;
            colDesc.IsInvertible = false;
            colDesc.IsOutputColumn = bOutput;

            Initialize(colDesc, lookupActionId);
        }

        /// <summary>
        /// Defaults are set before the database is read, so a failure caught below leaves these
        /// values apart from the type and visibility it overrides.
        /// </summary>
        private void Initialize(LookupColumnDescriptor colDesc, ObjectId lookupActionId)
        {
            msParameterName = "";
            mColumnDesc = colDesc;
            msColumnName = FormatColumnName(colDesc.ConnectableId, colDesc.ConnectionName);
            mnColumnType = ColumnType.Lookup;
            mbVisible = true;
            mbInvertibleEnabled = true;

            mConstraint = new Constraint();
            try
            {
                BlockLookupAction action;

                Database db = lookupActionId.Database;
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    action = (BlockLookupAction)tr.GetObject(lookupActionId, OpenMode.ForRead);

                    // The lookup action's owner is opened and used as the evaluation graph that
                    // holds the parameter nodes.
                    DBObject dbo = tr.GetObject(action.OwnerId, OpenMode.ForRead);
                    EvalGraph graph = (EvalGraph)dbo;

                    // The node is disposed when the block ends; only values copied out of it are
                    // kept.
                    using (DBObject owner = graph.GetNode(colDesc.ConnectableId, OpenMode.ForRead, tr))
                    {
                        BlockParameter param = owner as BlockParameter;
                        // A node that is not a BlockParameter leaves the parameter name empty and
                        // no property descriptor, so no constraint is built.
                        if (param != null)
                        {
                            msParameterName = param.Name;

                            //find property description
                            foreach (BlockParameterPropertyDescriptor bppd in param.PropertyDescription)
                            {
                                // Properties are matched by the connection name the parameter
                                // reports for each property name; the first match wins.
                                string sConn = param.GetPropertyConnectionName(bppd.PropertyName);
                                if (colDesc.ConnectionName == sConn)
                                {
                                    mPropertyDesc = bppd;
                                    break;
                                }
                            }

                            //populate constraints
                            if ((mPropertyDesc != null) && (!mColumnDesc.IsOutputColumn) && mPropertyDesc.HasValueSet)
                            {
                                BlockFlipParameter bfp = owner as BlockFlipParameter;
                                CultureInfo cInfo = Thread.CurrentThread.CurrentCulture;
                                // Values are turned into text under the invariant culture so
                                // numbers such as one half become "0.5" regardless of locale; the
                                // previous culture is put back after the loop.
                                Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

                                foreach (object o in mPropertyDesc.ValueSetValues)
                                {
                                    string sDisplay;

                                    string sVal = o.ToString();
                                    if (bfp != null)
                                    {
                                        // Flip parameter values are unboxed as short; 1 gets the
                                        // flipped label and any other value the base label, while
                                        // the stored value stays the number's text.
                                        if ((short)o == 1)
                                        {
                                            sDisplay = bfp.FlippedStateLabel;
                                        }
                                        else
                                        {
                                            sDisplay = bfp.BaseStateLabel;
                                        }

                                        mConstraint.List.Add(new ConstraintValue(sVal, sDisplay));
                                    }
                                    else
                                    {
                                        // Real values keep their text as the stored value and get
                                        // a label converted for display from that text with the
                                        // property's units; other types use the text as label too.
                                        if (LookupColumnDescriptor.PropertyType == (short)DwgDataType.DwgReal)
                                        {
                                            RangeParser.CanonicalToSystemRange((int)LookupColumnDescriptor.PropertyUnits, sVal, out sDisplay);
                                        }
                                        else
                                        {
                                            sDisplay = sVal;
                                        }
                                        mConstraint.List.Add(new ConstraintValue(sVal, sDisplay));
                                    }
                                }
                                Thread.CurrentThread.CurrentCulture = cInfo;
                            }
                        }
                    }

                    // Committed after read-only access so the transaction ends normally.
                    tr.Commit();
                }

            }
            catch (R.Exception)
            {
                // Only AutoCAD runtime exceptions are caught; they mark the column invalid and
                // hidden instead of failing construction.
                mnColumnType = ColumnType.Invalid;
                mbVisible = false;
            }
        }


        //
        // Interfaces
        //
        public string ColumnName
        {
            get
            {
                // Recomputed from the current descriptor, so a descriptor set later through the
                // property changes the name.
                if (mColumnDesc != null)
                {
                    return FormatColumnName(mColumnDesc.ConnectableId, mColumnDesc.ConnectionName);
                }
                else
                {
                    return msColumnName;
                }
            }
        }

        public string ColumnDisplayName
        {
            get
            {
                if (mPropertyDesc == null)
                {
                    return msColumnName;
                }
                else
                {
                    return FormatColumnDisplayName(mPropertyDesc);
                }
            }
        }

        public bool Visible { get { return mbVisible; } }

        public LookupColumnDescriptor LookupColumnDescriptor
        {
            get { return mColumnDesc; }
            set { mColumnDesc = value; }
        }
        public BlockParameterPropertyDescriptor BlockParameterPropertyDescriptor
        {
            get { return mPropertyDesc; }
        }

        public ColumnType ColumnType
        {
            get { return mnColumnType; }
            set { mnColumnType = value; }
        }

        public bool InvertibleEnabled
        {
            get { return mbInvertibleEnabled; }
            // The setter also writes the flag into the descriptor's IsInvertible when a descriptor
            // exists.
            set
            {
                mbInvertibleEnabled = value;
                if (mColumnDesc != null) mColumnDesc.IsInvertible = mbInvertibleEnabled;
            }
        }

        /// <summary>
        /// True only when the constraint list is non-empty.
        /// </summary>
        public bool HasConstraint { get { return (mConstraint.ConstraintType != Constraint.Type.None); } }

        public Constraint Constraint { get { return mConstraint; } }

        /// <summary>
        /// Private columns are never editable. Output columns on the invertible row are editable
        /// only while InvertibleEnabled is true. Input columns are not editable on unmatched or
        /// invertible rows. Everything else is editable.
        /// </summary>
        public bool CanEdit(DataRow dr)
        {
            if (mColumnDesc == null)
            {
                return false;
            }

            //disallow editing the invertible state 
            if (mColumnDesc.IsOutputColumn && LookupTable.IsInvertibleRow(dr) && !InvertibleEnabled)
            {
                return false;
            }

            //disallow editing input* , output* rows
            if (!mColumnDesc.IsOutputColumn)
            {
                if (LookupTable.IsUnmatchedRow(dr) || LookupTable.IsInvertibleRow(dr))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Checks in order: an unmatched row in an input column shows the "InputUnmatched"
        /// resource; an invertible row in an output column shows text chosen by IsInvertible;
        /// otherwise a non-null value is mapped to a constraint label or, for reals, converted for
        /// display.
        /// </summary>
        public object ValueToDisplayValue(object obj, DataRow dr)
        {
            if (mColumnDesc != null && !mColumnDesc.IsOutputColumn && LookupTable.IsUnmatchedRow(dr))
            {
                obj = LocalResources.GetString("InputUnmatched");
            }
            else if (mColumnDesc != null && mColumnDesc.IsOutputColumn && LookupTable.IsInvertibleRow(dr))
            {
                if (mColumnDesc.IsInvertible)
                {
                    obj = LocalResources.GetString("OutputInvertible");
                }
                else
                {
                    obj = LocalResources.GetString("OutputNotInvertible");
                }
            }
            else
            {
                if (obj != null && obj != DBNull.Value)
                {
                    if ((HasConstraint) && mConstraint.HasList)
                    {
                        CultureInfo cInfo = Thread.CurrentThread.CurrentCulture;
                        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

                        // Reals are compared numerically within FuzzEqual's tolerance, so
                        // "1.0000005" finds the entry stored as "1"; other types must equal the
                        // stored value.
                        foreach (ConstraintValue cv in mConstraint.List)
                        {
                            if (mColumnDesc.PropertyType == (short)DwgDataType.DwgReal)
                            {
                                // For real columns the cell value is expected to be a string; an
                                // empty string skips the comparison.
                                string sObj = (string)obj;
                                if (sObj.Length > 0)
                                {
                                    double fObj = Convert.ToDouble(sObj);
                                    double fCV = Convert.ToDouble(cv.Value);
                                    if (Util.FuzzEqual(fObj, fCV)) //for this row?
                                    {
                                        // The saved culture is restored before each early return
                                        // as well as after the loop.
                                        Thread.CurrentThread.CurrentCulture = cInfo;
                                        return cv.DisplayName;
                                    }
                                }
                            }
                            else
                            {
                                if (obj.Equals(cv.Value)) //for this row?
                                {
                                    Thread.CurrentThread.CurrentCulture = cInfo;
                                    return cv.DisplayName;
                                }
                            }
                        }

                        Thread.CurrentThread.CurrentCulture = cInfo;
                    }

                    // Reached when no label matched or there is no constraint; real values are
                    // then converted from their stored text for display.
                    if (mColumnDesc != null && mColumnDesc.PropertyType == (short)DwgDataType.DwgReal)
                    {
                        string sDispVal;
                        RangeParser.CanonicalToSystemRange((int)mColumnDesc.PropertyUnits, (string)obj, out sDispVal);
                        obj = sDispVal;
                    }
                }
            }

            return obj;
        }

        /// <summary>
        /// Reverse of ValueToDisplayValue. Null and DBNull pass through unchanged, and any other
        /// input is treated as a string. Reals are converted back with the property's units even
        /// when a constraint exists, and text that converts to blank gives null. With a constraint
        /// list, the last entry whose label equals the text wins, and no match gives null. Any
        /// other text is returned as is.
        /// </summary>
        public object DisplayValueToValue(object displayVal)
        {
            if (displayVal == null || displayVal == DBNull.Value)
            {
                return displayVal;
            }

            string sDisplayVal = (string)displayVal;
            object obj = null;

            if (LookupColumnDescriptor.PropertyType == (short)DwgDataType.DwgReal)
            {
                string sVal;
                RangeParser.SystemRangeToCanonical((int)LookupColumnDescriptor.PropertyUnits, sDisplayVal, out sVal);
                if (sVal.Trim().Length > 0)
                {
                    obj = sVal;
                }
            }
            else if (HasConstraint && mConstraint.HasList)
            {
                foreach (ConstraintValue cv in mConstraint.List)
                {
                    if (cv.DisplayName == sDisplayVal)
                    {
                        obj = cv.Value;
                    }
                }
            }
            else
            {
                obj = sDisplayVal;
            }

            return obj;
        }
    }

    /// <summary>
    /// Ordered list of LookupColumn objects backed by an ArrayList, with lookup by position or by
    /// column name.
    /// </summary>
    internal class LookupColumnCollection : System.Collections.ICollection
    {

        private System.Collections.ArrayList mArray;

        //
        // Constructors
        //
        public LookupColumnCollection()
        {
            mArray = new System.Collections.ArrayList();
        }

        //
        // Properties
        //
        public int Count { get { return mArray.Count; } }

        /// <summary>
        /// Throws on an empty collection, since it reads index -1.
        /// </summary>
        public LookupColumn Last { get { return (LookupColumn)mArray[mArray.Count - 1]; } }

        //
        // ICollection implementation
        //
        public bool IsSynchronized { get { return mArray.IsSynchronized; } }


        public object SyncRoot { get { return mArray.SyncRoot; } }


        //
        // Public methods
        //

        public bool Exists(LookupColumn lc)
        {
            // Compares references, so a different column with the same name is not found.
            foreach (object o in mArray)
            {
                if (o == lc)
                {
                    return true;
                }
            }
            return false;
        }

        public void CopyTo(System.Array ary, int nIndex)
        {
            mArray.CopyTo(ary, nIndex);
        }

        public void Clear()
        {
            mArray.Clear();
        }

        public void Add(LookupColumn child)
        {
            mArray.Add(child);
        }

        public void Remove(LookupColumn child)
        {
            // Removes only the first occurrence, and does nothing if the column is absent.
            mArray.Remove(child);
        }

        public void RemoveAt(int nIndex)
        {
            mArray.RemoveAt(nIndex);
        }

        //
        // Protected methods
        //
        protected void Reset()
        {
            Clear();
        }

        //
        // IEnumerator override
        //
        private class Enumerator : System.Collections.IEnumerator
        {

            private LookupColumnCollection mCollection;
            /// <summary>
            /// Starts before the first item; MoveNext must be called before Current.
            /// </summary>
            private int mnPosition = -1;

            public Enumerator(LookupColumnCollection rcc)
            {
                mCollection = rcc;
            }

            public bool MoveNext()
            {
                // Reads the live list on every step, so additions or removals during enumeration
                // are not detected and change what is visited.
                if (mnPosition < mCollection.mArray.Count - 1)
                {
                    mnPosition++;
                    return true;
                }
                else
                {
                    return false;
                }
            }

            public void Reset()
            {
                mnPosition = -1;
            }

            /// <summary>
            /// Reading before the first MoveNext, or after it returns false, indexes outside the
            /// list and throws.
            /// </summary>
            public object Current { get { return mCollection.mArray[mnPosition]; } }

        }

        //
        // IEnumerable override
        //
        public System.Collections.IEnumerator GetEnumerator()
        {
            return new Enumerator(this);
        }

        //
        // Indexers
        //
        public LookupColumn this[int nIndex]
        {
            get { return (LookupColumn)mArray[nIndex]; }
        }

        public LookupColumn this[string sColName]
        {
            get
            {
                // Linear search by ColumnName returning the first match; a missing name throws
                // ArgumentException rather than returning null.
                foreach (LookupColumn lc in mArray)
                {
                    if (lc.ColumnName == sColName)
                    {
                        return lc;
                    }
                }
                throw new System.ArgumentException(); // not found
            }
        }
    }

}
