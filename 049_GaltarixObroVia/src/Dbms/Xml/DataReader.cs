/*
 * Presents an in-memory array of DataRow objects as a forward-only reader, with a cursor index
 * into that array and field values read by column name, where names come from the given column
 * collection. MoveNextRow advances the cursor and IsEOF compares it with the row count, so field
 * reads are only valid while IsEOF is false. Closing has nothing to release, and field type lookup
 * reports the unsupported-DBMS error.
 */
using Galtarix.RENLETEC.Log;
using Galtarix.IObroVia;
using System;
using System.Data;

namespace Galtarix.ObroVia.Dbms.Xml
{
    internal class DataReader : IDorvolinDataReader
    {
        private DataRow[] m_oDataRows;
        private Int32 m_nCurRow;
        private DataColumnCollection m_oColumns;

        internal DataReader(DataRow[] oDataRows, DataColumnCollection oColumns)
        {
            using (var kdbLog = new KdbLog())
            {
                kdbLog.Assert(oDataRows != null, "DorvolinXmlDataReader internal constructor precondition\"oDataRows != null\" not satisfied.");
                kdbLog.Assert(oDataRows != null, "DorvolinXmlDataReader internal constructor precondition\"oColumns != null\" not satisfied.");
                this.m_oDataRows = oDataRows;
                this.m_oColumns = oColumns;
                // Starts at 0 rather than before the first row, so the first row can be read
                // without calling MoveNextRow; with an empty array IsEOF is already true.
                this.m_nCurRow = 0;
            }
        }

        public Object GetFieldValue(string strFieldName)
        {
            return this.m_oDataRows[this.m_nCurRow][strFieldName];
        }

        public Object GetFieldValue(int nField)
        {
            String strFieldName = this.GetFieldName(nField);
            return this.m_oDataRows[this.m_nCurRow][strFieldName];
        }

        public Boolean MoveNextRow()
        {
            // Example: with 3 rows, successive calls move the index to 1, 2 and then 3, returning
            // true, true and then false.
            this.m_nCurRow++;
            return !this.IsEOF();
        }
        public Boolean IsEOF()
        {

            return (this.m_nCurRow >= this.m_oDataRows.Length);
        }

        public Int32 GetFieldCount()
        {
            return this.m_oColumns.Count;
        }

        public String GetFieldName(int nField)
        {
            return this.m_oColumns[nField].ColumnName;
        }

        public void CloseReader()
        {
            return;
        }

        public ObroViaDataTypeEnum GetFieldDataType(int nField)
        {
            Exception ex = new Exception();
            throw new ObroViaException(ObroViaErrorEnum.OBROVIA_E_UNSUPPORTED_DBMS, "", ex.Source, ex.StackTrace);
        }
    }
}
