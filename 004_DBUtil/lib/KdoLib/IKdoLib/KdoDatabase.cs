using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Galtarix.IObroVia;
using Galtarix.ObroVia;

namespace Galtarix.IKdoLib
{
	/// <summary>
	/// A capture database opened through part 049's layer: the configured system database, its
	/// statistics database, or a database handed in by a move transaction. Recordsets are read
	/// whole when they open; inserts and the library's own statements take their values as
	/// parameters.
	/// </summary>
	[ComVisible(true)]
	[ProgId("IKdoLib.KdoDatabase")]
	public class KdoDatabase : IKdoDatabase, IDisposable
	{
		private IDorvolinConnection m_oConnection;
		private Dictionary<string, DorvolinTable> m_oTables = new Dictionary<string, DorvolinTable>(StringComparer.OrdinalIgnoreCase);

		public string ActivatePassword { get; set; }

		/// <summary>Set by the audit writer (part 050) on the statistics database it hands to the batch catalog client.</summary>
		public bool StatsAuditDB { get; set; }

		public virtual void Open()
		{
			Attach(KdoErrors.Wrap(() => KdoConnections.Main(false)));
		}

		public virtual void OpenExclusive()
		{
			Attach(KdoErrors.Wrap(() => KdoConnections.Main(true)));
		}

		public virtual void OpenAdmin()
		{
			Open();
		}

		public virtual void OpenStatsDB()
		{
			Attach(KdoErrors.Wrap(() => KdoConnections.Stats()));
		}

		public virtual void OpenStatsExclusive()
		{
			OpenStatsDB();
		}

		/// <summary>Takes over an (unopened or open) connection of the layer and opens it.</summary>
		internal void Attach(IDorvolinConnection oConnection)
		{
			Close();
			KdoErrors.Wrap(() =>
			{
				if (!oConnection.IsOpen())
				{
					oConnection.Open();
				}
			});
			m_oConnection = oConnection;
			m_oTables.Clear();
		}

		public bool IsOpen
		{
			get { return m_oConnection != null && m_oConnection.IsOpen(); }
		}

		public bool IsInTransaction
		{
			get { return IsOpen && m_oConnection.IsInTransaction(); }
		}

		/// <summary>The open connection; a closed database is error 4001.</summary>
		internal IDorvolinConnection Connection
		{
			get
			{
				if (!IsOpen)
				{
					throw KdoErrors.Create(KdoErrors.NotOpen, "The database is not open.");
				}
				return m_oConnection;
			}
		}

		public string Name
		{
			get { return Connection.Name; }
		}

		public void BeginTransaction()
		{
			KdoErrors.Wrap(() => Connection.BeginTransaction());
		}

		public void CommitTransaction()
		{
			KdoErrors.Wrap(() => Connection.CommitTransaction());
		}

		public void RollbackTransaction()
		{
			KdoErrors.Wrap(() => Connection.RollbackTransaction());
		}

		/// <summary>Closes the database; an open transaction is rolled back. Closing a closed database does nothing.</summary>
		public void Close()
		{
			if (m_oConnection != null)
			{
				try
				{
					if (m_oConnection.IsOpen() && m_oConnection.IsInTransaction())
					{
						m_oConnection.RollbackTransaction();
					}
					m_oConnection.Close();
				}
				finally
				{
					m_oConnection.Dispose();
					m_oConnection = null;
				}
			}
		}

		public void Dispose()
		{
			Close();
		}

		public int Execute(string strSQL, bool bWantReturn)
		{
			return KdoErrors.Wrap(() => Connection.Execute(strSQL, bWantReturn));
		}

		public KdoRecordset OpenRecordset(string strSQL)
		{
			return KdoErrors.Wrap(() => KdoRecordset.Read(Connection.GetDataReader(strSQL)));
		}

		/// <summary>All rows of a table.</summary>
		public KdoRecordset OpenBufferedTable(string strTable)
		{
			Schema.Table(strTable);
			return OpenRecordset("SELECT * FROM " + strTable);
		}

		/// <summary>An empty recordset whose AddNew/Update insert rows into the table.</summary>
		public KdoRecordset OpenTableForInsert(string strTable)
		{
			return KdoRecordset.ForInsert(this, Schema.Table(strTable));
		}

		/// <summary>The value as a literal of this database for the field, e.g. N'it''s' or 42 (for SQL that the callers build).</summary>
		public string FormatValue(string strTable, string strField, object oValue)
		{
			return new DorvolinSQLFormatter(Connection.FormatterHelper).Format(oValue is Guid ? oValue.ToString() : oValue);
		}

		public DorvolinSchema Schema
		{
			get { return new DorvolinSchema(this); }
		}

		internal DorvolinTable CachedTable(string strTable, Func<DorvolinTable> oLoad)
		{
			DorvolinTable oTable;
			if (!m_oTables.TryGetValue(strTable, out oTable))
			{
				oTable = oLoad();
				m_oTables[strTable] = oTable;
			}
			return oTable;
		}

		public KdoCommand GetNewCommand(string strCommand, CommandType eType)
		{
			return new KdoCommand { Database = this, Command = strCommand, CommandType = eType };
		}

		/// <summary>Whether the open database holds the table.</summary>
		public bool TableExists(string strTable)
		{
			try
			{
				Connection.GetDataReader("SELECT COUNT(*) FROM " + strTable).CloseReader();
				return true;
			}
			catch (Exception oException) when (!(oException is COMException))
			{
				return false;
			}
		}

		/// <summary>
		/// Creates the tables and procedures of a schema script shipped with the library, in the
		/// form of the open database's system where it has its own (Schema/NAME.Oracle.sql, NAME.Db2.sql).
		/// </summary>
		internal void InstallSchema(string strSchema)
		{
			DorvolinConnectionTypeEnum eType = Connection.ConnectionType;
			string strForm = eType == DorvolinConnectionTypeEnum.DorvolinConnOracle ? ".Oracle" : eType == DorvolinConnectionTypeEnum.DorvolinConnIbmDb2 ? ".Db2" : "";
			foreach (string strBatch in KdoConnections.SchemaBatches(strSchema, strForm))
			{
				Execute(strBatch, false);
			}
			m_oTables.Clear();
		}

		/// <summary>
		/// Takes the schema of the open database (bStats: its statistics tables) from level eFrom to
		/// eTo one level at a time, through the scripts shipped with the library: Schema/CapturePatch1.sql
		/// raises the system database from level 0 to 1, Schema/CaptureUnPatch1.sql lowers it again
		/// (StatsPatch1/StatsUnPatch1 for the statistics). The system scripts record the level in
		/// KGlobal.ServicePack.
		/// </summary>
		public void ChangeSchemaLevel(bool bStats, DorvolinServicePackNum eFrom, DorvolinServicePackNum eTo)
		{
			string strSchema = bStats ? KdoConnections.StatsSchema : KdoConnections.CaptureSchema;
			for (int n = (int)eFrom; n < (int)eTo; n++)
			{
				InstallSchema(strSchema + "Patch" + (n + 1));
			}
			for (int n = (int)eFrom; n > (int)eTo; n--)
			{
				InstallSchema(strSchema + "UnPatch" + n);
			}
		}

		#region Statements with parameters

		/// <summary>Runs SQL whose values are @p0, @p1... given in aoValues.</summary>
		public int ExecuteParameters(string strSQL, params object[] aoValues)
		{
			return KdoErrors.Wrap(() =>
			{
				if (IsSqlServer)
				{
					return Connection.ExecuteStoredProc("sp_executesql", SqlParameters(strSQL, aoValues), true, false);
				}
				return Connection.Execute(Literals(strSQL, aoValues), true);
			});
		}

		/// <summary>Reads the rows of SQL whose values are @p0, @p1... given in aoValues.</summary>
		public KdoRecordset QueryParameters(string strSQL, params object[] aoValues)
		{
			return KdoErrors.Wrap(() => KdoRecordset.Read(IsSqlServer
				? Connection.GetDataReaderFromStoredPro("sp_executesql", SqlParameters(strSQL, aoValues), false)
				: Connection.GetDataReader(Literals(strSQL, aoValues))));
		}

		private bool IsSqlServer
		{
			get { return Connection.ConnectionType == DorvolinConnectionTypeEnum.DorvolinConnMsSql; }
		}

		private static DorvolinParameterList SqlParameters(string strSQL, object[] aoValues)
		{
			DorvolinParameterList oList = new DorvolinParameterList();
			oList.Add(new DorvolinParameter("statement", strSQL, ObroViaDataTypeEnum.DorvolinTypeMemo, DorvolinParameterDirection.DorvolinParamInput, 0));
			string strDeclarations = string.Join(", ", aoValues.Select((o, i) => "@p" + i + " " + SqlType(o)));
			oList.Add(new DorvolinParameter("params", strDeclarations, ObroViaDataTypeEnum.DorvolinTypeMemo, DorvolinParameterDirection.DorvolinParamInput, 0));
			for (int i = 0; i < aoValues.Length; i++)
			{
				oList.Add(new DorvolinParameter("p" + i, aoValues[i] ?? DBNull.Value, KdoCommand.DataType(aoValues[i], ParameterType.Unknown), DorvolinParameterDirection.DorvolinParamInput, 0));
			}
			return oList;
		}

		private static string SqlType(object oValue)
		{
			if (oValue is int || oValue is short || oValue is bool || oValue is byte)
			{
				return "INT";
			}
			if (oValue is long)
			{
				return "BIGINT";
			}
			if (oValue is double || oValue is float || oValue is decimal)
			{
				return "FLOAT";
			}
			if (oValue is DateTime)
			{
				return "DATETIME";
			}
			return "NVARCHAR(MAX)";
		}

		/// <summary>Other database systems get the values as literals of their own formatter.</summary>
		private string Literals(string strSQL, object[] aoValues)
		{
			for (int i = aoValues.Length - 1; i >= 0; i--)
			{
				strSQL = strSQL.Replace("@p" + i, FormatValue(null, null, aoValues[i] is bool ? (object)((bool)aoValues[i] ? 1 : 0) : aoValues[i]));
			}
			return strSQL;
		}

		#endregion Statements with parameters
	}
}
