/*
 * Declares the COM-visible contracts of the database layer. A connection opens, runs SQL and
 * stored procedures, manages transactions and a transaction cache, and hands out forward-only
 * readers. The file also declares the parameter and parameter-list types those calls take, the
 * per-system literal formatter, and the column-value and table-constraint collections.
 * DorvolinDataReader, DorvolinParameter and DorvolinSqlFormatterHelper implement the reader, the
 * parameter and the SQL Server formatter.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Galtarix.IObroVia
{
	/// <summary>
	/// A connection to one database, whatever its system.
	/// </summary>
	[ComVisible(true)]
	public interface IDorvolinConnection : IDisposable
	{
		string Name { get; }
		DorvolinVersionEnum Version { get; }
		DorvolinEditionEnum Edition { get; }
		DorvolinConnectionTypeEnum ConnectionType { get; }
		string ConnectionString { get; }
		DorvolinTransactionIsolationLevelEnum TransactionIsolationLevel { get; set; }
		bool TransactionCacheRetryEnabled { get; set; }
		IDorvolinSQLFormatterHelper FormatterHelper { get; }
		bool SupportsJoins { get; }
		bool SupportsRepair { get; }
		bool CanHavePartialFlush { get; set; }
		string OutputCommandTextFile { get; }
		bool OutputCommandToText { set; }

		void Init(string strDbPath, bool bExclusive, bool bReadOnly, string strPwd);
		void Open();
		void Create();
		void Close();
		bool IsOpen();

		void BeginTransaction();
		void CommitTransaction();
		void RollbackTransaction();
		bool IsInTransaction();
		/// <summary>
		/// In ObroViaMultiTransactionCache, a flush runs the cached items inside one database
		/// transaction, rolls back and rethrows on failure, and keeps that set so that a resubmit
		/// can run it again.
		/// </summary>
		void FlushTransactionCache();
		void ResubmitTransactionCache();
		void InitTransactionCache();
		bool IsLastItemInCacheBeginTx();
		string DumpTransCache();

		int Execute(string strSQL, bool bWantReturn);
		int ExecuteStoredProc(string strName, IDorvolinParameterList oParameterList, bool bWantReturn, bool bExplicitLocking);
		int ExecuteStoredProcAsReader(string strName, IDorvolinParameterList oParameterList, bool bWantReturn, bool bExplicitLocking);
		IDorvolinDataReader GetDataReader(string strSQL);
		IDorvolinDataReader GetDataReaderFromStoredPro(string strName, IDorvolinParameterList oParameterList, bool bExplicitLocking);
		IDorvolinDataReader GetDataReaderFromFunction(string strName, IDorvolinParameterList oParameterList);

		bool SupportsBlobs();
		bool SupportsExecuteImmediate();
		IDorvolinBlobReader GetBlobs(string strTable, string strParentIDField, int nParentID, string strIDField, int nID, string strMiscField, string strBlobField);
		void PutBlob(string strFilename, string strTable, string strParentIDField, int nParentID, string strIDField, int nID, string strBlobField);

		string[] Check();
		void Repair();
		void Compact();
		string[] GetSchema();
		void ChangePassword(string strUserID, string strOld, string strNew);
		void DeleteDatabase();
		void SetConnection(object oConnection);
		void VerifyDatabaseIsEmpty();
	}

	/// <summary>
	/// A forward-only reader over the rows of a query.
	/// </summary>
	[ComVisible(true)]
	public interface IDorvolinDataReader
	{
		/// <summary>
		/// DorvolinDataReader starts on the first row, so a loop tests IsEOF before reading fields
		/// and calls MoveNextRow afterwards. MoveNextRow returns false once it moves past the last
		/// row.
		/// </summary>
		bool IsEOF();
		bool MoveNextRow();
		/// <summary>
		/// nField is a zero-based column index from 0 to GetFieldCount() - 1 and is passed straight
		/// to the provider.
		/// </summary>
		object GetFieldValue(int nField);
		string GetFieldName(int nField);
		int GetFieldCount();
		ObroViaDataTypeEnum GetFieldDataType(int nField);
		void CloseReader();
	}

	[ComVisible(true)]
	public interface IDorvolinParameter
	{
		/// <summary>
		/// Only Value is settable through this interface, while DorvolinParameter also exposes
		/// setters for the other properties.
		/// </summary>
		string Name { get; }
		object Value { get; set; }
		DorvolinParameterDirection Direction { get; }
		ObroViaDataTypeEnum DataType { get; }
		int Length { get; }
	}

	[ComVisible(true)]
	public interface IDorvolinParameterList
	{
		int Count { get; }
		IDorvolinParameter this[int nIndex] { get; }
		IDorvolinParameter GetParameter(string strName);
		/// <summary>
		/// ObroViaMultiTransactionCache keeps a call whose list reports output parameters as a
		/// stored-procedure item, rather than caching it as the text of the call.
		/// </summary>
		bool HasOutParameter { get; }
		bool HasEmbededOutputParameter { get; }
		int TransactionCacheSize { get; }
	}

	/// <summary>
	/// Literal formats of one database system.
	/// </summary>
	[ComVisible(true)]
	public interface IDorvolinSQLFormatterHelper
	{
		/// <summary>
		/// DorvolinSQLFormatter passes strDate already formatted in invariant culture as yyyy-MM-dd
		/// HH:mm:ss, with .fff added for timestamps, so an implementation need not format the date
		/// itself.
		/// </summary>
		string DateFormat(string strDate);
		string BooleanFormat(bool bValue);
		string StringFormat(string strValue);
		string FormatColumnName(string strColumnName);
		/// <summary>
		/// In DorvolinSqlFormatterHelper this method requires a non-null string; StringFormat maps
		/// null to empty before calling it and so yields N''.
		/// </summary>
		string ReplaceSingleQuotes(string strValue);
	}

	/// <summary>
	/// Reader of large binary columns; no connection of this layer supports one.
	/// </summary>
	[ComVisible(true)]
	public interface IDorvolinBlobReader
	{
	}

	[ComVisible(true)]
	public interface IDorvolinColumnValues
	{
		void AddValue(string strTableName, string strColumnName, object oValue);
		void AddValue2(string strTableName, string strColumnName, object oLookupValue, object oValue);
		string Format(string strTable, string strColumnName, object oDefaultValue, IDorvolinSQLFormatterHelper oFormatterHelper);
	}

	[ComVisible(true)]
	public interface IDorvolinTableConstraint
	{
		string TableName { get; set; }
		ICollection Columns { get; }
		void AddColumn(string strColumnName);
		bool HasColumn(string strColumnName);
		void AddPrimaryKeyColumn(string strPrimaryKeyColumnName);
		string[] GetPrimaryKeyColumns();
	}

	[ComVisible(true)]
	public interface IDorvolinTableConstraints
	{
		int Count { get; }
		void Add(IDorvolinTableConstraint oITableConstraint);
		/// <summary>
		/// GetTables and Columns return the non-generic ICollection, so their items come back as
		/// object and need a cast.
		/// </summary>
		ICollection GetTables();
		IDorvolinTableConstraint GetTableConstraint(string strName);
	}
}
