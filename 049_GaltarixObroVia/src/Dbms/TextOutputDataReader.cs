/*
 * Supplies a one-row, one-column reader that yields a fixed integer, so code expecting query
 * results can be given a canned answer instead of a database reply. Every field index gets the
 * same Int32 value and an empty name.
 */
namespace Galtarix.ObroVia.Dbms
{
    internal class TextOutputDataReader : Galtarix.IObroVia.IDorvolinDataReader
    {
        private int m_nValue;
        private bool m_bEof;

        internal TextOutputDataReader(int nValue)
        {
            m_nValue = nValue;
        }

        #region IDorvolinDataReader Members
        public void CloseReader()
        {
            // Do nothing
        }

        public int GetFieldCount()
        {
            // Always return 1.
            return 1;
        }

        public Galtarix.IObroVia.ObroViaDataTypeEnum GetFieldDataType(int nField)
        {
            return Galtarix.IObroVia.ObroViaDataTypeEnum.dorvolinInt32;
        }

        public string GetFieldName(int nField)
        {
            return "";
        }

        public object GetFieldValue(int nField)
        {
            // Always return m_nValue.
            return m_nValue;
        }

        public bool IsEOF()
        {
            return m_bEof;
        }

        public bool MoveNextRow()
        {
            // Sets EOF on the first call, so a loop running while IsEOF is false reads the value
            // exactly once.
            m_bEof = true;
            return true;
        }

        #endregion
    }
}
