/*
 * Declares the numeric codes that the layer shares with its COM clients. These cover error codes
 * in blocks starting at 1, 0x100, 0x200, 0x300 and 0xFD0, plus versions, editions, connection
 * types, isolation levels, data types and parameter directions. It also holds the stored text
 * names of the database systems. ObroViaException ORs an error code with 0x80040000 to form its
 * HRESULT, and it uses the member name as the message when none is given, so renaming a member
 * changes message text.
 */
using System;

namespace Galtarix.IObroVia
{
	/// <summary>
	/// Error codes of the database layer. ObroViaException.ErrorCode carries the code in its low 16 bits.
	/// </summary>
	public enum ObroViaErrorEnum
	{
		/// <summary>
		/// Members without a value count up from the one before, so this block runs from 1 to 15
		/// (ErrCompact); inserting a member shifts every later code.
		/// </summary>
		ErrNotImplemented = 1,
		ErrInitConnection,
		ErrOpenExisting,
		ErrCloseConnection,
		ErrBeginTransaction,
		ErrCommitTransaction,
		ErrRollbackTransaction,
		ErrTransactionExists,
		ErrTransactionNotInProgress,
		ErrExecute,
		ErrExecStoredProc,
		ErrExecuteCachedItem,
		ErrGetDataReader,
		ErrGetDataReaderFromStoredProc,
		ErrCompact,

		/// <summary>
		/// This block runs from 0x100 to 0x10F, and its explicit start keeps these codes fixed
		/// while the block above stays below 0x100.
		/// </summary>
		OBROVIA_ARG_TOO_LONG = 0x100,
		OBROVIA_COLUMN_NOT_FOUND,
		OBROVIA_DEAD_LOCKED,
		OBROVIA_DUPLICATE,
		OBROVIA_FAILED_TO_LOGON,
		OBROVIA_INVALID,
		OBROVIA_INVALID_ARG,
		OBROVIA_INVALID_INPUT,
		OBROVIA_INVALID_OPERATION,
		OBROVIA_INVALID_TYPE,
		OBROVIA_NOT_AVAILABLE,
		OBROVIA_NOT_FOUND,
		OBROVIA_NOT_OPEN,
		OBROVIA_PERMISSION_DENIED,
		OBROVIA_QUERY_FAILED,
		OBROVIA_WRONG_CURSOR_TYPE,

		OBROVIA_E_ACCESS_DENIED = 0x200,
		OBROVIA_E_CANNOT_USE_SQLSERVER_OBJECTS,
		OBROVIA_E_CLOSED_RECORDSET,
		OBROVIA_E_CONNECTION_NOT_FOUND,
		OBROVIA_E_DBLOGINFAILED,
		OBROVIA_E_DUPLICATE_PRIMARY_KEY,
		OBROVIA_E_GENERIC_SQL_CONNECTION_ERROR,
		OBROVIA_E_INTEGRITY_CONSTRAINT_VIOLATION,
		OBROVIA_E_INVALID_ACTIVATOR,
		OBROVIA_E_INVALID_AUTH_TYPE,
		OBROVIA_E_INVALID_QUERY,
		OBROVIA_E_INVALID_QUERY_DECLARATION,
		OBROVIA_E_INVALID_SQL_FROM_XML_CONN,
		OBROVIA_E_INVALID_STATEMENT_CURSOR_POSITION,
		OBROVIA_E_INVALID_STATEMENT_PARAMETER,
		OBROVIA_E_INVALID_STATEMENT_ROWSET,
		OBROVIA_E_INVALID_TRANSACTION_OPERATION,
		OBROVIA_E_MISSING_ACTIVATOR,
		OBROVIA_E_NETWORKIOERROR,
		OBROVIA_E_NOT_IMPLEMENTED,
		OBROVIA_E_QUERY_DESIDE_CONSISTENCY,
		OBROVIA_E_QUERY_STATEMENT_IMMUTABILITY,
		OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
		OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
		OBROVIA_E_TRANSACTION_FAILED,
		/// <summary>
		/// Counted from 0x200, this member is 0x219, so ObroViaException reports it as HRESULT
		/// 0x80040219.
		/// </summary>
		OBROVIA_E_UNSUPPORTED_DBMS,
		OBROVIA_E_UNSUPPORTED_SQL,

		ObroVia_AddonBackupSqlDbFailed = 0x300,
		ObroVia_AddonUpgradeDbFailed,
		eFLUSH_NoCommitOccurred,
		eObroVia_Dbms_MsSql_ConnectionOpen_E_INCORRECTPASSWORD,
		obroViaDO_Error,
		obroViaUnsupportedFunction,

		/// <summary>
		/// This block counts from 0xFD0 to 0xFD5 through TransactionMismatch; DatabaseLocked is set
		/// to 0xFDA explicitly, which leaves 0xFD6 to 0xFD9 unused.
		/// </summary>
		eDatabase_Operation_General_NetworkIOProblem = 0xFD0,
		eDatabase_Operation_General_ServerProblem,
		eDatabase_Operation_General_AccessDenied,
		eDatabase_Operation_General_DuplicateKey,
		eDatabase_Operation_General_LockTimeout,
		eDatabase_Operation_General_TransactionMismatch,
		/// <summary>The database is in use by another session (part 046 tests for 0xFDA).</summary>
		eDatabase_Operation_General_DatabaseLocked = 0xFDA,
	}

	/// <summary>Database versions a connection reports.</summary>
	public enum DorvolinVersionEnum
	{
		KFXVER_NONE = 0,
		OBROVIA_VERSION_50 = 50,
		OBROVIA_VERSION_55 = 55,
		OBROVIA_VERSION_60 = 60,
		KFXVER_901_IE_1_SP_2 = 90102,
		/// <summary>
		/// These values are explicit and not in declaration order: this member, 2000, is below the
		/// 90102 declared before it.
		/// </summary>
		DorvolinVersionAccess2000 = 2000,
	}

	public enum DorvolinEditionEnum
	{
		OBROVIA_EDITION_DEFAULT = 0,
		DorvolinEditionCompact,
		DorvolinEditionServer,
	}

	public enum DorvolinConnectionTypeEnum
	{
		/// <summary>
		/// No member has the value 0, so a default-initialised field of this type matches none of
		/// them.
		/// </summary>
		DorvolinConnNetAccess = 1,
		DorvolinConnMsSql,
		DorvolinConnOracle,
		DorvolinConnIbmDb2,
		OBROVIA_CONNECTION_XML_1_0,
	}

	public enum DorvolinTransactionIsolationLevelEnum
	{
		OBROVIA_TRANSACTIONISOLATIONLEVEL_READUNCOMMITTED = 0,
		OBROVIA_TRANSACTIONISOLATIONLEVEL_READCOMMITTED,
		OBROVIA_TRANSACTIONISOLATIONLEVEL_REPEATABLEREAD,
		OBROVIA_TRANSACTIONISOLATIONLEVEL_SERIALIZABLE,
	}

	/// <summary>Data types of parameters and reader fields.</summary>
	public enum ObroViaDataTypeEnum
	{
		/// <summary>
		/// DorvolinDataReader.GetFieldDataType can yield every member here except DorvolinTypeMemo.
		/// DorvolinSQLFormatter handles only OBROVIA_DT_DATE_TIMESTAMP separately, so that it keeps
		/// milliseconds.
		/// </summary>
		DorvolinTypeChar = 1,
		DorvolinTypeMemo,
		dorvolinInt32,
		DorvolinTypeDouble,
		DorvolinTypeBoolean,
		OBROVIA_DT_DATE_TIMESTAMP,
		DorvolinTypeBinary,
	}

	/// <summary>
	/// Parameter directions. The upper-case names are those of the parameter list; EMBEDED* mark
	/// output parameters that a cached batch reads back at commit.
	/// </summary>
	public enum DorvolinParameterDirection
	{
		DorvolinParamInput = 1,
		DorvolinParamOutput,
		DorvolinParamInputOutput,
		DorvolinParamReturnValue,
		DorvolinParamRetVal,
		DorvolinParamOutputCursor,
		EMBEDEDOUTPUT,
		EMBEDEDINPUTOUTPUT,
		/// <summary>
		/// These are aliases of 2 and 3; with two names on one value, Enum.ToString may return
		/// either name.
		/// </summary>
		OUTPUT = DorvolinParamOutput,
		INPUTOUTPUT = DorvolinParamInputOutput,
	}

	/// <summary>Names that the configuration stores for each database system.</summary>
	public static class Constants
	{
		public const string DbmsStandard = "Standard";
		public const string DbmsSqlServer = "SQL-Server";
		public const string DbmsOracle = "Oracle";
		public const string DbmsIbmDb2 = "IBM-DB2";
		/// <summary>
		/// The authentication name SqlServer differs from the database system name SQL-Server, so
		/// the two sets cannot stand in for each other.
		/// </summary>
		public const string AuthenticationSqlServer = "SqlServer";
		public const string AuthenticationWindows = "Windows";
	}
}
