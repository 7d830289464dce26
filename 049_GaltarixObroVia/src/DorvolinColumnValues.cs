/*
 * Collects values by table, column and an optional lookup value, and formats them as SQL text
 * through a DorvolinSQLFormatter built from a caller-supplied helper. AddValue and AddValue2 fill
 * a keyed table. Format and FormatTimeStamp look a value up, substitute a default when it is
 * absent and format it, with FormatTimeStamp forcing the timestamp data type. The class is exposed
 * to COM.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

using Galtarix.ObroVia;

namespace Galtarix.ObroVia {
    [ComVisible(true)]
    [ProgId("ObroVia.DorvolinColumnValues")]
    [Guid("721F8669-3C3E-4385-99BB-1FCCAECBF368")]
    [ClassInterface(ClassInterfaceType.None)]
    public class DorvolinColumnValues : Galtarix.IObroVia.IDorvolinColumnValues {
        /// <summary>
        /// Maps the composite key built by GenerateKey to the stored value.
        /// </summary>
        private Hashtable m_oColumnValues = new Hashtable();

        public void AddValue( string strTableName, string strColumnName, object oValue) {
            AddValue2( strTableName, strColumnName, null, oValue);
        }

        public void AddValue2(string strTableName, string strColumnName, object oLookupValue, object oValue) {
            string strKey = GenerateKey( strTableName, strColumnName, oLookupValue);
            // The first value stored under a key wins; later adds with the same table, column and
            // lookup are silently ignored.
            if (m_oColumnValues.Contains( strKey)==false) {
                m_oColumnValues.Add( strKey, oValue);
            }
        }

		public string Format( string strTable, string strColumnName, object oDefaultValue, Galtarix.IObroVia.IDorvolinSQLFormatterHelper oFormatterHelper) {
			return Format( strTable, strColumnName, null, oDefaultValue, oFormatterHelper);
		}

        internal string Format(string strTable, string strColumnName, object oLookupValue, object oDefaultValue, Galtarix.IObroVia.IDorvolinSQLFormatterHelper oFormatterHelper)
        {
            object oValue = GetValue( strTable, strColumnName, oLookupValue, oDefaultValue);
            DorvolinSQLFormatter oFormatter = new DorvolinSQLFormatter( oFormatterHelper);
            return oFormatter.Format( oValue);
        }

        internal object GetValue( string strTable, string strColumnName, object oLookupValue, object oDefaultValue) {
            string strKey = GenerateKey( strTable, strColumnName, oLookupValue);
            object oValue = m_oColumnValues[ strKey];
            // A Hashtable indexer yields null for a missing key, and a value stored as null is
            // indistinguishable from one never added, so both return the default.
            if (oValue == null) {
                return oDefaultValue;    // Always return default if not found
            }
            return oValue;
        }

        private string GenerateKey(string strTableName, string strColumnName, object oLookUpValue)
        {
            // A null lookup formats as empty, so table Orders and column Status give the key
            // "Orders.Status." with a trailing dot, the same key that AddValue uses.
            return String.Format( "{0}.{1}.{2}", strTableName, strColumnName, oLookUpValue);
        }

        internal string FormatTimeStamp( string strTable, string strColumnName, object oLookupValue, object oDefaultValue, Galtarix.IObroVia.IDorvolinSQLFormatterHelper oFormatterHelper)
        {
            object oValue = GetValue( strTable, strColumnName, oLookupValue, oDefaultValue);
            DorvolinSQLFormatter oFormatter = new DorvolinSQLFormatter( oFormatterHelper);
            // Passes the timestamp type explicitly instead of letting the formatter choose one
            // from the value.
            return oFormatter.Format( Galtarix.IObroVia.ObroViaDataTypeEnum.OBROVIA_DT_DATE_TIMESTAMP, oValue);
        }
    }
}
