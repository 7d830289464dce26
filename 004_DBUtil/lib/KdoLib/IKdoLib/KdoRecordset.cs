/*
 * Keeps query results in memory. Read copies every field name and row from a data reader and
 * closes it; the caller then walks the rows with EOF, MoveNext and FieldValue. ForInsert gives the
 * table's field names and no rows. AddNew starts a pending row, the FieldValue setter fills it,
 * and Update sends it as one parameterized INSERT through the database the recordset came from.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Galtarix.IObroVia;

namespace Galtarix.IKdoLib
{
	/// <summary>
	/// The rows of a query, read whole when the recordset opens, with a current row; or, from
	/// OpenTableForInsert, an empty recordset whose AddNew, FieldValue(name) = value and Update
	/// insert a row.
	/// </summary>
	public class KdoRecordset : IDisposable
	{
		/// <summary>
		/// Field names in column order; every row array has the same length, so a name's index is
		/// also its index into each row.
		/// </summary>
		private readonly List<string> m_oNames = new List<string>();
		private readonly List<object[]> m_oRows = new List<object[]>();
		private int m_nPosition;
		private KdoDatabase m_oInsertDatabase;
		private DorvolinTable m_oInsertTable;
		/// <summary>
		/// The row begun with AddNew, keyed by field name without regard to case; null when no
		/// insert is pending.
		/// </summary>
		private Dictionary<string, object> m_oNewRow;

		private KdoRecordset()
		{
			FieldValue = new KdoFieldValues(this);
		}

		internal static KdoRecordset Read(IDorvolinDataReader oReader)
		{
			KdoRecordset oRecordset = new KdoRecordset();
			// The finally closes the reader even when reading a field throws, and no half-read
			// recordset is returned then.
			try
			{
				for (int i = 0; i < oReader.GetFieldCount(); i++)
				{
					oRecordset.m_oNames.Add(oReader.GetFieldName(i));
				}
				while (!oReader.IsEOF())
				{
					object[] aoRow = new object[oRecordset.m_oNames.Count];
					for (int i = 0; i < aoRow.Length; i++)
					{
						aoRow[i] = oReader.GetFieldValue(i);
					}
					oRecordset.m_oRows.Add(aoRow);
					oReader.MoveNextRow();
				}
			}
			finally
			{
				oReader.CloseReader();
			}
			return oRecordset;
		}

		internal static KdoRecordset ForInsert(KdoDatabase oDatabase, DorvolinTable oTable)
		{
			KdoRecordset oRecordset = new KdoRecordset { m_oInsertDatabase = oDatabase, m_oInsertTable = oTable };
			for (int i = 0; i < oTable.FieldCount; i++)
			{
				oRecordset.m_oNames.Add(oTable.Field(i).Name);
			}
			return oRecordset;
		}

		public bool EOF
		{
			get { return m_nPosition >= m_oRows.Count; }
		}

		internal IEnumerable<string> FieldNames
		{
			get { return m_oNames; }
		}

		public int RowCount
		{
			get { return m_oRows.Count; }
		}

		public void MoveNext()
		{
			// Stops at the end, so the position never passes the row count and EOF stays true.
			if (!EOF)
			{
				m_nPosition++;
			}
		}

		/// <summary>The fields of the current (or new) row by name or index: rs.FieldValue("Name"), rs.FieldValue(0) = value.</summary>
		public KdoFieldValues FieldValue { get; private set; }

		public int FieldValueLong(object oIndex)
		{
			object oValue = FieldValue[oIndex];
			// Null and DBNull read as 0; other values go through Convert, so the string "12" gives
			// 12 and the decimal 2.6 rounds to 3.
			return oValue == null || oValue is DBNull ? 0 : Convert.ToInt32(oValue, CultureInfo.InvariantCulture);
		}

		/// <summary>FieldValueLong as C# clients of the COM library name it.</summary>
		public int get_FieldValueLong(object oIndex)
		{
			return FieldValueLong(oIndex);
		}

		public string FieldValueString(object oIndex)
		{
			object oValue = FieldValue[oIndex];
			return oValue == null || oValue is DBNull ? string.Empty : Convert.ToString(oValue, CultureInfo.InvariantCulture);
		}

		/// <summary>Starts a new row of an insert recordset.</summary>
		public void AddNew()
		{
			if (m_oInsertTable == null)
			{
				throw KdoErrors.Create(KdoErrors.NotInsertable, "The recordset was not opened for insert.");
			}
			// A second AddNew before Update replaces the pending row and drops its values.
			m_oNewRow = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
		}

		/// <summary>Inserts the new row with the values set since AddNew.</summary>
		public void Update()
		{
			if (m_oNewRow == null)
			{
				throw KdoErrors.Create(KdoErrors.NotInsertable, "Update without AddNew.");
			}
			// Column names and parameter names come from one list, so they line up. With Name and
			// Code set, the text is INSERT INTO table (Name, Code) VALUES (@p0, @p1), and the
			// values follow in the same order, with DBNull passed as null.
			List<string> oColumns = m_oNewRow.Keys.ToList();
			string strSQL = "INSERT INTO " + m_oInsertTable.Name + " (" + string.Join(", ", oColumns) + ") VALUES ("
				+ string.Join(", ", oColumns.Select((s, i) => "@p" + i)) + ")";
			m_oInsertDatabase.ExecuteParameters(strSQL, oColumns.Select(s => m_oNewRow[s] is DBNull ? null : m_oNewRow[s]).ToArray());
			m_oNewRow = null;
		}

		public void Close()
		{
			// Field names and the insert table are kept, so after Close the recordset reads as EOF
			// but can still take AddNew.
			m_oRows.Clear();
			m_oNewRow = null;
			m_nPosition = 0;
		}

		public void Dispose()
		{
			Close();
		}

		private int IndexOf(object oIndex)
		{
			// A string is always taken as a name, compared without regard to case, so "0" looks
			// for a field called 0. Any other value is converted to a number, and both paths end
			// in the range check.
			int nIndex = oIndex is string ? m_oNames.FindIndex(s => string.Equals(s, (string)oIndex, StringComparison.OrdinalIgnoreCase)) : Convert.ToInt32(oIndex, CultureInfo.InvariantCulture);
			if (nIndex < 0 || nIndex >= m_oNames.Count)
			{
				throw KdoErrors.Create(KdoErrors.General, "Item cannot be found in the collection: " + oIndex);
			}
			return nIndex;
		}

		/// <summary>The field values of a KdoRecordset, by name or index.</summary>
		public class KdoFieldValues
		{
			private readonly KdoRecordset m_oOwner;

			internal KdoFieldValues(KdoRecordset oOwner)
			{
				m_oOwner = oOwner;
			}

			public object this[object oIndex]
			{
				get
				{
					int nIndex = m_oOwner.IndexOf(oIndex);
					// The pending row is checked first because an insert recordset has no rows and
					// is always at EOF; a field not yet set reads as DBNull.
					if (m_oOwner.m_oNewRow != null)
					{
						object oValue;
						return m_oOwner.m_oNewRow.TryGetValue(m_oOwner.m_oNames[nIndex], out oValue) ? oValue : DBNull.Value;
					}
					if (m_oOwner.EOF)
					{
						throw KdoErrors.Create(KdoErrors.General, "Either BOF or EOF is True.");
					}
					return m_oOwner.m_oRows[m_oOwner.m_nPosition][nIndex];
				}
				set
				{
					if (m_oOwner.m_oNewRow == null)
					{
						throw KdoErrors.Create(KdoErrors.NotInsertable, "Set a field only on a row begun with AddNew.");
					}
					m_oOwner.m_oNewRow[m_oOwner.m_oNames[m_oOwner.IndexOf(oIndex)]] = value;
				}
			}
		}
	}
}
