/*
 * Runs SQL text, stored procedures and readers for ADO.NET database systems on the one provider
 * connection in m_oConnection; subclasses supply the name, version, formatter helper and error
 * mapping. Each write call first checks whether a cached transaction is open; if so, the statement
 * is only queued in m_oTransactionCache and 0 is returned. Otherwise the Connection* methods open
 * the connection on demand, build commands through CreateCommand so they get the timeout and the
 * current provider transaction, bind parameters through CreateParameter and send every provider
 * exception through RaiseError. BeginTransaction chooses the cached or provider path once per
 * transaction, and CommitTransaction or RollbackTransaction ends whichever path was begun.
 */
using System;
using System.Data;
using System.Globalization;
using System.Text;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Base of the connections of the ADO.NET database systems. It runs statements, procedure
	/// calls and readers on m_oConnection through the provider's commands and parameters; in a
	/// transaction either on a provider transaction or, with TransactionCacheRetryEnabled, through
	/// the transaction cache, which runs them all at commit.
	/// </summary>
	internal abstract class DorvolinConnection : IDorvolinConnection
	{
		/// <summary>
		/// Nothing here assigns it, yet every command, Open, Close, IsOpen and Dispose use it, so
		/// it must be set before any other call.
		/// </summary>
		protected IDbConnection m_oConnection;
		/// <summary>
		/// Non-null only between ConnectionBeginTransaction and the commit, rollback or
		/// DisposeTransaction that ends it; CreateCommand attaches it to every command, and null
		/// means the command runs outside a provider transaction.
		/// </summary>
		protected IDbTransaction m_oTransaction;
		/// <summary>
		/// May stay null: TransactionCacheRetryEnabled then reports false, and
		/// ResubmitTransactionCache and InitTransactionCache raise ErrNotImplemented.
		/// </summary>
		protected ObroViaMultiTransactionCache m_oTransactionCache;
		/// <summary>
		/// Seconds, copied into each command by CreateCommand.
		/// </summary>
		protected int m_nCommandTimeout = 30;
		private DorvolinSQLFormatter m_oSqlFormatter;
		private bool m_bTransactionCacheRetryEnabled;
		/// <summary>
		/// True from a cached BeginTransaction until commit, rollback or Close; while it is set,
		/// Execute and ExecuteStoredProc queue instead of running.
		/// </summary>
		private bool m_bInCachedTransaction;
		/// <summary>
		/// Read only by ConnectionBeginTransaction, so a change affects only transactions begun
		/// afterwards.
		/// </summary>
		private DorvolinTransactionIsolationLevelEnum m_eIsolationLevel = DorvolinTransactionIsolationLevelEnum.OBROVIA_TRANSACTIONISOLATIONLEVEL_READCOMMITTED;

		protected DorvolinSQLFormatter SqlFormatter
		{
			// Built on first use from FormatterHelper, so the subclass's helper must be available
			// by the first formatting call.
			get { return m_oSqlFormatter ?? (m_oSqlFormatter = new DorvolinSQLFormatter(FormatterHelper)); }
		}

		#region Properties

		public abstract string Name { get; }
		public abstract DorvolinVersionEnum Version { get; }
		public virtual DorvolinEditionEnum Edition
		{
			get { return DorvolinEditionEnum.DorvolinEditionServer; }
		}

		public abstract DorvolinConnectionTypeEnum ConnectionType { get; }
		public abstract IDorvolinSQLFormatterHelper FormatterHelper { get; }
		public virtual IDorvolinConnectionMethods ConnectionMethods
		{
			// The cast throws InvalidCastException when the concrete class does not implement
			// IDorvolinConnectionMethods.
			get { return (IDorvolinConnectionMethods)this; }
		}

		public virtual string ConnectionString
		{
			get { return m_oConnection.ConnectionString; }
		}

		public virtual DorvolinTransactionIsolationLevelEnum TransactionIsolationLevel
		{
			get { return m_eIsolationLevel; }
			set { m_eIsolationLevel = value; }
		}

		/// <summary>While set, the statements of a transaction are cached and run together at commit.</summary>
		public virtual bool TransactionCacheRetryEnabled
		{
			// Both the flag and a cache are needed; setting the flag without a cache leaves
			// transactions on the provider path.
			get { return m_bTransactionCacheRetryEnabled && m_oTransactionCache != null; }
			set { m_bTransactionCacheRetryEnabled = value; }
		}

		public virtual bool SupportsJoins
		{
			get { return true; }
		}

		public virtual bool SupportsRepair
		{
			get { return false; }
		}

		/// <summary>
		/// An automatic property that nothing in this class reads.
		/// </summary>
		public virtual bool CanHavePartialFlush { get; set; }

		public virtual string OutputCommandTextFile
		{
			get { return null; }
		}

		public virtual bool OutputCommandToText
		{
			set { ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented); }
		}

		#endregion Properties

		#region Open and close

		public virtual void Init(string strDbPath, bool bExclusive, bool bReadOnly, string strPwd)
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		}

		public virtual void Open()
		{
			try
			{
				// Opens only from Closed; any other state, Broken included, is left as it is.
				if (m_oConnection.State == ConnectionState.Closed)
				{
					m_oConnection.Open();
				}
			}
			catch (Exception oException)
			{
				RaiseError(ObroViaErrorEnum.ErrOpenExisting, oException, null);
			}
		}

		public virtual void Create()
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		}

		public virtual void Close()
		{
			try
			{
				// The provider transaction is disposed without an explicit rollback, and the
				// cached flag is cleared, so statements still queued in the cache are neither run
				// nor cleared here.
				DisposeTransaction();
				m_bInCachedTransaction = false;
				if (m_oConnection.State != ConnectionState.Closed)
				{
					m_oConnection.Close();
				}
			}
			catch (Exception oException)
			{
				RaiseError(ObroViaErrorEnum.ErrCloseConnection, oException, null);
			}
		}

		public virtual bool IsOpen()
		{
			// Only the exact Open state counts; Connecting or Broken reports false, so callers go
			// on to Open.
			return m_oConnection.State == ConnectionState.Open;
		}

		/// <summary>
		/// Maps a provider error to the layer's exception; each database system maps its own errors.
		/// </summary>
		protected virtual void RaiseError(ObroViaErrorEnum eError, Exception oException, IDbCommand oCommand)
		{
			// The default wraps the provider exception in the layer's error; overrides can map
			// provider codes to other errors.
			ObroViaException.Raise(eError, oException);
		}

		#endregion Open and close

		#region Transactions

		public virtual void BeginTransaction()
		{
			// Nesting is not supported: a second begin raises ErrTransactionExists whichever path
			// is active.
			if (IsInTransaction())
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrTransactionExists);
			}
			if (TransactionCacheRetryEnabled)
			{
				// The cached path resets the queue and touches neither the connection nor
				// m_oTransaction, so it works even while the connection is closed.
				m_oTransactionCache.InitTransactionCache();
				m_bInCachedTransaction = true;
				return;
			}
			try
			{
				ConnectionBeginTransaction();
			}
			catch (Exception oException)
			{
				RaiseError(ObroViaErrorEnum.ErrBeginTransaction, oException, null);
			}
		}

		public virtual void CommitTransaction()
		{
			if (!IsInTransaction())
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrTransactionNotInProgress);
			}
			try
			{
				if (m_bInCachedTransaction)
				{
					// The flag is cleared before the cache commits, so a failing cache commit
					// still ends the cached transaction and surfaces as ErrCommitTransaction.
					m_bInCachedTransaction = false;
					m_oTransactionCache.Commit();
				}
				else
				{
					ConnectionCommitTransaction();
				}
			}
			catch (Exception oException)
			{
				RaiseError(ObroViaErrorEnum.ErrCommitTransaction, oException, null);
			}
		}

		public virtual void RollbackTransaction()
		{
			if (!IsInTransaction())
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrTransactionNotInProgress);
			}
			try
			{
				if (m_bInCachedTransaction)
				{
					// Nothing has been sent to the database yet, so discarding the queue is the
					// whole rollback.
					m_bInCachedTransaction = false;
					m_oTransactionCache.InitTransactionCache();
				}
				else
				{
					ConnectionRollbackTransaction();
				}
			}
			catch (Exception oException)
			{
				RaiseError(ObroViaErrorEnum.ErrRollbackTransaction, oException, null);
			}
		}

		public virtual bool IsInTransaction()
		{
			// On the provider path it is m_oTransaction becoming null in DisposeTransaction that
			// ends the transaction.
			return m_oTransaction != null || m_bInCachedTransaction;
		}

		public virtual void FlushTransactionCache()
		{
			// Outside a cached transaction this does nothing.
			if (m_bInCachedTransaction)
			{
				m_oTransactionCache.FlushTransactionCache(null);
			}
		}

		public virtual void ResubmitTransactionCache()
		{
			if (m_oTransactionCache == null)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
			}
			m_oTransactionCache.Resubmit();
		}

		public virtual void InitTransactionCache()
		{
			if (m_oTransactionCache == null)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
			}
			m_oTransactionCache.InitTransactionCache();
		}

		public virtual bool IsLastItemInCacheBeginTx()
		{
			// No cache item is reported as a begin here.
			return false;
		}

		public virtual string DumpTransCache()
		{
			return m_oTransactionCache == null ? string.Empty : m_oTransactionCache.ToString();
		}

		public virtual void ConnectionBeginTransaction()
		{
			// The provider transaction is begun on the connection itself, so it is opened first
			// when needed.
			if (!IsOpen())
			{
				Open();
			}
			m_oTransaction = m_oConnection.BeginTransaction(GetIsolationLevel());
		}

		public virtual void ConnectionCommitTransaction()
		{
			// If Commit throws, DisposeTransaction is not reached and m_oTransaction stays set, so
			// IsInTransaction stays true until a rollback or Close.
			m_oTransaction.Commit();
			DisposeTransaction();
		}

		public virtual void ConnectionRollbackTransaction()
		{
			// Tolerates a missing provider transaction and still clears the state.
			if (m_oTransaction != null)
			{
				m_oTransaction.Rollback();
			}
			DisposeTransaction();
		}

		/// <summary>Rolls back a transaction that a statement text began.</summary>
		public virtual void ConnectionExecuteRollbackTransaction()
		{
			// Sent as plain text through ExecuteNonQuery, bypassing the cache and carrying the
			// current m_oTransaction.
			ExecuteNonQuery("ROLLBACK TRANSACTION");
		}

		public virtual void DisposeTransaction()
		{
			if (m_oTransaction != null)
			{
				m_oTransaction.Dispose();
				m_oTransaction = null;
			}
		}

		public virtual string FormatBeginTransaction()
		{
			return "BEGIN TRANSACTION";
		}

		public virtual string FormatCommit()
		{
			return "COMMIT TRANSACTION";
		}

		/// <summary>A parameter list larger than the cache limit is run on its own.</summary>
		public virtual bool IsTooBigForCache(IDorvolinParameterList oParameterList)
		{
			// A null list is never too big, and a size equal to the limit still fits because the
			// test is strict.
			return oParameterList != null && oParameterList.TransactionCacheSize > ObroViaMultiTransactionCache.MaxTransactionCacheSize;
		}

		private IsolationLevel GetIsolationLevel()
		{
			// Any other value, READCOMMITTED and unknown values alike, gives ReadCommitted.
			switch (m_eIsolationLevel)
			{
				case DorvolinTransactionIsolationLevelEnum.OBROVIA_TRANSACTIONISOLATIONLEVEL_READUNCOMMITTED:
					return IsolationLevel.ReadUncommitted;
				case DorvolinTransactionIsolationLevelEnum.OBROVIA_TRANSACTIONISOLATIONLEVEL_REPEATABLEREAD:
					return IsolationLevel.RepeatableRead;
				case DorvolinTransactionIsolationLevelEnum.OBROVIA_TRANSACTIONISOLATIONLEVEL_SERIALIZABLE:
					return IsolationLevel.Serializable;
				default:
					return IsolationLevel.ReadCommitted;
			}
		}

		#endregion Transactions

		#region Statements and readers

		public virtual int Execute(string strSQL, bool bWantReturn)
		{
			if (m_bInCachedTransaction)
			{
				// bWantReturn is ignored on the queued path and 0 is returned instead of an
				// affected-row count.
				m_oTransactionCache.AddStatement(strSQL, null);
				return 0;
			}
			return ConnectionExecute(strSQL, bWantReturn);
		}

		public virtual int ExecuteStoredProc(string strName, IDorvolinParameterList oParameterList, bool bWantReturn, bool bExplicitLocking)
		{
			if (m_bInCachedTransaction)
			{
				// Text is queued with a null list, while a procedure call always queues a list,
				// empty when none was given.
				m_oTransactionCache.AddStatement(strName, oParameterList ?? new DorvolinParameterList());
				return 0;
			}
			return ConnectionExecuteStoredProcedure(strName, oParameterList, bWantReturn);
		}

		public virtual int ExecuteStoredProcAsReader(string strName, IDorvolinParameterList oParameterList, bool bWantReturn, bool bExplicitLocking)
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
			return 0;
		}

		public virtual IDorvolinDataReader GetDataReader(string strSQL)
		{
			// FormatDataReader is a hook that returns the text unchanged here.
			return ConnectionGetDataReader(FormatDataReader(strSQL));
		}

		public virtual IDorvolinDataReader GetDataReaderFromStoredPro(string strName, IDorvolinParameterList oParameterList, bool bExplicitLocking)
		{
			// Readers never check the cached flag: in a cached transaction m_oTransaction is null,
			// so reads run directly on the connection and do not see the queued writes.
			return ConnectionGetDataReaderFromStoredProcedure(strName, oParameterList);
		}

		public virtual IDorvolinDataReader GetDataReaderFromFunction(string strName, IDorvolinParameterList oParameterList)
		{
			// Each value is bound as a parameter rather than inlined; a list with names "id" and
			// "@kind" gives SELECT f(@id, @kind) for a function f.
			return ConnectionGetDataReader(FormatFunctionCall(strName, oParameterList), oParameterList);
		}

		public virtual int ConnectionExecute(string strSQL, bool bWantReturn)
		{
			return ExecuteNonQuery(strSQL);
		}

		protected virtual int ExecuteNonQuery(string strSQL)
		{
			if (!IsOpen())
			{
				Open();
			}
			// Stays 0 when an override of RaiseError returns without throwing.
			int nAffected = 0;
			using (IDbCommand oCommand = CreateCommand(strSQL, CommandType.Text))
			{
				try
				{
					nAffected = oCommand.ExecuteNonQuery();
				}
				catch (Exception oException)
				{
					RaiseError(ObroViaErrorEnum.ErrExecute, oException, oCommand);
				}
			}
			return nAffected;
		}

		public virtual int ConnectionExecuteStoredProcedure(string strStatement, IDorvolinParameterList oParameterList, bool bWantReturn)
		{
			if (!IsOpen())
			{
				Open();
			}
			int nAffected = 0;
			using (IDbCommand oCommand = CreateCommand(strStatement, CommandType.StoredProcedure))
			{
				try
				{
					AddParameters(oCommand, oParameterList);
					nAffected = oCommand.ExecuteNonQuery();
					// Output values are copied back only after a successful execution.
					RetrieveOutputValues(oCommand, oParameterList);
				}
				catch (Exception oException)
				{
					RaiseError(ObroViaErrorEnum.ErrExecStoredProc, oException, oCommand);
				}
			}
			return nAffected;
		}

		public virtual IDorvolinDataReader ConnectionGetDataReader(string strSQL)
		{
			return ConnectionGetDataReader(strSQL, null);
		}

		/// <summary>Reads statement text whose parameter markers take the values of the list.</summary>
		protected IDorvolinDataReader ConnectionGetDataReader(string strSQL, IDorvolinParameterList oParameterList)
		{
			if (!IsOpen())
			{
				Open();
			}
			using (IDbCommand oCommand = CreateCommand(strSQL, CommandType.Text))
			{
				try
				{
					AddParameters(oCommand, oParameterList);
					return new DorvolinDataReader(oCommand.ExecuteReader());
				}
				catch (Exception oException)
				{
					RaiseError(ObroViaErrorEnum.ErrGetDataReader, oException, oCommand);
					// Rethrows the provider exception if an override of RaiseError returns without
					// throwing, so a reader is never returned for a failed command.
					throw;
				}
			}
		}

		public virtual IDorvolinDataReader ConnectionGetDataReaderFromStoredProcedure(string strName, IDorvolinParameterList oParameterList)
		{
			if (!IsOpen())
			{
				Open();
			}
			using (IDbCommand oCommand = CreateCommand(strName, CommandType.StoredProcedure))
			{
				try
				{
					AddParameters(oCommand, oParameterList);
					return new DorvolinDataReader(oCommand.ExecuteReader());
				}
				catch (Exception oException)
				{
					RaiseError(ObroViaErrorEnum.ErrGetDataReaderFromStoredProc, oException, oCommand);
					throw;
				}
			}
		}

		public virtual void ExecuteCachedItem(TransactionCacheItem oItem)
		{
			// Calls the Connection* methods directly, so a replayed item runs at once instead of
			// being queued again; every non-Text item is run as a stored procedure.
			if (oItem.CommandType == CommandType.Text)
			{
				ConnectionExecute(oItem.Text, false);
			}
			else
			{
				ConnectionExecuteStoredProcedure(oItem.Text, oItem.ParameterList, false);
			}
		}

		/// <summary>The call as statement text: EXEC name value, value, ...</summary>
		public virtual string FormatStoredProcedure(string strName, IDorvolinParameterList oParameterList, bool bAsReader)
		{
			// Values are inlined through SqlFormatter.Format and bAsReader is ignored here; with
			// no parameters the text ends in "EXEC name " with a trailing space.
			return "EXEC " + strName + " " + FormatArguments(oParameterList);
		}

		/// <summary>A query of the function's result: SELECT name(value, ...)</summary>
		public virtual string FormatFunction(string strName, IDorvolinParameterList oParameterList)
		{
			return "SELECT " + strName + "(" + FormatArguments(oParameterList) + ")";
		}

		/// <summary>A query of the function's result with a parameter per value: SELECT name(@a, ...)</summary>
		protected virtual string FormatFunctionCall(string strName, IDorvolinParameterList oParameterList)
		{
			StringBuilder oCall = new StringBuilder("SELECT ").Append(strName).Append('(');
			for (int i = 0; oParameterList != null && i < oParameterList.Count; i++)
			{
				oCall.Append(i > 0 ? ", " : "").Append(ParameterName(oParameterList[i].Name));
			}
			return oCall.Append(')').ToString();
		}

		public virtual string FormatDataReader(string strSql)
		{
			return strSql;
		}

		/// <summary>
		/// Values are joined with a comma and space; a null or empty list gives an empty string.
		/// </summary>
		protected string FormatArguments(IDorvolinParameterList oParameterList)
		{
			StringBuilder oArguments = new StringBuilder();
			for (int i = 0; oParameterList != null && i < oParameterList.Count; i++)
			{
				oArguments.Append(i > 0 ? ", " : "").Append(SqlFormatter.Format(oParameterList[i].Value));
			}
			return oArguments.ToString();
		}

		#endregion Statements and readers

		#region Commands and parameters

		/// <summary>Prefix of parameter names in commands of this database system.</summary>
		protected virtual string ParameterPrefix
		{
			// Overridden by database systems whose parameter names use another prefix;
			// ParameterName and the output lookup both rely on it.
			get { return "@"; }
		}

		protected virtual IDbCommand CreateCommand(string strText, CommandType eCommandType)
		{
			IDbCommand oCommand = m_oConnection.CreateCommand();
			oCommand.CommandText = strText;
			oCommand.CommandType = eCommandType;
			oCommand.CommandTimeout = m_nCommandTimeout;
			// Statements run inside the open provider transaction; outside one this sets null.
			oCommand.Transaction = m_oTransaction;
			return oCommand;
		}

		protected virtual IDbDataParameter CreateParameter(IDbCommand oCommand, IDorvolinParameter oParameter)
		{
			IDbDataParameter oDbParameter = oCommand.CreateParameter();
			oDbParameter.ParameterName = ParameterName(oParameter.Name);
			oDbParameter.Value = SqlFormatter.FormatParameter(oParameter);
			oDbParameter.Direction = GetDirection(oParameter.Direction);
			// Size is set only for a positive length; otherwise the provider chooses it.
			if (oParameter.Length > 0)
			{
				oDbParameter.Size = oParameter.Length;
			}
			// DbType is set only for null values and non-input parameters; input values leave the
			// provider to infer the type from the value.
			if (oDbParameter.Value is DBNull || oDbParameter.Direction != ParameterDirection.Input)
			{
				oDbParameter.DbType = GetDbType(oParameter.DataType);
			}
			return oDbParameter;
		}

		protected string ParameterName(string strName)
		{
			// "id" becomes "@id" and "@id" stays as it is; the check is ordinal, so it is
			// case-sensitive.
			return strName.StartsWith(ParameterPrefix, StringComparison.Ordinal) ? strName : ParameterPrefix + strName;
		}

		protected void AddParameters(IDbCommand oCommand, IDorvolinParameterList oParameterList)
		{
			for (int i = 0; oParameterList != null && i < oParameterList.Count; i++)
			{
				oCommand.Parameters.Add(CreateParameter(oCommand, oParameterList[i]));
			}
		}

		/// <summary>Copies the values of output, input/output and return parameters back into the list.</summary>
		protected void RetrieveOutputValues(IDbCommand oCommand, IDorvolinParameterList oParameterList)
		{
			for (int i = 0; oParameterList != null && i < oParameterList.Count; i++)
			{
				IDorvolinParameter oParameter = oParameterList[i];
				if (GetDirection(oParameter.Direction) != ParameterDirection.Input)
				{
					// The parameter is found by the same prefixed name that CreateParameter gave
					// it.
					oParameter.Value = ((IDataParameter)oCommand.Parameters[ParameterName(oParameter.Name)]).Value;
				}
			}
		}

		internal static ParameterDirection GetDirection(DorvolinParameterDirection eDirection)
		{
			switch (eDirection)
			{
				case DorvolinParameterDirection.DorvolinParamInputOutput:
				case DorvolinParameterDirection.EMBEDEDINPUTOUTPUT:
				// RetVal maps to InputOutput, unlike ReturnValue just below; every unlisted
				// direction becomes Input.
				case DorvolinParameterDirection.DorvolinParamRetVal:
					return ParameterDirection.InputOutput;
				case DorvolinParameterDirection.DorvolinParamOutput:
				case DorvolinParameterDirection.DorvolinParamOutputCursor:
				case DorvolinParameterDirection.EMBEDEDOUTPUT:
					return ParameterDirection.Output;
				case DorvolinParameterDirection.DorvolinParamReturnValue:
					return ParameterDirection.ReturnValue;
				default:
					return ParameterDirection.Input;
			}
		}

		protected static DbType GetDbType(ObroViaDataTypeEnum eDataType)
		{
			switch (eDataType)
			{
				case ObroViaDataTypeEnum.dorvolinInt32:
					return DbType.Int32;
				case ObroViaDataTypeEnum.DorvolinTypeDouble:
					return DbType.Double;
				case ObroViaDataTypeEnum.DorvolinTypeBoolean:
					return DbType.Boolean;
				case ObroViaDataTypeEnum.OBROVIA_DT_DATE_TIMESTAMP:
					return DbType.DateTime;
				case ObroViaDataTypeEnum.DorvolinTypeBinary:
					return DbType.Binary;
				default:
					// Every unlisted data type is bound as String.
					return DbType.String;
			}
		}

		#endregion Commands and parameters

		#region Not supported by default

		public virtual bool SupportsBlobs()
		{
			return false;
		}

		public virtual bool SupportsExecuteImmediate()
		{
			return false;
		}

		public virtual IDorvolinBlobReader GetBlobs(string strTable, string strParentIDField, int nParentID, string strIDField, int nID, string strMiscField, string strBlobField)
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
			return null;
		}

		public virtual void PutBlob(string strFilename, string strTable, string strParentIDField, int nParentID, string strIDField, int nID, string strBlobField)
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		}

		public virtual string[] Check()
		{
			// Null means no check report.
			return null;
		}

		public virtual void Repair()
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		}

		public virtual void Compact()
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		}

		public virtual string[] GetSchema()
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
			return null;
		}

		public virtual void ChangePassword(string strUserID, string strOld, string strNew)
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		}

		public virtual void DeleteDatabase()
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		}

		public virtual void SetConnection(object oConnection)
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		}

		public virtual void VerifyDatabaseIsEmpty()
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		}

		#endregion Not supported by default

		#region IDisposable

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool bIsDisposing)
		{
			if (bIsDisposing)
			{
				// The transaction is disposed before the connection it belongs to.
				DisposeTransaction();
				if (m_oConnection != null)
				{
					m_oConnection.Dispose();
				}
			}
		}

		#endregion IDisposable
	}
}
