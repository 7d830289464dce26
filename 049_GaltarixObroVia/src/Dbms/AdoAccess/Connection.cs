using System;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Runtime.InteropServices;
using Galtarix.MSJRO.Interop;
using Galtarix.IObroVia;
using Galtarix.RENLETEC.Interop;
// Core library
namespace Galtarix.ObroVia.Dbms.AdoAccess
{
	/// <summary>
	/// Class for dealing with Jet databases via ADO.NET Connections
	/// </summary>
	internal class Connection : DorvolinConnection, IDorvolinConnectionMethods
	{
		#region Constants
		// Constants for OleDb connections
		private const string cm_strProvider = "Provider=Microsoft.Jet.OLEDB.4.0;";
		/// <summary>
		/// Every fragment after the data source starts with ';' because it is appended directly
		/// after the file path.
		/// </summary>
		private const string cm_strDataSource = "Data Source=";
		/// <summary>
		/// Jet reads Mode as a set of flags, so this denies other opens both read and write access
		/// while the connection is held.
		/// </summary>
		private const string cm_strExclusive = ";Mode=Share Deny Read|Share Deny Write";
		/// <summary>
		/// Turns off OLE DB session pooling, so closing the connection releases the file. DoCompact
		/// strips this exact text back out, so the two must stay identical.
		/// </summary>
		private const string cm_strDisableResourcePooling = ";OLE DB SERVICES= -2";
		/// <summary>
		/// Passed as plain SQL through Execute rather than through an OleDbTransaction object, so
		/// commands created later are not enlisted in anything.
		/// </summary>
		private const string cm_strBeginTransaction = "BEGIN TRANSACTION";
		private const string cm_strCommitTransaction = "COMMIT TRANSACTION";
		private const string cm_strRollbackTransaction = "ROLLBACK TRANSACTION";
		
		#endregion Constants
		
		#region Fields
		// Connection parameters
		private string m_strFile;
		private string m_strPassword;
		
		/// <summary>
		/// Tracks only transactions started through BeginTransaction; SQL that begins or ends a
		/// transaction directly through Execute does not update it.
		/// </summary>
		private bool   m_bIsInTransaction;
		/// <summary>
		/// Makes Dispose safe to call more than once.
		/// </summary>
		private bool   m_bAlreadyDisposed;
		#endregion Fields
		
		#region Constructors and Initializers
		/// <summary>
		/// Default constructor
		/// </summary>
		public Connection() : base()
		{
			// Constructor can be empty
			// We can intialize the connection string with a call to Init()
			m_oConnection = new OleDbConnection();
		} // Default constructor
		
		/// <summary>
		/// Construct with a valid database metafile
		/// </summary>
		/// <param name="strDbFile">Database metafile</param>
		public Connection(string strDbFile) : base()
		{
			m_oConnection = new OleDbConnection();
			// The constructors always open shared and read/write. The password must not be null,
			// because Init reads its Length.
			Init(strDbFile, false, false, "");
		} // Construct with one input argument
		
		/// <summary>
		/// Construct with a valid database metafile and password
		/// </summary>
		/// <param name="strDbFile">Database metafile</param>
		/// <param name="strPwd">Password to be used on this connection</param>
		public Connection(string strDbFile, string strPwd) : base()
		{
			m_oConnection = new OleDbConnection();
			Init(strDbFile, false, false, strPwd);
		} // Construct with two input arguments
		
		/// <summary>
		/// Initialize the connection object
		/// </summary>
		/// <param name="strDbPath">Database metafile</param>
		/// <param name="bExclusive">True  - exclusive, open a Jet database to use it exclusively by one user(no share on both read and write).  
		///                                        The engine also checks if the database is already opened exclusively by another user before opening it.
		///                          False - shared, open a Jet database to share it among multiple users(share on both read and write)</param>
		/// <param name="bReadOnly">True  - read only, open a Jet database to read it.  
		///                         False - read/write, open a Jet database to read and modify it.</param>
		/// <param name="strPwd">Password to be used on this connection</param>
		public override void Init(string strDbPath, bool bExclusive, bool bReadOnly, string strPwd)
		{
			try
			{
				m_strFile = strDbPath;
				m_strPassword = strPwd;

				// Create the provider and source part of the ConnectionString,
				// with resource pooling disabled
				string strConnectionString = cm_strProvider + cm_strDataSource + m_strFile + cm_strDisableResourcePooling;

				// Add exclusive mode
				// NOTE that this isn't 'foolproof' as it relies on the "exclusive"
				// flag being used to open the DB whether it's created via
				// this code, or another (VB.NET, VC++, etc.).
				if (bExclusive)
				{
					// The Mode flags are only added here; bReadOnly is accepted but never changes
					// the connection string.
					strConnectionString = strConnectionString + cm_strExclusive;
				}

				// Add password (if one exists)
				if (m_strPassword.Length > 0)
				{
					// The password goes into the string unescaped, so a ';' inside it would break
					// the connection string.
					strConnectionString = strConnectionString
										+ ";Jet OLEDB:Database Password=" + m_strPassword;
				}

				// Setting ConnectionString on an open OleDbConnection throws, so Init is only
				// meant to run while the connection is closed.
				m_oConnection.ConnectionString = strConnectionString;
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrInitConnection, Ex);
			}
		} // Init(bool, bool, string)

		#endregion Constructors adn Initializers
		
		#region Inherited abstract properties
		
		/// <summary>
		/// Gets the connection name, here is a full path to the data file.
		/// </summary>
		public override string Name
		{
			get { return m_strFile; }
		} // Name property
		
		/// <summary>
		/// Determines whether a connection type supports joins
		/// </summary>
		public override bool SupportsJoins
		{
			get { return true; }
		} // SupportsJoins
		
		/// <summary>
		/// Connection version type, here is an Access2000 type.
		/// </summary>
		public override DorvolinVersionEnum Version
		{
			get { return DorvolinVersionEnum.DorvolinVersionAccess2000; }
		} // Version Property
		
		/// <summary>
		/// Edition type of access, here is a compact edition.
		/// </summary>
		public override DorvolinEditionEnum Edition
		{
			get { return DorvolinEditionEnum.DorvolinEditionCompact; }
		} // Edition Property
		
		/// <summary>
		/// Connection type of dbms type, here is an ADO.NetAccess type.
		/// </summary>
		public override DorvolinConnectionTypeEnum ConnectionType
		{
			get { return DorvolinConnectionTypeEnum.DorvolinConnNetAccess; }
		} // ConnectionType Property
		
		/// <summary>
		/// Gets raw connection string
		/// </summary>
		public override string ConnectionString
		{
			get { return m_oConnection.ConnectionString; }
		} // ConnectionString
		
		/// <summary>
		/// NOT USED; Access doesn't use the transaction cache
		/// </summary>
		public override bool TransactionCacheRetryEnabled
		{
			get { return false; }
			set { /* do nothing*/ }
		} // TransactionCacheRetryEnabled
		
		public override IDorvolinSQLFormatterHelper FormatterHelper
		{
			// Returns a new instance on every get; FormatterHelper holds no state.
			get { return new FormatterHelper(); }
		}
		
		#endregion Inherited abstract properties
		
		#region Inherited Abstract Methods
		/// <summary>
		/// Open an existing data file 
		/// </summary>
		public override void Open()
		{
			try
			{
				// Open is a no-op unless the state is exactly Closed, so calling it on an open or
				// broken connection does nothing.
				if (m_oConnection.State == System.Data.ConnectionState.Closed)
				{
					m_oConnection.Open();
				}
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrOpenExisting, Ex);
			}
		} // Open()


		/// <summary>
		/// Irrelevant for Access
		/// </summary>
		public override void Create()
		{
			// Do absolutely nothing (EWRBC)
		}


		/// <summary>
		/// Close the given database
		/// </summary>
		public override void Close()
		{
			try
			{
				if (m_oConnection.State != System.Data.ConnectionState.Closed)
				{
					m_oConnection.Close();
				}

				string strConnectionString = m_oConnection.ConnectionString;
				// Necessary to have the garbage collector release the DB file.
				m_oConnection.Dispose();
				m_oConnection = new OleDbConnection(strConnectionString);
				// Releasing the pool and forcing a collection frees any lingering handles, so the
				// file can be moved or deleted right after Close.
				OleDbConnection.ReleaseObjectPool();
				GC.Collect();
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrCloseConnection, Ex);
			}
		} // Close()

		/// <summary>
		/// Check to see if the connection is open
		/// </summary>
		/// <returns>True if the connection is open</returns>
		public override bool IsOpen()
		{
			return (m_oConnection.State == System.Data.ConnectionState.Open) ? true : false;
		} // IsOpen()

		/// <summary>
		/// Start a transaction
		/// </summary>
		public override void BeginTransaction()
		{
			if (m_bIsInTransaction)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrTransactionExists);
			}

			// The flag is set before the SQL runs and reset in the catch, so a failed BEGIN leaves
			// the connection not in a transaction.
			m_bIsInTransaction = true;

			try
			{
				Execute(cm_strBeginTransaction, false);
			}
			catch (Exception Ex)
			{
				m_bIsInTransaction = false;
				ObroViaException.Raise(ObroViaErrorEnum.ErrBeginTransaction, Ex);
			}
		} // BeginTransaction()
		
		/// <summary>
		/// Commit an in-progress transaction
		/// </summary>
		public override void CommitTransaction()
		{
			if (!m_bIsInTransaction)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrTransactionNotInProgress);
			}
			
			try
			{
				Execute(cm_strCommitTransaction, false);
				// The flag is cleared only if the commit succeeds; after a failed commit the
				// caller can still roll back.
				m_bIsInTransaction = false;
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrCommitTransaction, Ex);
			}
		} // CommitTransaction()
		
		/// <summary>
		/// Rollback an in-progress transaction
		/// </summary>
		public override void RollbackTransaction()
		{
			if (!m_bIsInTransaction)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrTransactionNotInProgress);
			}

			try
			{
				Execute(cm_strRollbackTransaction, false);
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrRollbackTransaction, Ex);
			}
			finally
			{
				// Unlike commit, a rollback always clears the flag, even when the ROLLBACK
				// statement fails.
				m_bIsInTransaction = false;
			}
		} // RollbackTransaction()

		/// <summary>
		/// Force a flush of the transaction cache
		/// </summary>
		public override void FlushTransactionCache()
		{
			// Note that FlushTransactionCache() does nothing for Access databases --
			// TransactionCacheRetryEnabled is always false
		} // FlushTransactionCache()
		
		/// <summary>
		/// Reexecute the transaction cache. NOT USED.
		/// </summary>
		public override void ResubmitTransactionCache()
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		} // ResubmitTransactionCache()
		
		/// <summary>
		/// Discard the transaction cache. NOT USED.
		/// </summary>
		public override void InitTransactionCache()
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		} // InitTransactionCache()
		
		/// <summary>
		/// Execute a SQL statement directly
		/// </summary>
		/// <param name="strSQL">SQL Statement to be executed</param>
		/// <param name="bWantReturn">True - want to return the number of rows that were modified by the query</param>
		public override int Execute(string strSQL, bool bWantReturn)
		{
			// Always returns the affected-row count; bWantReturn is ignored. When an error occurs,
			// Raise is expected to throw, otherwise 0 would be returned.
			int nAffected = 0;
			try
			{
				using (OleDbCommand oCommand = GetDbCommand(strSQL, CommandType.Text))
				{
					nAffected = oCommand.ExecuteNonQuery();
				}
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrExecute, Ex);
			}

			return nAffected;
		} // Execute() [1]
		
		/// <summary>
		/// Execute a stored procedure, with support for InputOutput parameters only.
		/// </summary>
		/// <param name="strName">Name of the stored procedure to be called.</param>
		/// <param name="oParameterList">Input parameters for the stored procedure.</param>
		/// <param name="bWantReturn">True - want to return the number of rows that were modified by the query, false - otherwise.</param>
		/// <param name="bExplicitLocking">N/A for this DBMS.  True - cursor using an optimistic lock on the appropriate records, false - optimistic lock on each record</param>
		public override int ExecuteStoredProc(string strName, IDorvolinParameterList oParameterList, bool bWantReturn, bool bExplicitLocking)
		{
			int nAffected = 0;
			try
			{
				using (OleDbCommand oCommand = GetDbCommand(strName, CommandType.StoredProcedure))
				{
					IDorvolinParameter oParameter = null;
					// Throws if oParameterList is null. OleDb binds parameters by position, not by
					// name, so the list order must match the procedure's parameter order.
					for (int nParameter = 0; nParameter < oParameterList.Count; nParameter++)
					{
						oParameter = oParameterList[nParameter]; // Held to the end of the loop b/c of COM limitation
						// Apply formatting
						Object oValue = SqlFormatter.FormatParameter(oParameter);
						// Every parameter is added as input only; Direction is ignored here,
						// unlike in AddCommand.
						oCommand.Parameters.AddWithValue(oParameter.Name, oValue);
					}
					nAffected = oCommand.ExecuteNonQuery();
				}
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrExecStoredProc, Ex);
			}

			return nAffected;
		} // ExecuteStoredProc() [1]
		
		/// <summary>
		/// Change user's password
		/// </summary>
		/// <param name="strUserID">user Name</param>
		/// <param name="strOld">old password</param>
		/// <param name="strNew">new password</param>
		public override void ChangePassword(string strUserID, string strOld, string strNew)
		{
		} // ChangePassword()
		
		/// <summary>
		/// Check to see if this is currently in a transaction
		/// </summary>
		/// <returns>True if currently in transaction; false if not</returns>
		public override bool IsInTransaction()
		{
			return m_bIsInTransaction;
		} // IsInTransaction()
		#endregion Inherited Abstract Methods
		
		#region Inherited Non-VTable Methods
		/// <summary>
		/// Extract a database record
		/// </summary>
		/// <param name="strSQL">SQL statement or string to be executed</param>
		/// <returns>Cursor containing the database records.</returns>
		public override IDorvolinDataReader GetDataReader(string strSQL)
		{
			OleDbDataReader oDataReader = null;
			try
			{
				// Disposing the command does not close the reader, so the returned reader stays
				// usable. The caller owns it and must close it.
				using (OleDbCommand oCommand = GetDbCommand(strSQL, CommandType.Text))
				{
					oDataReader = oCommand.ExecuteReader();
					return new DorvolinDataReader(oDataReader);
				}
			}
			catch (Exception Ex)
			{
				if (oDataReader != null)
				{
					oDataReader.Close();
					oDataReader.Dispose();
				}

				ObroViaException.Raise(ObroViaErrorEnum.ErrGetDataReader, Ex);
				// Reached only if Raise returns without throwing; it rethrows the original
				// exception, so no path returns a null reader.
				throw;
			}
		} // GetDataReader() [1]
		
		/// <summary>
		/// Extract a database record returned from executing a specific stored procedure.
		/// </summary>
		/// <param name="strName">Name of the stored procedure to be called.</param>
		/// <param name="oParameterList">Input parameters for the stored procedure.</param>
		/// <param name="bExplicitLocking">N/A for this DBMS.  True - cursor using an optimistic lock on the appropriate records, false - optimistic lock on each record</param>
		/// <returns>Data reader containing the database record.</returns>
		public override IDorvolinDataReader GetDataReaderFromStoredPro(string strName, IDorvolinParameterList oParameterList, bool bExplicitLocking)
		{
			OleDbDataReader oDataReader = null;
			try
			{
				using (OleDbCommand oCommand = GetDbCommand(strName, CommandType.StoredProcedure))
				{
					// The Count check does nothing extra because the loop already skips an empty
					// list. oParameterList must still be non-null.
					if (oParameterList.Count > 0)
					{
						IDorvolinParameter oParameter = null;
						for (int nParameter = 0; nParameter < oParameterList.Count; nParameter++)
						{
							oParameter = oParameterList[nParameter]; // Held to the end of the loop b/c of COM
							// Apply formatting
							Object oValue = SqlFormatter.FormatParameter(oParameter);
							oCommand.Parameters.AddWithValue(oParameter.Name, oValue);
						}
					}

					oDataReader = oCommand.ExecuteReader();
					return new DorvolinDataReader(oDataReader);
				}
			}
			catch (Exception Ex)
			{
				if (oDataReader != null)
				{
					oDataReader.Close();
					oDataReader.Dispose();
				}

				ObroViaException.Raise(ObroViaErrorEnum.ErrGetDataReader, Ex);
				throw;
			}
		} // GetDataReaderFromStoredPro() [1]
		
		/// <summary>
		/// Extract a database record returned from executing a specific function.
		/// </summary>
		/// <param name="strName">Name of the function to be executed.</param>
		/// <param name="oParameterList">Input parameters for the function.</param>
		/// <returns>Data reader containing the database record.</returns>
		public override IDorvolinDataReader GetDataReaderFromFunction(string strName, IDorvolinParameterList oParameterList)
		{
			OleDbDataReader oDataReader = null;
			try
			{
				// Functions are invoked the same way as stored procedures on Jet.
				using (OleDbCommand oCommand = GetDbCommand(strName, CommandType.StoredProcedure))
				{
					if (oParameterList.Count > 0)
					{
						IDorvolinParameter oParameter = null;
						for (int nParameter = 0; nParameter < oParameterList.Count; nParameter++)
						{
							oParameter = oParameterList[nParameter];
							// Apply formatting
							Object oValue = SqlFormatter.FormatParameter(oParameter); // Held to the end of the loop b/c COM.
							oCommand.Parameters.AddWithValue(oParameter.Name, oValue);
						}
					}

					oDataReader = oCommand.ExecuteReader();
					return new DorvolinDataReader(oDataReader);
				}
			}
			catch (Exception Ex)
			{
				if (oDataReader != null)
				{
					oDataReader.Close();
					oDataReader.Dispose();
				}

				ObroViaException.Raise(ObroViaErrorEnum.ErrGetDataReader, Ex);
				throw;
			}
		} // GetDataReaderFromFunction() [1]
		#endregion Inherited Non-VTable Methods

		#region Implented Interfaces
		/// <summary>
		/// Perform necessary operations for database repair; actually simply a call to Compact().
		/// </summary>
		public override void Repair()
		{
			// Repair() is an alias for Compact() for Access
			Compact();
		} // Repair()

		/// <summary>
		/// Perform necessary operations for a database compact
		/// </summary>
		public override void Compact()
		{
			try
			{
				string strConnectionString = m_oConnection.ConnectionString;
				// The connection string is captured first because Close disposes the connection
				// object.
				bool bWasOpen = this.IsOpen();
				if (bWasOpen)
				{
					// Close current storage for compacting:
					this.Close();
				}

				// The file must not be open anywhere while this runs. DoCompact replaces it on
				// disk under the same name.
				DoCompact(strConnectionString, m_strFile);

				if (bWasOpen)
				{
					// Open the compacted database:
					m_oConnection = new OleDbConnection();
					m_oConnection.ConnectionString = strConnectionString;
					m_oConnection.Open();
				}
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrCompact, Ex);
			}
		} // Compact()

		/// <summary>
		/// This Deletes the database
		/// </summary>
		public override void DeleteDatabase()
		{
			// The connection is closed first so the file handle is released before the delete.
			if (this.IsOpen())
			{
				this.Close();
			}

			if (! string.IsNullOrEmpty(m_strFile))
			{
				// An empty or null path skips the delete without any error.
				KillFileNoThrow(m_strFile);
			}
		} // DeleteDatabase()

		/// <summary>
		/// Access to cross connection functions of this class
		/// </summary>
		public override IDorvolinConnectionMethods ConnectionMethods
		{
			get { return this; }
		} // ConnectionMethods [get]
		#endregion IDorvolinConnection Methods

		#region IDisposable
		protected override void Dispose(bool bIsDisposing)
		{
			// Guards against double dispose; base.Dispose runs even if disposing the connection
			// throws.
			if (!m_bAlreadyDisposed)
			{
				try
				{
					if (bIsDisposing)
					{
						if (m_oConnection != null)
						{
							m_oConnection.Dispose();
						}
					}
				}
				finally
				{
					base.Dispose(bIsDisposing);
				}

				// Set after base.Dispose. If base.Dispose throws, the flag stays false and a later
				// call retries.
				m_bAlreadyDisposed = true;
			}
		} // Dispose(bool)
		#endregion IDisposable

		#region IDorvolinConnectionMethods Members

		#region Not Implemented
		public override void SetConnection(object oConnection)
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		} // SetConnection()

		public override bool SupportsBlobs()
		{
			return false;
		} // SupportsBlobs()

		public override IDorvolinBlobReader GetBlobs(string strTable, string strParentIDField, int nParentID, string strIDField, int nID, string strMiscField, string strBlobField)
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
			return null;
		}

		public override void PutBlob(string strFilename, string strTable, string strParentIDField, int nParentID, string strIDField, int nID, string strBlobField)
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
		} // IDorvolinConnectionMethods:PutBlob
		#endregion Not Implemented
		/// <summary>
		/// Returns null rather than raising, so that callers can carry on with no checks performed.
		/// </summary>
		public override string[] Check()
		{
			// Do not throw an error.
			// We want to continue read-only But no checking at all.
			return null;
		} // IDorvolinConnectionMethods:Check

		public override string[] GetSchema()
		{
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
			return null;
		} // IDorvolinConnectionMethods:GetSchema

		public int ConnectionExecute(string strSQL, bool bWantReturn)
		{
			if (! IsOpen())
			{
				// Execution reopens the connection on demand; Close leaves a fresh connection
				// object with the same connection string.
				Open(); // Reopen (net object threads, etc.) if necessary
			}

			// bWantReturn is ignored; the affected-row count is always returned.
			return ExecuteNonQuery(strSQL);
		} // ConnectionExecute() [1]

		public int ConnectionExecuteStoredProcedure(string strStatement, IDorvolinParameterList oParameterList, bool bWantReturn)
		{
			int nAffected = 0;
			IDbCommand oCommand = null;
			try
			{
				using (OleDbCommand oOleCommand = GetDbCommand(strStatement, CommandType.StoredProcedure))
				{
					oCommand = oOleCommand;
					// Passed by ref to satisfy the signature; AddCommand does not replace the
					// command.
					AddCommand(ref oCommand, oParameterList);
					nAffected = oCommand.ExecuteNonQuery();
					// Output values are copied back only when bWantReturn is true, even though
					// output parameters are bound every time.
					if (bWantReturn)
					{
						RetrieveOutputValues(oCommand, oParameterList);
					}
				}
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrExecStoredProc, Ex);
			}

			return nAffected;
		} // ConnectionExecuteStoredProcedure() [1]

		public IDorvolinDataReader ConnectionGetDataReaderFromStoredProcedure(string strName, IDorvolinParameterList oParameterList)
		{
			IDataReader oDataReader = null;
			IDbCommand oCommand = null;
			try
			{
				using (OleDbCommand oOleCommand = GetDbCommand(strName, System.Data.CommandType.StoredProcedure))
				{
					oCommand = oOleCommand;
					AddCommand(ref oCommand, oParameterList);
					oDataReader = oCommand.ExecuteReader();
					// With a reader still open, OleDb output parameter values may not be populated
					// yet, so this can copy back stale or null values.
					RetrieveOutputValues(oCommand, oParameterList);
					return new DorvolinDataReader(oDataReader);
				}
			}
			catch (Exception Ex)
			{
				if (oDataReader != null)
				{
					// The reader is closed but not disposed here, unlike in the other reader
					// methods.
					oDataReader.Close();
				}
				ObroViaException.Raise(ObroViaErrorEnum.ErrGetDataReaderFromStoredProc, Ex);
				throw;
			}
		} // ConnectionGetDataReaderFromStoredProcedure() [1]

		public IDorvolinDataReader ConnectionGetDataReader(string strSQL)
		{
			OleDbDataReader oDataReader = null;
			try
			{
				using (OleDbCommand oCommand = GetDbCommand(strSQL, CommandType.Text))
				{
					oDataReader = oCommand.ExecuteReader();
					return new DorvolinDataReader(oDataReader);
				}
			}
			catch (Exception Ex)
			{
				if (oDataReader != null)
				{
					oDataReader.Close();
					oDataReader.Dispose();
				}

				ObroViaException.Raise(ObroViaErrorEnum.ErrGetDataReader, Ex);
				throw;
			}
		} // ConnectionGetDataReader() [1]
		#endregion IDorvolinConnectionMethods Members

		#region Create formatted strings for various SQL constructs
		/// <summary>
		/// Raises ErrNotImplemented, so a transaction cache cannot store stored procedure calls for
		/// this connection.
		/// </summary>
		public string FormatStoredProcedure(string strName, IDorvolinParameterList oParameterList, bool bAsReader)
		{
			// Access doesn't support formatted strings of stored procedure calls
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
			return null;
		} // FormatStoredProcedure()
		
		public string FormatFunction(string strName, IDorvolinParameterList oParameterList)
		{
			// Access doesn't support formatted strings of function calls
			ObroViaException.Raise(ObroViaErrorEnum.ErrNotImplemented);
			return null;
		} // FormatFunction()
		
		/// <summary>
		/// Returned unchanged because Jet runs plain SELECT text as a reader.
		/// </summary>
		public string FormatDataReader(string strSql)
		{
			// Access supports getting cursors with "select * from someTable where someColumn > someValue"
			return strSql;
		} // FormatDataReader

		#endregion Create formatted strings for various, unused, SQL constructs

		#region Works only with the transaction cache
		public void ExecuteCachedItem(TransactionCacheItem oItem)
		{
			try
			{
				// Any command type other than Text is treated as a stored procedure.
				if (oItem.CommandType == CommandType.Text)
				{
					ConnectionExecute(oItem.Text, false);
				}
				else
				{
					// It is a stored procedure...
					ConnectionExecuteStoredProcedure(oItem.Text, oItem.ParameterList, false);
				}
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrExecuteCachedItem, Ex);
			}
		} // ExecuteCachedItem()
		#endregion Works only with the transaction cache
		
		/// <summary>
		/// Create a command of the given type on this connection.
		/// </summary>
		/// <param name="strCommandText">Command text or stored procedure name.</param>
		/// <param name="eCommandType">Type of the command.</param>
		/// <returns>The new command.</returns>
		protected OleDbCommand GetDbCommand(string strCommandText, System.Data.CommandType eCommandType)
		{
			OleDbConnection oOleDbConnection = m_oConnection as OleDbConnection;
			// Throws NullReferenceException if m_oConnection is not an OleDbConnection, because
			// the 'as' cast would yield null.
			OleDbCommand oOleDbCommand = oOleDbConnection.CreateCommand();
			oOleDbCommand.CommandText = strCommandText;
			oOleDbCommand.CommandType = eCommandType;
			return oOleDbCommand;
		} // GetDbCommand()

		protected int ExecuteNonQuery(string strSQL)
		{
			int nAffected = 0;
			try
			{
				using (IDbCommand oCommand = GetDbCommand(strSQL, CommandType.Text))
				{
					// Unlike Execute, this reports errors through Raise while bypassing any reopen
					// logic; ConnectionExecute does the reopen before calling it.
					nAffected = oCommand.ExecuteNonQuery();
				}
			}
			catch (Exception Ex)
			{
				ObroViaException.Raise(ObroViaErrorEnum.ErrExecute, Ex);
			}

			return nAffected;
		} // ExecuteNonQuery()

		/// <summary>
		/// Add the parameter collection to the oOleDbCommand. 
		/// Also modifies the ouput parameter collection.
		/// </summary>
		/// <param name="oCommand">Command being executed.</param>
		/// <param name="oParameterList"></param>
		protected void AddCommand(ref IDbCommand oCommand, IDorvolinParameterList oParameterList)
		{
			if ((oParameterList != null) && (oParameterList.Count > 0))
			{
				IDorvolinParameter oParameter = null;
				for (int nParameter = 0; nParameter < oParameterList.Count; nParameter++)
				{
					oParameter = oParameterList[nParameter];
					// Apply formatting
					Object oValue = SqlFormatter.FormatParameter(oParameter);
					OleDbParameter oInputParameter = new OleDbParameter(oParameter.Name, oValue);

					// A Length of 0 or less leaves Size at the provider default.
					if (oParameter.Length > 0)
					{
						oInputParameter.Size = oParameter.Length;
					}

					// Char and Memo parameters get at least Size 38; a longer Length set just above,
					// or else a longer value (whose length Size gives), is kept whole.
					if (((oParameter.DataType == ObroViaDataTypeEnum.DorvolinTypeChar)
					 || (oParameter.DataType == ObroViaDataTypeEnum.DorvolinTypeMemo))
					 && (oInputParameter.Size < 38))
					{
						// Set to 38 to be comparable to the other DBMS types
						oInputParameter.Size = 38;
					}

					switch (oParameter.Direction)
					{
						case DorvolinParameterDirection.DorvolinParamInputOutput:
						// RetVal is bound as InputOutput, while ReturnValue maps to a true return
						// value.
						case DorvolinParameterDirection.DorvolinParamRetVal:
							oInputParameter.Direction = ParameterDirection.InputOutput;
							break;
						case DorvolinParameterDirection.DorvolinParamOutput:
						case DorvolinParameterDirection.DorvolinParamOutputCursor:
							oInputParameter.Direction = ParameterDirection.Output;
							break;
						case DorvolinParameterDirection.DorvolinParamReturnValue:
							oInputParameter.Direction = ParameterDirection.ReturnValue;
							break;
						case DorvolinParameterDirection.DorvolinParamInput:
						// Unknown directions fall back to Input.
						default:
							oInputParameter.Direction = ParameterDirection.Input;
							break;
					}

					oCommand.Parameters.Add(oInputParameter);
				}
			}
		} // AddCommand()

		/// <summary>
		/// Read back the values contained in the OleDbCommand back into the ParameterList
		/// in preparation for returning back to the caller.
		/// </summary>
		/// <param name="oCommand">Collection holding values from ExecuteNonQuery() call</param>
		/// <param name="oParameterList">DB Parameter List with value from stored procedure</param>
		private void RetrieveOutputValues(IDbCommand oCommand, IDorvolinParameterList oParameterList)
		{
			// A null or empty list is allowed here, unlike in ExecuteStoredProc.
			if ((oParameterList != null) && (oParameterList.Count > 0))
			{
				IDorvolinParameter oParameter = null;
				for (int nParameter = 0; nParameter < oParameterList.Count; nParameter++)
				{
					oParameter = oParameterList[nParameter];
					// ReturnValue-direction parameters are not copied back.
					if ((oParameter.Direction == DorvolinParameterDirection.DorvolinParamOutput)
					 || (oParameter.Direction == DorvolinParameterDirection.DorvolinParamInputOutput)
					 || (oParameter.Direction == DorvolinParameterDirection.DorvolinParamRetVal)
					 || (oParameter.Direction == DorvolinParameterDirection.DorvolinParamOutputCursor))
					{
						// Looked up by name, so the parameter names must be unique within the
						// list.
						IDbDataParameter oOleDbParam = (IDbDataParameter)oCommand.Parameters[oParameter.Name];
						// We don't call oParameter.SetValue() because the SetValue() methods do a
						// 'bounds check' on the parameter.
						oParameter.Value = oOleDbParam.Value;
					}
				}
			}
		} // RetrieveOutputValues()

		/// <summary>
		/// Compact Access .MDB file and replace it with a compacted one.
		/// </summary>
		/// <param name="strConnections"></param>
		/// <param name="strDbFile"></param>
		private void DoCompact(string strConnections, string strDbFile)
		{
			// Throws if JRO is not registered, because GetTypeFromProgID returns null for an
			// unknown ProgID.
			JetEngine oJetEngine = (JetEngine)Activator.CreateInstance(Type.GetTypeFromProgID("JRO.JetEngine"));
			using (ComDisposer cd = new ComDisposer(oJetEngine))
			{
				// Note that we can't use the full connection string, as it has resource pooling disabled
				// and this generates a run-time error (the JetEngine can't deal with it)
				// We have to strip it out:
				strConnections = strConnections.Replace(cm_strDisableResourcePooling, string.Empty);
				// Create the compacted database name (.mdb).  This has to be the same as the current one
				// in the end
				string strCompactedDBname = strDbFile.Remove(strDbFile.Length - 4) + System.Guid.NewGuid().ToString("N") + ".mdb";

				// Fully populate the connection string for the destination to prevent creation of %DBfilepath%initialcatalog
				string strCatalogConnections = strConnections.Replace(strDbFile, strCompactedDBname);

				// The source must not be open; Jet refuses to compact a file in use.
				oJetEngine.CompactDatabase(strConnections, strCatalogConnections);

				// CompactDatabase() creates a *new* file (compacts it)
				// We walk it onto the top of the old one:
				//    1) delete the old one (after renaming, in case CompactDatabase() failed -- we need to re-try)

				string strExistingFileRenameTo = System.Guid.NewGuid().ToString("N");
				// A relative path resolves against the current directory here, while File.Move
				// resolves it the same way.
				FileInfo oFileInfo = new FileInfo(strDbFile);
				strExistingFileRenameTo = oFileInfo.Directory.FullName + @"\" + strExistingFileRenameTo;
				// The original file is now called a new GUID name.
				System.IO.File.Move(strDbFile, strExistingFileRenameTo);
				//    2) rename the new one of top of the old one
				System.IO.File.Move(strCompactedDBname, strDbFile);

				// The old file is deleted only after the compacted copy is in place.
				System.IO.File.Delete(strExistingFileRenameTo);
			}
		} // DoCompact()
		
		/// <summary>
		/// Forcibly kills a given file, eating any exceptions that occur.
		/// </summary>
		/// <param name="strFileName">File to be deleted.</param>
		/// <returns>Nothing</returns>
		private void KillFileNoThrow(string strFileName)
		{
			// Any errors are suppressed by the COM filesystem object rather than by a catch here.
			Galtarix.DorvolinFileSys.DorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();
			using (ComDisposer cd = new ComDisposer(oFileSystem))
			{
				oFileSystem.DeleteFile(strFileName, false);
			}
		} // KillFileNoThrow()
	} // class Connection
} // Galtarix.ObroVia.Dbms.AdoAccess
