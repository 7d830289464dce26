/*
 * Walks an array of DataRow objects with a cursor, exposing each row's columns by name or by index
 * through the IDorvolinDataReader calls. The cursor starts on row 0, so a new reader already
 * points at the first row, and an empty array is EOF at once. MoveNextRow advances the cursor and
 * reports whether a row remains.
 */
using System;
using System.Data;
using Galtarix.RENLETEC.Log;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia
{
    class DorvolinXmlDataReader : IDorvolinDataReader
    {
        // Private member variables
        private DataRow[] m_oDataRows;
        private int m_nCurRow;
        private DataColumnCollection m_oColumns;

        internal DorvolinXmlDataReader(DataRow[] oDataRows, DataColumnCollection oColumns)
        {
            using (KdbLog oKdbLog = new KdbLog())
            {
                oKdbLog.Assert(oDataRows != null, "DorvolinXmlDataReader internal constructor precondition\"oDataRows != null\" not satisfied.");
                oKdbLog.Assert(oDataRows != null, "DorvolinXmlDataReader internal constructor precondition\"oColumns != null\" not satisfied.");

                m_oDataRows = oDataRows;
                m_oColumns = oColumns;
                m_nCurRow = 0;
            }
        }

        // Get the value from the column specified
        public object GetFieldValue(string strFieldName)
        {
            return m_oDataRows[m_nCurRow][strFieldName];
        }

        // Get the value from the column specified
        public object GetFieldValue(int nField)
        {
            // The index is resolved through the column collection to a name, which then reads the
            // current row. Calling this while IsEOF is true indexes past the array and throws.
            String strFieldName = GetFieldName(nField);

            return m_oDataRows[m_nCurRow][strFieldName];
        }


        public bool MoveNextRow()
        {
            m_nCurRow++;
            return !IsEOF();
        }

        public bool IsEOF()
        {
            return (m_nCurRow >= m_oDataRows.Length);
        }

        public int GetFieldCount()
        {
            return m_oColumns.Count;
        }

        public string GetFieldName(int nField)
        {
            return m_oColumns[nField].ColumnName;
        }

        public void CloseReader()
        {
            ;//do nothing
        }

        public ObroViaDataTypeEnum GetFieldDataType(int nField)
        {
            // Always throws, so callers cannot learn column types from this reader.
            Exception ex = new Exception();
            throw new ObroViaException(ObroViaErrorEnum.obroViaUnsupportedFunction, "", ex.Source, ex.StackTrace);
        }
    }
}
