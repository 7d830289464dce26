/*
 * Keeps an editable copy of a block lookup action's lookup table as a DataTable. Each lookup
 * column becomes a hidden string DataColumn, plus two internal int columns that tag every row with
 * its type and weight. Load reads the flat cell array and column descriptors from the database in
 * one transaction, builds the columns and data rows, then appends the special Unmatched,
 * DefaultNew and Invertible rows. Save and the validation helpers go back the other way:
 * SaveColumns picks descriptors and SaveRows flattens the non-deleted Data rows into a row-major
 * array, which is passed to SetLookupTable or to BlockLookupAction's static checks. ColumnChanged
 * and RowDeleted handlers recompute which output columns may be invertible, except while
 * mbUpdating is set during Load and Sort.
 */
using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

using DwgDataType = Autodesk.AutoCAD.Internal.DatabaseServices.DwgDataType;
using LookupColumnDescriptor = Autodesk.AutoCAD.Internal.DatabaseServices.LookupColumnDescriptor;
using LookupColumnDescriptorCollection = Autodesk.AutoCAD.Internal.DatabaseServices.LookupColumnDescriptorCollection;
using BlockLookupAction = Autodesk.AutoCAD.Internal.DatabaseServices.BlockLookupAction;
using ActionRecorderState = Autodesk.AutoCAD.Internal.DatabaseServices.ActionRecorderState;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    /// <summary>
    /// The RowType cell decides each row's role: only Data rows are written as lookup rows, the
    /// Unmatched row supplies the output columns' unmatched values, and DefaultNew, New and
    /// Invertible rows are never written as cells by SaveRows.
    /// </summary>
    internal class LookupTable : System.Data.DataTable
    {
        /// <summary>
        /// Id of the BlockLookupAction that Load reads and Save writes; its Database also supplies
        /// the transaction manager for both.
        /// </summary>
        private ObjectId mLookupActionId;
        /// <summary>
        /// Kept in the same order as the DataTable's Columns, so one index addresses both;
        /// DeleteColumn removes the same index from each, and GetColumnIndex results are used
        /// against this list. It also holds entries for the internal RowType and RowWeight columns.
        /// </summary>
        private LookupColumnCollection mLookupColumns;
        /// <summary>
        /// While true, the ColumnChanged and RowDeleted handlers return at once, so bulk cell
        /// writes in Load and Sort do not recompute invertibility on every write.
        /// </summary>
        private bool mbUpdating;
        /// <summary>
        /// Next weight to give a Data or New row, starting at 1. LoadRows, Sort and OrderRowWeights
        /// reset it, and AddNewRow takes from it when promoting the DefaultNew row.
        /// </summary>
        private int mnNextDataRowWeight;

        /// <summary>
        /// Leaves mLookupColumns unset and attaches no event handlers, so an instance made this way
        /// only supports plain DataTable use.
        /// </summary>
        public LookupTable()
        {
            mbUpdating = false;
            mnNextDataRowWeight = 1;
        }
        
        /// <summary>
        /// The handlers are attached here so that cell edits and row deletions keep each column's
        /// InvertibleEnabled flag current.
        /// </summary>
        public LookupTable(ObjectId lookupActionId)
        {
            mLookupActionId = lookupActionId;
            mLookupColumns = new LookupColumnCollection();
            mbUpdating = false;
            mnNextDataRowWeight = 1;
            ColumnChanged += new DataColumnChangeEventHandler(LookupTable_ColumnChanged);
            RowDeleted += new DataRowChangeEventHandler(LookupTable_RowDeleted);
        }

        #region Properties
        public ObjectId LookupActionId
        {
            get
            {
                return mLookupActionId;
            }
        }
        public LookupColumnCollection LookupColumns
        {
            get
            {
                return mLookupColumns;
            }
        }

        #endregion

        #region Public Functions
        public int GetOutputColumnCount()
        {
            return GetColumnCount(true);
        }
        public int GetInputColumnCount()
        {
            return GetColumnCount(false);
        }
        /// <summary>
        /// Only columns of type Lookup count, so the internal RowType and RowWeight columns are
        /// never included. Example: two input columns, one output column and the two internal
        /// columns give 1 for true and 2 for false.
        /// </summary>
        public int GetColumnCount(bool bOutput)
        {
            int nCount = 0;
            foreach (LookupColumn lc in mLookupColumns)
            {
                if (lc.ColumnType == ColumnType.Lookup)
                {
                    if ((bOutput && lc.LookupColumnDescriptor.IsOutputColumn) ||
                        (!bOutput && !lc.LookupColumnDescriptor.IsOutputColumn))
                    {
                        nCount++;
                    }
                }
            }

            return nCount;
        }

        /// <summary>
        /// Counts non-deleted rows tagged Data; DefaultNew, New, Unmatched and Invertible rows are
        /// excluded. Deleted rows are skipped before their cells are read, because reading a
        /// deleted DataRow's current values throws.
        /// </summary>
        private int GetDataRowCount()
        {
            int nCount = 0;
            foreach (DataRow dr in Rows)
            {
                if (dr.RowState != DataRowState.Deleted &&
                    (RowType)dr[ColumnName.RowType] == RowType.Data)
                {
                    nCount++;
                }
            }

            return nCount;
        }

        /// <summary>
        /// The handlers stay quiet for the whole load, and invertibility is worked out once at the
        /// end.
        /// </summary>
        public void Load()
        {
            mbUpdating = true;

            Array table = null;
            LookupColumnDescriptorCollection colDescCol = null;
            int nRows = 0;
            int nCols = 0;

            using (Transaction txn =
                mLookupActionId.Database.TransactionManager.StartTransaction())
            {
                BlockLookupAction blkLkAct =
                    (BlockLookupAction)txn.GetObject(mLookupActionId, OpenMode.ForRead);

                // The table comes back as one flat array; LoadRows reads it row-major with nCols
                // as the row length.
                blkLkAct.GetLookupTable(ref table, ref colDescCol);

                nRows = blkLkAct.NumberOfRows;
                // The row length is inputs plus outputs, and it must match the number of
                // descriptors, because LoadRows indexes colDescCol by the same column index.
                nCols = blkLkAct.NumberOfInputColumns + blkLkAct.NumberOfOutputColumns;

                txn.Commit();
            }

            // Columns must exist before rows can be filled. The Unmatched row is added before
            // AddNewRow so that the DefaultNew row is inserted just in front of it, and the
            // Invertible row goes last.
            LoadColumns(colDescCol);
            LoadRows(table, colDescCol, nRows, nCols);
            AddUnmatchedRow(colDescCol);
            AddNewRow();
            AddInvertibleRow(colDescCol);
            UpdateInvertibleEnabled();
            mbUpdating = false;
        }

        /// <summary>
        /// With no explicit order, descriptors follow mLookupColumns and rows follow the table's
        /// current row order.
        /// </summary>
        public bool Save()
        {
            return Save(null, null);
        }

        /// <summary>
        /// rowOrder holds DataRow objects and colOrder holds LookupColumn objects; each is placed
        /// first, and everything else is appended in table order. The method returns true whenever
        /// it completes, and any database failure leaves as an exception.
        /// </summary>
        public bool Save(ArrayList rowOrder, ArrayList colOrder)
        {
            //
            // Populate list of rows/cells and column desciptors in appropriate order.
            //
            ArrayList table = new ArrayList();
            LookupColumnDescriptorCollection colDescCol =
                new LookupColumnDescriptorCollection();
            // Columns come before rows because SaveRows reads one cell per descriptor in
            // colDescCol and also writes each output descriptor's UnmatchedValue from the
            // Unmatched row.
            SaveColumns(colDescCol, colOrder);
            SaveRows(table, colDescCol, rowOrder);

            //
            // Save to Database
            //
            using (Transaction txn =
                mLookupActionId.Database.TransactionManager.StartTransaction())
            {
                BlockLookupAction blkLkAct =
                    (BlockLookupAction)txn.GetObject(mLookupActionId, OpenMode.ForWrite);

                // The table is handed over as an object[] whose length is data rows times
                // descriptors.
                blkLkAct.SetLookupTable(table.ToArray(typeof(object)), colDescCol);

                txn.Commit();
            }

            return true;
        }

        /// <summary>
        /// Any non-singleton range in the input columns turns invertibility off for every column.
        /// Without ranges, each column is judged on its own.
        /// </summary>
        private void UpdateInvertibleEnabled()
        {
            bool bHasRanges = HasRanges();

            foreach (LookupColumn lc in mLookupColumns)
            {
                if (bHasRanges)
                {
                    lc.InvertibleEnabled = false;
                }
                else
                {
                    UpdateInvertibleEnabled(lc);
                }
            }
        }

        /// <summary>
        /// Only output lookup columns are changed here; any other column keeps its current flag. An
        /// output column can be invertible only when at least one data row exists and the column
        /// has neither duplicate nor null values.
        /// </summary>
        private void UpdateInvertibleEnabled(LookupColumn lc)
        {
            if (lc.ColumnType == ColumnType.Lookup && lc.LookupColumnDescriptor.IsOutputColumn)
            {
                int nDataRowCount = GetDataRowCount();
                lc.InvertibleEnabled = ((nDataRowCount > 0) &&
                                        (!HasDuplicatesInLookupColumn(lc)) &&
                                        (!HasNullsInLookupColumn(lc)));
            }
        }

        /// <summary>
        /// Looks the column up by case-insensitive name through GetColumn.
        /// </summary>
        private bool HasDuplicatesInLookupColumn(string sColName)
        {
            return HasDuplicatesInLookupColumn(GetColumn(sColName));
        }

        /// <summary>
        /// Builds a one-column table from just this output column across all data rows, so the
        /// duplicate check runs on column 0 of that table.
        /// </summary>
        private bool HasDuplicatesInLookupColumn(LookupColumn lc)
        {
            if (lc.ColumnType != ColumnType.Lookup || !lc.LookupColumnDescriptor.IsOutputColumn)
            {
                return false;
            }

            ArrayList table = new ArrayList();
            LookupColumnDescriptorCollection colDescCol =
                new LookupColumnDescriptorCollection();
            SaveColumns(colDescCol, null, lc.ColumnName);
            SaveRows(table, colDescCol);

            Array failedIndices;
            return BlockLookupAction.DuplicateCellsInLookupColumn(
                table.ToArray(typeof(object)), colDescCol, 0, out failedIndices);
        }

        /// <summary>
        /// With no input columns there is nothing to hold a range, so false is returned without
        /// building a table.
        /// </summary>
        private bool HasRanges()
        {
            if (GetColumnCount(false) < 1)
            {
                return false;
            }

            ArrayList table = new ArrayList();
            LookupColumnDescriptorCollection colDescCol =
                new LookupColumnDescriptorCollection();
            // Only input descriptors are passed on (nInputOrOutput 0), so the range check sees a
            // table of input cells alone.
            SaveColumns(colDescCol, false);
            SaveRows(table, colDescCol);

            Array failedIndices;
            return BlockLookupAction.NonSingletonRangeInInputColumns(
                table.ToArray(typeof(object)), colDescCol, out failedIndices);
        }

        /// <summary>
        /// Looks the column up by case-insensitive name through GetColumn.
        /// </summary>
        private bool HasNullsInLookupColumn(string sColName)
        {
            return HasNullsInLookupColumn(GetColumn(sColName));
        }

        /// <summary>
        /// Builds a one-column table of this output column and passes it to the null check. The
        /// Unmatched row is then checked as well, because its value is not part of the data rows.
        /// </summary>
        private bool HasNullsInLookupColumn(LookupColumn lc)
        {
            if (lc.ColumnType != ColumnType.Lookup || !lc.LookupColumnDescriptor.IsOutputColumn)
            {
                return false;
            }

            ArrayList table = new ArrayList();
            LookupColumnDescriptorCollection colDescCol =
                new LookupColumnDescriptorCollection();
            SaveColumns(colDescCol, null, lc.ColumnName);
            SaveRows(table, colDescCol);

            Array failedIndices;
            bool bHasNulls = BlockLookupAction.NullsInInputColumns(
                table.ToArray(typeof(object)), colDescCol, out failedIndices);

            //
            // Also check unmatched.
            //
            if (bHasNulls)
            {
                return bHasNulls;
            }

            // The Unmatched cell counts as missing when Util.IsNull reports it or when it is an
            // empty string.
            DataRow dr = GetRow(RowType.Unmatched);
            if (dr != null)
            {
                object obj = dr[lc.ColumnName];
                bHasNulls = (Util.IsNull(obj) || ((string)obj).Length < 1);
            }

            return bHasNulls;
        }

        /// <summary>
        /// Checks run in a fixed order and stop at the first failure. On failure, failedObjs holds
        /// either a DataRow and a LookupColumn (a bad cell) or two DataRows (a duplicate pair); on
        /// success it stays null.
        /// </summary>
        public ValidationError Validate(out ArrayList failedObjs)
        {
            failedObjs = null;
            
            //
            // Should at least have one lookup output parameter in order to save.
            //
            if (GetOutputColumnCount() < 1)
            {
                return ValidationError.NoLookupParameter;
            }

            ValidationError status = ValidationError.Success;

            //
            // Check for nulls first.
            //
            foreach (DataRow dr in Rows)
            {
                if (dr.RowState != DataRowState.Deleted &&
                    (RowType)dr[ColumnName.RowType] == RowType.Data)
                {
                    //
                    // We're only interested in lookup input columns.
                    //
                    foreach (LookupColumn lc in mLookupColumns)
                    {
                        if (lc.ColumnType == ColumnType.Lookup && !lc.LookupColumnDescriptor.IsOutputColumn)
                        {
                            object obj = dr[lc.ColumnName];
                            if (obj != null && obj != DBNull.Value)
                            {
                                string sVal = (string)obj;
                                DwgDataType dt =
                                    (DwgDataType)lc.LookupColumnDescriptor.PropertyType;
                                // Real values go through RangeParser using the column's units; an
                                // empty canonical result is reported as an invalid value.
                                if (dt == DwgDataType.DwgReal)
                                {
                                    RangeParser.SystemRangeToCanonical(
                                        (RangeParser.Unit)lc.LookupColumnDescriptor.PropertyUnits,
                                        sVal, out string sCanon);
                                    if (sCanon.Trim().Length < 1)
                                    {
                                        status = ValidationError.InvalidValueInInput;
                                    }
                                }
                                else
                                {
                                    try
                                    {
                                        // Only Int16 and Int32 are checked by parsing; values of
                                        // other types pass. An overflow throws OverflowException,
                                        // which is also reported as an invalid value.
                                        if (dt == DwgDataType.DwgInt16)
                                        {
                                            Convert.ToInt16(sVal);
                                        }
                                        else if (dt == DwgDataType.DwgInt32)
                                        {
                                            Convert.ToInt32(sVal);
                                        }
                                    }
                                    catch (FormatException)
                                    {
                                        status = ValidationError.InvalidValueInInput;
                                    }
                                    catch (OverflowException)
                                    {
                                        status = ValidationError.InvalidValueInInput;
                                    }
                                }
                            }
                            else
                            {
                                status = ValidationError.NullsInInputOrOutput;
                            }

                            // Any failure in this cell ends validation with the cell's row and
                            // column.
                            if (status != ValidationError.Success)
                            {
                                failedObjs = new ArrayList();
                                failedObjs.Add(dr);
                                failedObjs.Add(lc);
                                return status;
                            }
                        }
                    }
                }
            }
            
            //
            // Run action logic check.
            //
            ArrayList table = new ArrayList();
            LookupColumnDescriptorCollection colDescCol =
                new LookupColumnDescriptorCollection();
            SaveColumns(colDescCol);
            SaveRows(table, colDescCol);

            Array failedIndices;
            if (BlockLookupAction.NullsInInputColumns(
                table.ToArray(typeof(object)), colDescCol, out failedIndices))
            {
                failedObjs = new ArrayList();
                // For nulls, failedIndices holds a row index followed by a column index.
                failedObjs.Add(GetRowFromLookupIndex((int)failedIndices.GetValue(0)));
                failedObjs.Add(GetColumnFromLookupIndex((int)failedIndices.GetValue(1)));
                status = ValidationError.NullsInInputOrOutput;
                return status;
            }
            else if (BlockLookupAction.DuplicateRowsOverInputColumns(
                table.ToArray(typeof(object)), colDescCol, ref failedIndices))
            {
                failedObjs = new ArrayList();
                // For duplicates, failedIndices holds the indices of two rows whose input cells
                // match.
                failedObjs.Add(GetRowFromLookupIndex((int)failedIndices.GetValue(0)));
                failedObjs.Add(GetRowFromLookupIndex((int)failedIndices.GetValue(1)));
                status = ValidationError.DuplicateRowsInInput;
            }

            return status;
        }

        public void AddColumns(LookupColumnCollection lookupColumns)
        {
            AddColumns(lookupColumns, false);
        }

        /// <summary>
        /// Columns whose name already exists (compared case-insensitively) are skipped. The two
        /// internal columns are added once, after the first batch, so lookup columns added later
        /// come after RowType and RowWeight in both lists.
        /// </summary>
        private void AddColumns(LookupColumnCollection lookupColumns, bool bLoading)
        {
            foreach (LookupColumn lc in lookupColumns)
            {
                string sColumnName = lc.ColumnName;
                if (ContainsColumn(sColumnName))
                {
                    continue;
                }

                DataColumn dc = new DataColumn(sColumnName, typeof(string));
                dc.ColumnMapping = MappingType.Hidden;
                // The DataColumn and the LookupColumn are appended together, which keeps Columns
                // and mLookupColumns index-aligned.
                Columns.Add(dc);
                mLookupColumns.Add(lc);
            }

            //
            // Internal columns.
            //
            if (!ContainsColumn(ColumnName.RowType))
            {
                DataColumn dc = new DataColumn(ColumnName.RowType, typeof(int));
                Columns.Add(dc);
                dc.ColumnMapping = MappingType.Hidden;
                mLookupColumns.Add(new LookupColumn(ColumnName.RowType));

                dc = new DataColumn(ColumnName.RowWeight, typeof(int));
                Columns.Add(dc);
                dc.ColumnMapping = MappingType.Hidden;
                mLookupColumns.Add(new LookupColumn(ColumnName.RowWeight));
            }

            //
            // Insert "Unmatched" output for new output columns.
            //
            DataRow dr = GetRow(RowType.Unmatched);
            // During Load no Unmatched row exists yet, so GetRow returns null and the unmatched
            // text comes from the descriptors in AddUnmatchedRow instead. Later additions fill new
            // output columns with the localized text.
            if (dr != null)
            {
                string sVal = LocalResources.GetString("OutputUnmatched");
                foreach (LookupColumn lc in lookupColumns)
                {
                    if (lc.LookupColumnDescriptor.IsOutputColumn && dr != null)
                    {
                        dr[lc.ColumnName] = sVal;
                    }
                }
            }

            // While loading, invertibility is skipped, because Load computes it once after all
            // rows exist.
            if (!bLoading)
            {
                UpdateInvertibleEnabled();
            }
        }

        /// <summary>
        /// Removes the same index from both lists, which relies on the two staying aligned.
        /// </summary>
        public void DeleteColumn(string sColumnName)
        {
            int nIndex = GetColumnIndex(sColumnName);
            mLookupColumns.RemoveAt(nIndex);
            Columns.RemoveAt(nIndex);
            UpdateInvertibleEnabled();
        }
        
        /// <summary>
        /// Clears the named column in every non-deleted row, special rows included; each assignment
        /// raises ColumnChanged.
        /// </summary>
        public void DeleteContents(string sColumnName)
        {
            foreach (DataRow dr in Rows)
            {
                if (dr.RowState != DataRowState.Deleted)
                {
                    dr[sColumnName] = null;
                }
            }
        }
        
        /// <summary>
        /// The DefaultNew, Unmatched and Invertible rows are skipped, so these special rows
        /// survive. Delete removes a row added since the last AcceptChanges outright and otherwise
        /// marks it Deleted, and both raise RowDeleted.
        /// </summary>
        public void DeleteRows(List<DataRow> rows)
        {
            foreach (DataRow dr in rows)
            {
                if (!IsDefaultNewRow(dr) &&
                    !IsUnmatchedRow(dr) &&
                    !IsInvertibleRow(dr))
                {
                    dr.Delete();
                }
            }
        }
        
        /// <summary>
        /// The moved rows are placed just before drMoveTo, in the order given, and removed from
        /// where they were. Example: rows A B C D with [D] moved to B trace as A, then D and B at
        /// the target, then C, with D skipped at its old place, giving A D B C.
        /// </summary>
        public void MoveRows(List<DataRow> rowsToMove, DataRow drMoveTo)
        {
            // Return if no rows are being moved.
            //
            if (rowsToMove.Count < 1)
            {
                return;
            }

            // Determine the order of rows after the move.
            //
            ArrayList rowsInOrder = new ArrayList();
            foreach (DataRow dr in Rows)
            {
                if (dr == drMoveTo)
                {
                    rowsInOrder.AddRange(rowsToMove);
                }

                bool bFound = false;
                foreach (DataRow drMoved in rowsToMove)
                {
                    if (dr == drMoved)
                    {
                        bFound = true;
                        break;
                    }
                }
                if (!bFound)
                {
                    rowsInOrder.Add(dr);
                }
            }

            // Reorder the row weights based on the order
            // of rows determined above.
            //
            int nNewWeight = 1;
            // Only Data and New rows are renumbered from 1; the special rows keep their fixed
            // weights, which decide where they land in the sort.
            foreach (DataRow dr in rowsInOrder)
            {
                if (IsDataRow(dr) || IsNewRow(dr))
                {
                    dr[ColumnName.RowWeight] = nNewWeight++;
                }
            }

            // This is the only way I could find to
            // reorder the rows.
            //
            Sort(ColumnName.RowWeight, true);
        }

        /// <summary>
        /// Clears only Lookup columns, and skips Invertible rows entirely. AcceptChanges on each
        /// row then commits the cleared values, so the row is no longer marked as modified.
        /// </summary>
        public void DeleteContents(List<DataRow> rows)
        {
            // Delete the contents of the cells in any
            // of the given rows.
            //
            foreach (DataRow dr in rows)
            {
                foreach (LookupColumn lc in mLookupColumns)
                {
                    if (lc.ColumnType == ColumnType.Lookup && !IsInvertibleRow(dr))
                    {
                        dr[lc.ColumnName] = null;
                    }
                }
                dr.AcceptChanges();
            }
        }
        
        /// <summary>
        /// Maps an index counted over non-deleted Data rows in table order back to its DataRow, or
        /// returns null when the index is past the last one.
        /// </summary>
        private DataRow GetRowFromLookupIndex(int nIndex)
        {
            int nCount = 0;
            foreach (DataRow dr in Rows)
            {
                if (dr.RowState != DataRowState.Deleted &&
                    (RowType)dr[ColumnName.RowType] == RowType.Data)
                {
                    if (nCount++ == nIndex)
                    {
                        return dr;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Maps an index counted over Lookup columns only, skipping the internal ones, back to its
        /// LookupColumn, or returns null when it is out of range.
        /// </summary>
        private LookupColumn GetColumnFromLookupIndex(int nIndex)
        {
            int nCount = 0;
            foreach (LookupColumn lc in mLookupColumns)
            {
                if (lc.ColumnType == ColumnType.Lookup)
                {
                    if (nCount++ == nIndex)
                    {
                        return lc;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Builds the column name from the id and connection name with the same formatter
        /// LookupColumn uses, then checks for it.
        /// </summary>
        public bool ContainsColumn(uint connectableId, string sConnectionName)
        {
            string sName =
                LookupColumn.FormatColumnName(connectableId, sConnectionName);
            return (GetColumnIndex(sName) >= 0);
        }
        
        public bool ContainsColumn(string sColName)
        {
            return (GetColumnIndex(sColName) >= 0);
        }

        /// <summary>
        /// Wraps each stored descriptor in a LookupColumn bound to this action, and adds them with
        /// bLoading set so invertibility is not computed yet.
        /// </summary>
        private void LoadColumns(
            LookupColumnDescriptorCollection colDescCol)
        {
            LookupColumnCollection lookupColumns = new LookupColumnCollection();

            foreach (LookupColumnDescriptor lookupColumnDesc in colDescCol)
            {
                LookupColumn lookupColumn =
                    new LookupColumn(lookupColumnDesc, mLookupActionId);
                lookupColumns.Add(lookupColumn);
            }

            AddColumns(lookupColumns, true);
        }
        
        /// <summary>
        /// Cell (i, j) sits at flat index i * nCols + j. Example: with 3 columns, row 1, column 2
        /// is element 5. Data rows get weights 1 to nRows, which leaves mnNextDataRowWeight at
        /// nRows + 1.
        /// </summary>
        private void LoadRows(Array table,
            LookupColumnDescriptorCollection colDescCol,
            int nRows, int nCols)
        {
            mnNextDataRowWeight = 1;
            for (int i = 0; i < nRows; i++)
            {
                DataRow dr = NewRow();

                for (int j = 0; j < nCols; j++)
                {
                    LookupColumnDescriptor colDesc = colDescCol[j];
                    string sColName = LookupColumn.FormatColumnName(colDesc);
                    string sVal = (string)table.GetValue(i * nCols + j);

                    dr[sColName] = sVal;
                }

                dr[ColumnName.RowType] = RowType.Data;
                dr[ColumnName.RowWeight] = mnNextDataRowWeight++;
                Rows.Add(dr);
            }
        }

        private void SaveColumns(LookupColumnDescriptorCollection colDescCol)
        {
            SaveColumns(colDescCol, null, null, -1);
        }

        private void SaveColumns(LookupColumnDescriptorCollection colDescCol,
            ArrayList colOrder)
        {
            SaveColumns(colDescCol, colOrder, null, -1);
        }

        private void SaveColumns(LookupColumnDescriptorCollection colDescCol,
            ArrayList colOrder, string sColName)
        {
            SaveColumns(colDescCol, null, sColName, -1);
        }
        
        private void SaveColumns(LookupColumnDescriptorCollection colDescCol, bool bOutput)
        {
            SaveColumns(colDescCol, null, null, (bOutput ? 1 : 0));
        }

        /// <summary>
        /// Descriptors from colOrder come first; if sColName is given, only the matching one is
        /// kept. Then Lookup columns from mLookupColumns are appended, filtered by the same name
        /// and by nInputOrOutput (-1 for all, 0 for inputs, 1 for outputs), and skipped when the
        /// same descriptor is already present. Example: inputs I1 and I2, output O1 and colOrder
        /// [O1] give O1, I1, I2.
        /// </summary>
        private void SaveColumns(
            LookupColumnDescriptorCollection colDescCol,
            ArrayList colOrder,
            string sColName, int nInputOrOutput)
        {
            //
            // Recreate descriptors in order.
            // We need to do this because things like the UnmatchedValue
            // can get updated when empty values in an output column are
            // edited (see LookupControl.CurrentCell_ValueChanged(...)).
            //
            if (colOrder != null)
            {
                foreach (LookupColumn lc in colOrder)
                {
                    if (sColName != null && sColName != "")
                    {
                        if (sColName != lc.ColumnName)
                        {
                            continue;
                        }
                    }

                    colDescCol.Add(lc.LookupColumnDescriptor);
                }
            }

            foreach (LookupColumn lc in mLookupColumns)
            {
                if (lc.ColumnType == ColumnType.Lookup)
                {
                    // Filter out unwanted involved columns.
                    if (sColName != null && sColName != "")
                    {
                        if (sColName != lc.ColumnName)
                        {
                            continue;
                        }
                    }

                    int nIsOutput = (lc.LookupColumnDescriptor.IsOutputColumn ? 1 : 0);
                    if (nInputOrOutput < 0 || nInputOrOutput == nIsOutput)
                    {
                        bool bDuplicate = false;
                        // Descriptors can only already be in the collection when colOrder added
                        // some, so the reference scan is needed only in that case.
                        if (colOrder != null)
                        {
                            foreach (object obj in colDescCol)
                            {
                                LookupColumnDescriptor descriptor =
                                    (LookupColumnDescriptor)obj;
                                if (descriptor == lc.LookupColumnDescriptor)
                                {
                                    bDuplicate = true;
                                    break;
                                }
                            }
                        }

                        if (!bDuplicate)
                        {
                            colDescCol.Add(lc.LookupColumnDescriptor);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rows from rowOrder come first, then every other non-deleted row in table order. Only
        /// Data rows produce cells, one per descriptor, row-major, so two data rows and three
        /// descriptors give six entries. The Unmatched row is only remembered, and Invertible, New
        /// and DefaultNew rows add nothing.
        /// </summary>
        private void SaveRows(ArrayList table, 
            LookupColumnDescriptorCollection colDescCol, 
            ArrayList rowOrder = null)
        {
            //
            // Recreate lookup array's rows in order.
            //
            ArrayList rowsInOrder = new ArrayList();
            if (rowOrder != null)
            {
                rowsInOrder.AddRange(rowOrder);

                //
                // Add rows that have not been included in specified order.
                //
                foreach (DataRow dr in Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        bool bFound = false;
                        foreach (DataRow drAdded in rowsInOrder)
                        {
                            if (dr == drAdded)
                            {
                                bFound = true;
                                break;
                            }
                        }
                        if (!bFound)
                        {
                            rowsInOrder.Add(dr);
                        }
                    }
                }
            }
            else
            {
                rowsInOrder.AddRange(Rows);
            }

            DataRow drUnmatched = null;
            int nColsInRow = colDescCol.Count;
            foreach (DataRow dr in rowsInOrder)
            {
                if (dr.RowState == DataRowState.Deleted)
                {
                    continue;
                }

                if ((RowType)dr[ColumnName.RowType] == RowType.Data)
                {
                    foreach (LookupColumnDescriptor lcol in colDescCol)
                    {
                        string sColName = LookupColumn.FormatColumnName(lcol);
                        object obj = dr[sColName];
                        if (obj != null && obj != DBNull.Value)
                        {
                            string sVal = (string)obj;
                        }
                        // A DBNull cell is written as the empty string that DBNull's ToString
                        // returns.
                        table.Add(obj.ToString());
                    }
                }
                else if ((RowType)dr[ColumnName.RowType] == RowType.Unmatched)
                {
                    drUnmatched = dr;
                    continue;
                }
                else if ((RowType)dr[ColumnName.RowType] == RowType.Invertible)
                {
                    continue;
                }
            }

            //
            // Update output column's unmatched value.
            //
            foreach (LookupColumnDescriptor colDesc in colDescCol)
            {
                if (colDesc.IsOutputColumn)
                {
                    string sColName = LookupColumn.FormatColumnName(colDesc);

                    if (drUnmatched != null)
                    {
                        string sVal = "";
                        object obj = drUnmatched[sColName];
                        if (obj != null && obj != DBNull.Value)
                        {
                            if (obj is string)
                            {
                                sVal = (string)obj;
                            }
                        }

                        colDesc.UnmatchedValue = sVal;
                    }
                }
            }
        }

        private LookupColumn GetColumn(string sColName)
        {
            return mLookupColumns[GetColumnIndex(sColName)];
        }

        /// <summary>
        /// Compares names ordinal and case-insensitively, and returns the position in
        /// mLookupColumns, which is also the DataColumn's index. Returns -1 when no column matches.
        /// </summary>
        private int GetColumnIndex(string sColName)
        {
            int i = 0;
            foreach (LookupColumn lc in mLookupColumns)
            {
                if (string.Compare(sColName, lc.ColumnName, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    return i;
                }

                i++;
            }

            return -1;
        }

        /// <summary>
        /// Returns the first non-deleted row of the given type. A table with no columns has no
        /// RowType cell to read, so null is returned for it first.
        /// </summary>
        private DataRow GetRow(RowType rowType)
        {
            if (Columns.Count < 1)
            {
                return null;
            }

            foreach (DataRow dr in Rows)
            {
                if (dr.RowState != DataRowState.Deleted &&
                    (RowType)dr[ColumnName.RowType] == rowType)
                {
                    return dr;
                }
            }

            return null;
        }

        /// <summary>
        /// The returned position counts deleted rows too, so it is an index into Rows that can be
        /// passed straight to Rows.InsertAt.
        /// </summary>
        private int GetRowIndex(RowType rowType)
        {
            if (Columns.Count < 1)
            {
                return -1;
            }

            int nCount = Rows.Count;

            for (int i = 0; i < nCount; i++)
            {
                DataRow dr = Rows[i];

                if (dr.RowState != DataRowState.Deleted &&
                    (RowType)dr[ColumnName.RowType] == rowType)
                {
                    return i;
                }
            }

            return -1;
        }

        /// <summary>
        /// Finds the row by reference, and its index in Rows, ignoring rows that are marked
        /// deleted.
        /// </summary>
        private int GetRowIndex(DataRow drToFind)
        {
            int nCount = Rows.Count;

            for (int i = 0; i < nCount; i++)
            {
                DataRow dr = Rows[i];

                if (dr.RowState != DataRowState.Deleted &&
                    (object)dr == (object)drToFind)
                {
                    return i;
                }
            }

            return -1;
        }

        /// <summary>
        /// Sorts a copy, then writes the sorted values back into this table's existing DataRow
        /// objects, position by position and column by column. A caller holding a DataRow therefore
        /// sees that row's slot refilled with other contents rather than the row moving. Only Data
        /// and New rows are ordered by RowComparer; the other rows keep their relative order and go
        /// to the end.
        /// </summary>
        public void Sort(string sSortColumn, bool bAscending)
        {
            try
            {
                if (sSortColumn.Length < 1 || Columns.Count < 1)
                {
                    return;
                }

                // Create a snapshot so we can easily sort this table.
                //
                LookupTable copyTable = (LookupTable)Copy();
                // Suppresses the change handlers for the many cell writes below.
                mbUpdating = true;

                // Move all rows to an array for sorting.
                //
                ArrayList mainRows = new ArrayList();
                ArrayList otherRows = new ArrayList();
                foreach (DataRow dr in copyTable.Rows)
                {
                    RowType rowType = (RowType)dr[ColumnName.RowType];
                    if (rowType == RowType.Data || rowType == RowType.New)
                    {
                        mainRows.Add(dr);
                    }
                    else
                    {
                        otherRows.Add(dr);
                    }
                }

                RowComparer cmp = new RowComparer(this, sSortColumn);
                mainRows.Sort(cmp);
                if (!bAscending)
                {
                    mainRows.Reverse();
                }

                // Add non-main rows to the end.
                //
                foreach (DataRow dr in otherRows)
                {
                    mainRows.Add(dr);
                }

                // Update this table to order of mainRows.
                //
                mnNextDataRowWeight = 1;
                // Weights are renumbered from 1 in the new order for Data and New rows only.
                // Example: Data rows weighted 2 and 1, then DefaultNew, Unmatched and Invertible,
                // sorted ascending by weight, give weights 1 and 2 followed by the three special
                // rows.
                for (int i = 0; i < Rows.Count; i++)
                {
                    DataRow drFrom = (DataRow)mainRows[i];
                    DataRow drTo = Rows[i];
                    foreach (DataColumn dc in Columns)
                    {
                        drTo[dc.ColumnName] = drFrom[dc.ColumnName];
                    }

                    if (IsDataRow(drTo) || IsNewRow(drTo))
                    {
                        drTo[ColumnName.RowWeight] = mnNextDataRowWeight++;
                    }
                }

                mbUpdating = false;
            }
            catch (Exception)
            {
                throw;
            }
        }
        
        //
        // Special Output Rows
        //
        public DataRow AddUnmatchedRow(
            LookupColumnDescriptorCollection colDescCol)
        {
            DataRow dr = NewRow();
            int nCount = colDescCol.Count;

            for (int i = 0; i < nCount; i++)
            {
                LookupColumnDescriptor colDesc = colDescCol[i];
                if (colDesc.IsOutputColumn)
                {
                    string sColName = LookupColumn.FormatColumnName(colDesc);
                    dr[sColName] = colDesc.UnmatchedValue;
                }
            }

            dr[ColumnName.RowType] = RowType.Unmatched;
            dr[ColumnName.RowWeight] = RowWeight.Unmatched;
            Rows.Add(dr);

            return dr;
        }

        /// <summary>
        /// Sets only the row type and the fixed Invertible weight, and appends the row at the end.
        /// </summary>
        public DataRow AddInvertibleRow(
            LookupColumnDescriptorCollection colDescCol)
        {
            DataRow dr = NewRow();
            dr[ColumnName.RowType] = RowType.Invertible;
            dr[ColumnName.RowWeight] = RowWeight.Invertible;
            Rows.Add(dr);

            return dr;
        }

        /// <summary>
        /// Any current DefaultNew row is promoted to a Data row with the next weight, and a fresh
        /// DefaultNew row is placed before the Unmatched row, or at the end if there is none.
        /// Example: after Load with three data rows, the first call finds no DefaultNew row and
        /// only creates one, and the next call promotes that row to Data with weight 4.
        /// </summary>
        public DataRow AddNewRow()
        {
            int nInsertAt;

            // Change the DefaultNew row to normal Data row.
            //
            DataRow drDefaultNew = GetRow(RowType.DefaultNew);
            if (drDefaultNew != null)
            {
                drDefaultNew[ColumnName.RowType] = RowType.Data;
                drDefaultNew[ColumnName.RowWeight] = mnNextDataRowWeight++;
            }

            // Create a new DefaultNew row and insert
            // it in front of the Unmatched row.
            //
            DataRow dr = NewRow();
            dr[ColumnName.RowType] = RowType.DefaultNew;
            dr[ColumnName.RowWeight] = RowWeight.DefaultNew;
            nInsertAt = GetRowIndex(RowType.Unmatched);
            if (nInsertAt >= 0)
            {
                Rows.InsertAt(dr, nInsertAt);
            }
            else
            {
                Rows.Add(dr);
            }

            UpdateInvertibleEnabled();

            return dr;
        }

        /// <summary>
        /// The New row takes drInsertAt's position, pushing drInsertAt down. If drInsertAt is not
        /// found, null is returned and the created row is never added.
        /// </summary>
        public DataRow InsertNewRow(DataRow drInsertAt)
        {
            DataRow drInserted = NewRow();
            drInserted[ColumnName.RowType] = RowType.New;

            int nInsertAt = GetRowIndex(drInsertAt);
            if (nInsertAt < 0)
            {
                return null;
            }

            Rows.InsertAt(drInserted, nInsertAt);

            // We need to iterate through the rows
            // to update the row weights.
            OrderRowWeights();

            UpdateInvertibleEnabled();

            return drInserted;
        }

        /// <summary>
        /// Weights follow the current Rows order from 1 for Data and New rows, which leaves
        /// mnNextDataRowWeight one past the last weight given.
        /// </summary>
        private void OrderRowWeights()
        {
            mnNextDataRowWeight = 1;
            foreach (DataRow dr in Rows)
            {
                if (IsDataRow(dr) || IsNewRow(dr))
                {
                    dr[ColumnName.RowWeight] = mnNextDataRowWeight++;
                }
            }
        }

        /// <summary>
        /// These predicates read the RowType cell, so they need a non-deleted row of a table that
        /// has the internal columns.
        /// </summary>
        public static bool IsDefaultNewRow(DataRow dr)
        {
            return ((RowType)dr[ColumnName.RowType] == RowType.DefaultNew);
        }

        public static bool IsNewRow(DataRow dr)
        {
            return ((RowType)dr[ColumnName.RowType] == RowType.New);
        }

        public static bool IsUnmatchedRow(DataRow dr)
        {
            return ((RowType)dr[ColumnName.RowType] == RowType.Unmatched);
        }

        public static bool IsInvertibleRow(DataRow dr)
        {
            return ((RowType)dr[ColumnName.RowType] == RowType.Invertible);
        }

        public static bool IsDataRow(DataRow dr)
        {
            return ((RowType)dr[ColumnName.RowType] == RowType.Data);
        }

        #endregion Public Functions

        #region Event Handlers

        /// <summary>
        /// Edits to the Invertible row are ignored, because none of the invertibility checks read
        /// that row.
        /// </summary>
        private void LookupTable_ColumnChanged(
            object sender, DataColumnChangeEventArgs e)
        {
            if (mbUpdating)
            {
                return;
            }

            if (IsInvertibleRow(e.Row))
            {
                return;
            }

            UpdateInvertibleEnabled();
        }

        /// <summary>
        /// A removed data row can change the data row count, duplicates or nulls, so invertibility
        /// is recomputed unless a bulk update is running.
        /// </summary>
        private void LookupTable_RowDeleted(
            object sender, DataRowChangeEventArgs e)
        {
            if (mbUpdating)
            {
                return;
            }

            UpdateInvertibleEnabled();
        }
        #endregion Event Handlers
    }
}
