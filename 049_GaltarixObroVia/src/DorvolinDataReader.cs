/*
 * Wraps a provider IDataReader so that the first row is already current once the object exists.
 * The constructor calls Read once, and IsEOF and MoveNextRow both answer from a single flag that
 * each Read refreshes. Field access passes straight to the provider, and field types are reduced
 * to the layer's ObroViaDataTypeEnum.
 */
using System;
using Galtarix.IObroVia;
using System.Data;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Reader over a provider's IDataReader, positioned on the first row when it is made.
	/// </summary>
	internal class DorvolinDataReader : IDorvolinDataReader
	{
		private IDataReader m_oReader;
		private bool m_bEOF;

		internal DorvolinDataReader(IDataReader oReader)
		{
			m_oReader = oReader;
			// An empty result leaves IsEOF true before any MoveNextRow is called.
			m_bEOF = !m_oReader.Read();
		}

		public bool IsEOF()
		{
			return m_bEOF;
		}

		public bool MoveNextRow()
		{
			m_bEOF = !m_oReader.Read();
			return !m_bEOF;
		}

		public object GetFieldValue(int nField)
		{
			return m_oReader.GetValue(nField);
		}

		public string GetFieldName(int nField)
		{
			return m_oReader.GetName(nField);
		}

		public int GetFieldCount()
		{
			return m_oReader.FieldCount;
		}

		public ObroViaDataTypeEnum GetFieldDataType(int nField)
		{
			Type oType = m_oReader.GetFieldType(nField);
			// Only the type label narrows here: a long or decimal field still comes back at full
			// width from GetFieldValue.
			if (oType == typeof(int) || oType == typeof(short) || oType == typeof(long) || oType == typeof(byte))
			{
				return ObroViaDataTypeEnum.dorvolinInt32;
			}
			if (oType == typeof(double) || oType == typeof(float) || oType == typeof(decimal))
			{
				return ObroViaDataTypeEnum.DorvolinTypeDouble;
			}
			if (oType == typeof(bool))
			{
				return ObroViaDataTypeEnum.DorvolinTypeBoolean;
			}
			if (oType == typeof(DateTime))
			{
				return ObroViaDataTypeEnum.OBROVIA_DT_DATE_TIMESTAMP;
			}
			if (oType == typeof(byte[]))
			{
				return ObroViaDataTypeEnum.DorvolinTypeBinary;
			}
			return ObroViaDataTypeEnum.DorvolinTypeChar;
		}

		public void CloseReader()
		{
			if (m_oReader != null)
			{
				// Setting the reader to null makes a second call do nothing, but every member
				// except IsEOF then throws.
				m_oReader.Close();
				m_oReader.Dispose();
				m_oReader = null;
			}
		}
	}
}
