using System;
using System.Data;
using System.Reflection;
using Galtarix.IObroVia;
using Galtarix.ObroVia;
// Core library
namespace Galtarix.ObroVia
{
	internal interface IAcSystemWorkspace
	{
		/// <summary>
		/// Create instance of database (called from ACSystem).
		/// </summary>
		/// <returns>IDorvolinConnection object.</returns>
		IDorvolinConnection CreateDatabase();
		/// <summary>
		/// Overload that takes the target database's configuration explicitly.
		/// </summary>
		IDorvolinConnection CreateDatabase(IDorvolinConfig oConfig);

		/// <summary>
		/// Create instance of database connection (called anywhere but where there are
		/// obvious advantages to using CreateConnection(IDorvolinConfig config)).
		/// </summary>
		IDorvolinConnection CreateConnection();
		/// <summary>
		/// Returns a separate connection for statistics data.
		/// </summary>
		IDorvolinConnection CreateStatsConnection();

		/// <summary>
		/// Create instance of database connection with the given configuration.
		/// </summary>
		/// <param name="oConfig">Configuration describing the database to connect to.</param>
		IDorvolinConnection CreateConnection(IDorvolinConfig oConfig);

		/// <summary>
		/// Connect with an already-initialized IDorvolinConfig.  This function
		/// is usually useful when subclasses want to override AcSystemWorkspace,
		/// for instance when they're using a custom class for CreateOld()
		/// which would squirrel away some bits of the passed-in connection,
		/// for instance.
		/// </summary>
		IDorvolinConnection ConnectWithConfig(IDorvolinConfig oConfig);
		/// <summary>
		/// strACSystem identifies the system whose existing database is opened.
		/// </summary>
		IDorvolinConnection OpenOldDatabase(IDorvolinConfig oConfig, string strACSystem);
		IDorvolinConnection OpenOldMsdeBatchCat(string strMsdeFile);

		void Backup();

		IDorvolinConnection OpenForUpgrade();

		/// <summary>
		/// Write-only; pairs with OutputCommandTextFile, which names the file that receives the
		/// command text.
		/// </summary>
		bool OutputCommandToText { set; }
		string OutputCommandTextFile { get; set; }
	} // interface IAcSystemWorkspace

	/// <summary>
	/// Database-specific application settings.
	/// </summary>
	public interface IAppSettings
	{
		/// <summary>
		/// Each property returns the setting for that DBMS as a string.
		/// </summary>
		string IbmDb2 { get; }
		string Oracle { get; }
	} // interface IAppSettings

	/// <summary>
	/// Requires implementors to implement an object whose only function is to return a data supplier.
	/// </summary>
	public interface IDataProvider
	{
	// Driver loading
		/// <summary>
		/// Gets the assembly of the data provider.
		/// </summary>
		System.Reflection.Assembly Assembly { get; }

		/// <summary>
		/// Tells callers whether the loaded provider assembly is a version this layer accepts.
		/// </summary>
		Boolean IsSupportedDataProviderVersion { get; }

		/// <summary>
		/// Method to create an IDbConnection object.
		/// </summary>
		IDbConnection CreateConnection();

		/// <summary>
		/// Method to create a parameter of whatever type the provider needs at execution-time.
		/// </summary>
		IDbDataParameter CreateParameter();
	}

	/// <summary>
	/// Interface containing methods for all connections that only
	/// the connection object is to invoke.
	/// This interface defines all common methods that need not be 
	/// seen in the IDorvolinConnection interface by other code, but need to
	/// be seen from the IDorvolinConnection implementors.
	/// </summary>
	internal interface IDorvolinConnectionMethods
	{
		/// <summary>
		/// Execute a query operation
		/// </summary>
		int ConnectionExecute(string strSQL, bool bWantReturn);

		/// <summary>
		/// Execute procedures such as delete, update and insert.
		/// </summary>
		int ConnectionExecuteStoredProcedure(string strStatement, IDorvolinParameterList oParameterList, bool bWantReturn);

		/// <summary>
		/// Reports whether a parameter list is too large to hold in the transaction cache.
		/// </summary>
		bool IsTooBigForCache(IDorvolinParameterList oParameterList);

		/// <summary>
		/// Get a reader for a given SQL Statement
		/// </summary>
		IDorvolinDataReader ConnectionGetDataReader(string strSQL);

		/// <summary>
		/// Get a reader for a given stored procedure
		/// </summary>
		IDorvolinDataReader ConnectionGetDataReaderFromStoredProcedure(string strName, IDorvolinParameterList oParameterList);

		/// <summary>
		/// These return statement text rather than executing anything.
		/// </summary>
		string FormatBeginTransaction();

		string FormatCommit();

		/// <summary>
		/// Connection-level RollbackTransaction
		/// </summary>
		void ConnectionExecuteRollbackTransaction();
		/// <summary>
		/// Connection-level BeginTransaction
		/// </summary>
		void ConnectionBeginTransaction();

		/// <summary>
		/// Connection-level CommitTransaction, used by TC or client code
		/// (for instance, when re-executing the TC, or a high-level client
		/// calling BeginTransaction/CommitTransaction/RollbackTransaction on
		/// a connection).
		/// </summary>
		void ConnectionCommitTransaction();
		/// <summary>
		/// Connection-level RollbackTransaction, as above.
		/// </summary>
		void ConnectionRollbackTransaction();

		/// <summary>
		/// Dispose the current transaction in a connection
		/// </summary>
		void DisposeTransaction();

		/// <summary>
		/// Get a formatted string for a given stored procedure
		/// so that it can be cached.
		/// </summary>
		string FormatStoredProcedure(string strName, IDorvolinParameterList oParameterList, bool bAsReader);

		/// <summary>
		/// Get a formatted string for a given function
		/// so that it can be cached.
		/// </summary>
		string FormatFunction(string strName, IDorvolinParameterList oParameterList);

		/// <summary>
		/// Returns the SQL used to open a reader; may be the input unchanged.
		/// </summary>
		string FormatDataReader(string strSql);

		/// <summary>
		/// Execute cached item in the transaction cache.
		/// </summary>
		void ExecuteCachedItem(TransactionCacheItem oItem);

	} // interface IDorvolinConnectionMethods
} // Galtarix.ObroVia
