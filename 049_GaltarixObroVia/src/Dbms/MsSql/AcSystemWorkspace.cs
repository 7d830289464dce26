/*
 * Builds and prepares SQL Server connections for the ACSystem and batch catalog databases. Every
 * connection comes from one of the two CreateNewConnection overloads, which return a
 * TextOutputConnection writing to OutputCommandTextFile when OutputCommandToText is set, and a
 * plain Connection otherwise. Settings come either from a newly constructed DorvolinConfig or from
 * a config the caller passes in, and go through ConnectionStringGenerator. Several paths open
 * master with OpenReTryOldPWDs and, when that returns an old password, change the login to
 * DorvolinConfig.MsdePassword. Backup writes the configured database to a .dat file next to its
 * data file, verifies it and drops the database; OpenForUpgrade later switches to that database or
 * restores it from the recorded file.
 */
using System;
using System.Data;
using Galtarix.RENLETEC.Configuration;
using Galtarix.IObroVia;
using System.Security;
using System.IO;
namespace Galtarix.ObroVia.Dbms.MsSql;


internal class AcSystemWorkspace : IAcSystemWorkspace
{
	/// <summary>
	/// Can only be written, through OutputCommandToText, and is read by both CreateNewConnection
	/// overloads, so a change affects only connections created after it.
	/// </summary>
	private bool m_bOutputCommandToText;

	/// <summary>
	/// Starts as TextOutputUtility.TextOutputFile and is passed to each TextOutputConnection when
	/// it is constructed; changing it does not alter connections already built.
	/// </summary>
	private string m_strOutputCommandTextFile = TextOutputUtility.TextOutputFile;

	internal AcSystemWorkspace()
	{
	}

	public bool OutputCommandToText
	{
		set
		{
			m_bOutputCommandToText = value;
		}
	}

	public string OutputCommandTextFile
	{
		get
		{
			return m_strOutputCommandTextFile;
		}
		set
		{
			m_strOutputCommandTextFile = value;
		}
	}

	/// <summary>
	/// Builds a connection with only the command timeout and no connection string. SetNewPassword
	/// runs before connection.Create, so on this path any login password reset is already done when
	/// Create executes.
	/// </summary>
	public IDorvolinConnection CreateDatabase()
	{
		IDorvolinConfig iDorvolinConfig = new DorvolinConfig("<config-key>");
		int commandTimeout = iDorvolinConfig.CommandTimeout;
		Connection connection = CreateNewConnection(commandTimeout);
		SetNewPassword();
		connection.Create();
		return connection;
	}

	/// <summary>
	/// Gets a master connection from CreateConnection(oConfig), including that method's password
	/// reset and ACSystem drop for this config, then builds the database from the same config
	/// through CreateInternal.
	/// </summary>
	public IDorvolinConnection CreateDatabase(IDorvolinConfig oConfig)
	{
		// The cast holds because CreateConnection(IDorvolinConfig) returns the Connection produced
		// by CreateNewConnection.
		Connection connection = (Connection)CreateConnection(oConfig);
		connection.CreateInternal(oConfig);
		return connection;
	}

	/// <summary>
	/// Uses the generator's ConnectionString and credentials, not the MasterConnectionString used
	/// by the create and restore paths.
	/// </summary>
	public IDorvolinConnection CreateConnection()
	{
		IDorvolinConfig iDorvolinConfig = new DorvolinConfig("<config-key>");
		int commandTimeout = iDorvolinConfig.CommandTimeout;
		ConnectionStringGenerator connectionStringGenerator = new ConnectionStringGenerator(iDorvolinConfig);
		return CreateNewConnection(connectionStringGenerator.ConnectionString, connectionStringGenerator.UserID, connectionStringGenerator.Password, commandTimeout);
	}

	/// <summary>
	/// When StatsUseSeparateDB is false, falls back to CreateConnection, so statistics share the
	/// main database and login.
	/// </summary>
	public IDorvolinConnection CreateStatsConnection()
	{
		IDorvolinConfig iDorvolinConfig = new DorvolinConfig("<config-key>");
		if (iDorvolinConfig.StatsUseSeparateDB)
		{
			int commandTimeout = iDorvolinConfig.CommandTimeout;
			ConnectionStringGenerator connectionStringGenerator = new ConnectionStringGenerator(iDorvolinConfig);
			return CreateNewConnection(connectionStringGenerator.StatsConnectionString, connectionStringGenerator.StatsUserID, connectionStringGenerator.StatsPassword, commandTimeout);
		}
		return CreateConnection();
	}

	/// <summary>
	/// Connects through the master connection string. When IsAscentCaptureInstance is true, it
	/// retries old passwords. If an old one worked, it resets SqlUserID to MsdePassword and writes
	/// that password back into oConfig. It then drops any existing ACSystem database.
	/// </summary>
	public IDorvolinConnection CreateConnection(IDorvolinConfig oConfig)
	{
		ConnectionStringGenerator connectionStringGenerator = new ConnectionStringGenerator(oConfig);
		string masterConnectionString = connectionStringGenerator.MasterConnectionString;
		int commandTimeout = oConfig.CommandTimeout;
		Connection connection = CreateNewConnection(masterConnectionString, connectionStringGenerator.UserID, connectionStringGenerator.Password, commandTimeout);
		if (oConfig.IsAscentCaptureInstance)
		{
			string strOldPassword = connection.OpenReTryOldPWDs();
			if (strOldPassword != null)
			{
				connection.ChangePassword(oConfig.SqlUserID, strOldPassword, DorvolinConfig.MsdePassword);
				oConfig.SqlPassword = DorvolinConfig.MsdePassword;
			}
			connection.Execute("IF EXISTS (SELECT name FROM sys.databases WHERE name='ACSystem') DROP DATABASE ACSystem", false);
		}
		return connection;
	}

	public IDorvolinConnection ConnectWithConfig(IDorvolinConfig oConfig)
	{
		ConnectionStringGenerator connectionStringGenerator = new ConnectionStringGenerator(oConfig);
		return CreateNewConnection(connectionStringGenerator.ConnectionString, connectionStringGenerator.UserID, connectionStringGenerator.Password, oConfig.CommandTimeout);
	}

	/// <summary>
	/// Opens master with old-password retries, then restores strACSystem as the "Old" catalog; the
	/// returned connection is left using the restored database.
	/// </summary>
	public IDorvolinConnection OpenOldDatabase(IDorvolinConfig oConfig, string strACSystem)
	{
		IDorvolinConnection iDorvolinConnection = OpenMaster(oConfig);
		RestoreOldBatchCat(iDorvolinConnection, strACSystem);
		return iDorvolinConnection;
	}

	/// <summary>
	/// Returns the master connection after OpenReTryOldPWDs. The old password it returns is
	/// discarded, so this path changes no password.
	/// </summary>
	private IDorvolinConnection OpenMaster(IDorvolinConfig oConfig)
	{
		ConnectionStringGenerator connectionStringGenerator = new ConnectionStringGenerator(oConfig);
		string masterConnectionString = connectionStringGenerator.MasterConnectionString;
		int commandTimeout = oConfig.CommandTimeout;
		Connection connection = CreateNewConnection(masterConnectionString, connectionStringGenerator.UserID, connectionStringGenerator.Password, commandTimeout);
		connection.OpenReTryOldPWDs();
		return connection;
	}

	/// <summary>
	/// Reads the server and admin credentials from BatchCat.mth under AscentInfo.ServerPath and
	/// connects with pooling off, using only the server name from that file.
	/// </summary>
	public IDorvolinConnection OpenOldMsdeBatchCat(string strMsdeFile)
	{
		BatchCatMth batchCatMth = new BatchCatMth(AscentInfo.ServerPath);
		string systemAdminAccount = batchCatMth.SystemAdminAccount;
		string systemAdminPassword = batchCatMth.SystemAdminPassword;
		string strConnectionString = "Pooling=false; server=" + batchCatMth.Server;
		IDorvolinConfig iDorvolinConfig = new DorvolinConfig("<config-key>");
		int commandTimeout = iDorvolinConfig.CommandTimeout;
		// Copies the admin password into a SecureString one character at a time and makes it
		// read-only before handing it to the connection.
		SecureString secureString = new SecureString();
		for (int i = 0; i < systemAdminPassword.Length; i++)
		{
			secureString.AppendChar(systemAdminPassword[i]);
		}
		secureString.MakeReadOnly();
		Connection connection = CreateNewConnection(strConnectionString, systemAdminAccount, secureString, commandTimeout);
		// If an older password opened the connection, the admin account is set back to the
		// password from the .mth file before strMsdeFile is restored.
		string strOldPassword = connection.OpenReTryOldPWDs();
		if (strOldPassword != null)
		{
			connection.ChangePassword(systemAdminAccount, strOldPassword, systemAdminPassword);
		}
		RestoreOldBatchCat(connection, strMsdeFile);
		return connection;
	}

	/// <summary>
	/// Target name is SqlDatabase plus "Old" when SqlServerInstance is non-empty, otherwise
	/// BatchCatOld; for example, SqlDatabase "Batch" gives "BatchOld".
	/// </summary>
	protected void RestoreOldBatchCat(IDorvolinConnection oConnection, string strDatFile)
	{
		IDorvolinConfig iDorvolinConfig = new DorvolinConfig("<config-key>");
		string strDatabase;
		if (iDorvolinConfig.SqlServerInstance != string.Empty)
		{
			strDatabase = iDorvolinConfig.SqlDatabase + "Old";
		}
		else
		{
			strDatabase = "BatchCatOld";
		}
		bool bIsAscentCaptureInstance = iDorvolinConfig.IsAscentCaptureInstance;
		string strRestorePath = "";
		// For an IsAscentCaptureInstance, all files go to the directory of the ACSystem data file;
		// otherwise GetMoveClause keeps each file's directory from the backup. In both cases the
		// file names get the "Old" suffix.
		if (bIsAscentCaptureInstance)
		{
			strRestorePath = GetDatabaseFilePath(oConnection, "ACSystem");
		}
		bool bUsePathFromBackup = !bIsAscentCaptureInstance;
		RestoreBackup(oConnection, strDatFile, strRestorePath, bUsePathFromBackup, strDatabase, "Old");
	}

	/// <summary>
	/// Acts only when IsAscentCaptureInstance is true. It opens and closes its own master
	/// connection; when an old password works, it sets SqlUserID's password to MsdePassword and
	/// stores that in the config.
	/// </summary>
	protected void SetNewPassword()
	{
		IDorvolinConfig iDorvolinConfig = new DorvolinConfig("<config-key>");
		if (iDorvolinConfig.IsAscentCaptureInstance)
		{
			ConnectionStringGenerator connectionStringGenerator = new ConnectionStringGenerator(iDorvolinConfig);
			string masterConnectionString = connectionStringGenerator.MasterConnectionString;
			int commandTimeout = iDorvolinConfig.CommandTimeout;
			Connection connection = CreateNewConnection(masterConnectionString, connectionStringGenerator.UserID, connectionStringGenerator.Password, commandTimeout);
			string strOldPassword = connection.OpenReTryOldPWDs();
			if (strOldPassword != null)
			{
				connection.ChangePassword(iDorvolinConfig.SqlUserID, strOldPassword, DorvolinConfig.MsdePassword);
				iDorvolinConfig.SqlPassword = DorvolinConfig.MsdePassword;
			}
			connection.Close();
		}
	}

	/// <summary>
	/// The backup is written and checked with RESTORE VERIFYONLY before DROP DATABASE runs.
	/// SqlServerBackupFile is recorded only after the connection is closed and every step has
	/// finished. Any exception is passed to MsSqlException.Raise with
	/// ObroVia_AddonBackupSqlDbFailed.
	/// </summary>
	public void Backup()
	{
		try
		{
			IDorvolinConfig dorvolinConfig = new DorvolinConfig("<config-key>");
			IDorvolinConnection iDorvolinConnection = OpenMaster(dorvolinConfig);
			string strBackupFile;
			try
			{
				string query = string.Format("SELECT physical_name AS filename FROM sys.master_files mf INNER JOIN sys.databases d ON d.database_id = mf.database_id WHERE mf.file_id = 1 AND mf.name='{0}';", EscapeLiteral(dorvolinConfig.DatabaseName));
				IDorvolinDataReader dataReader = iDorvolinConnection.GetDataReader(query);
				// No matching file row means an early return: the finally block still closes the
				// connection, and SqlServerBackupFile stays unchanged.
				if (dataReader.IsEOF())
				{
					return;
				}
				string strDataFile = dataReader.GetFieldValue(0).ToString();
				dataReader.CloseReader();
				string directoryName = new FileInfo(strDataFile).DirectoryName;
				// Example: data file D:\Data\Batch.mdf with DatabaseName "Batch" gives the backup
				// file D:\Data\Batch.dat.
				strBackupFile = Path.Combine(directoryName, dorvolinConfig.DatabaseName + ".dat");
				query = string.Format("BACKUP DATABASE {0} TO DISK='{1}' WITH INIT", QuoteIdentifier(dorvolinConfig.DatabaseName), EscapeLiteral(strBackupFile));
				iDorvolinConnection.Execute(query, false);
				query = string.Format("RESTORE VERIFYONLY FROM DISK='{0}'", EscapeLiteral(strBackupFile));
				iDorvolinConnection.Execute(query, false);
				// SetNewPassword uses its own master connection between the verify and the drop.
				SetNewPassword();
				query = string.Format("DROP DATABASE {0}", QuoteIdentifier(dorvolinConfig.DatabaseName));
				iDorvolinConnection.Execute(query, false);
			}
			finally
			{
				iDorvolinConnection.Close();
			}
			dorvolinConfig.SqlServerBackupFile = strBackupFile;
		}
		catch (Exception ex)
		{
			MsSqlException.Raise(ObroViaErrorEnum.ObroVia_AddonBackupSqlDbFailed, ex);
		}
	}

	/// <summary>
	/// If the configured database exists, it is made current and returned; otherwise it is restored
	/// from SqlServerBackupFile, the file recorded by Backup. Failures go to MsSqlException.Raise
	/// with ObroVia_AddonUpgradeDbFailed. The connection variable starts as null.
	/// </summary>
	public IDorvolinConnection OpenForUpgrade()
	{
		IDorvolinConnection iDorvolinConnection = null;
		try
		{
			IDorvolinConfig iDorvolinConfig = new DorvolinConfig("<config-key>");
			iDorvolinConnection = OpenMaster(iDorvolinConfig);
			string databaseName = iDorvolinConfig.DatabaseName;
			if (DoesDatabaseExist(iDorvolinConnection, databaseName))
			{
				ChangeDatabase(iDorvolinConnection, databaseName);
				return iDorvolinConnection;
			}
			string databaseFilePath = GetDatabaseFilePath(iDorvolinConnection, "master");
			// Files are restored into the master database's data directory, and the paths from the
			// backup are kept only when that lookup finds nothing. No suffix is added.
			bool bUsePathFromBackup = string.IsNullOrEmpty(databaseFilePath);
			RestoreBackup(iDorvolinConnection, iDorvolinConfig.SqlServerBackupFile, databaseFilePath, bUsePathFromBackup, databaseName, string.Empty);
		}
		catch (Exception ex)
		{
			MsSqlException.Raise(ObroViaErrorEnum.ObroVia_AddonUpgradeDbFailed, ex);
		}
		return iDorvolinConnection;
	}

	/// <summary>
	/// True when sys.databases has a row with exactly this name.
	/// </summary>
	private bool DoesDatabaseExist(IDorvolinConnection oConnection, string strDatabaseName)
	{
		string query = string.Format("SELECT name FROM sys.databases WHERE name='{0}';", EscapeLiteral(strDatabaseName));
		IDorvolinDataReader dataReader = oConnection.GetDataReader(query);
		bool result = !dataReader.IsEOF();
		dataReader.CloseReader();
		return result;
	}

	/// <summary>
	/// Builds MOVE clauses from the backup's file list and restores with REPLACE, which overwrites
	/// any database of that name. It then makes the restored database current through USE.
	/// </summary>
	private void RestoreBackup(IDorvolinConnection oConnection, string strBackupFile, string strRestorePath, bool bUsePathFromBackup, string strDatabaseName, string strSuffix)
	{
		string moveClause = GetMoveClause(strBackupFile, oConnection, strRestorePath, bUsePathFromBackup, strSuffix);
		string query = string.Format("RESTORE DATABASE {0} FROM DISK='{1}' WITH {2} REPLACE", QuoteIdentifier(strDatabaseName), EscapeLiteral(strBackupFile), moveClause);
		oConnection.Execute(query, false);
		ChangeDatabase(oConnection, strDatabaseName);
	}

	/// <summary>
	/// Each RESTORE FILELISTONLY row gives a logical name (column 0) and a physical path (column 1)
	/// and becomes one MOVE clause, with the suffix placed before the extension. Example:
	/// C:\Old\Batch.mdf with restore path D:\Data and suffix "Old" gives TO
	/// 'D:\Data\BatchOld.mdf',. The trailing comma separates the last clause from REPLACE, and an
	/// empty file list yields an empty string.
	/// </summary>
	private string GetMoveClause(string strBackupFile, IDorvolinConnection oConnection, string strRestorePath, bool bUsePathFromBackup, string strSuffix)
	{
		string result = string.Empty;
		string query = string.Format("RESTORE FILELISTONLY FROM DISK='{0}'", EscapeLiteral(strBackupFile));
		IDorvolinDataReader dataReader = oConnection.GetDataReader(query);
		while (!dataReader.IsEOF())
		{
			FileInfo fileInfo = new FileInfo((string)dataReader.GetFieldValue(1));
			if (bUsePathFromBackup)
			{
				// Overwritten for each row, so every file keeps its own original directory.
				strRestorePath = Path.GetDirectoryName(fileInfo.FullName);
			}
			result += string.Format(" MOVE '{0}' TO '{1}{2}{3}',", EscapeLiteral(dataReader.GetFieldValue(0).ToString()), EscapeLiteral(Path.Combine(strRestorePath, Path.GetFileNameWithoutExtension(fileInfo.FullName))), EscapeLiteral(strSuffix), EscapeLiteral(fileInfo.Extension));
			dataReader.MoveNextRow();
		}
		dataReader.CloseReader();
		return result;
	}

	/// <summary>
	/// Returns only the directory of the first file_id 1 row whose logical name equals strDatabase,
	/// or an empty string when no row matches.
	/// </summary>
	private string GetDatabaseFilePath(IDorvolinConnection oConnection, string strDatabase)
	{
		string query = string.Format("SELECT TOP 1 physical_name AS filename FROM sys.master_files mf INNER JOIN sys.databases d ON d.database_id = mf.database_id WHERE mf.file_id = 1 AND mf.name='{0}';", EscapeLiteral(strDatabase));
		IDorvolinDataReader dataReader = oConnection.GetDataReader(query);
		string strFilePath = string.Empty;
		if (!dataReader.IsEOF())
		{
			strFilePath = Path.GetDirectoryName(dataReader.GetFieldValue(0).ToString());
		}
		dataReader.CloseReader();
		return strFilePath;
	}

	/// <summary>
	/// Doubles each "]" so the name stays inside the brackets; for example, a]b becomes USE [a]]b].
	/// </summary>
	private void ChangeDatabase(IDorvolinConnection oConnection, string strDatabaseName)
	{
		if (strDatabaseName.Contains("]"))
		{
			strDatabaseName = strDatabaseName.Replace("]", "]]");
		}
		string query = string.Format("USE [{0}]", strDatabaseName);
		oConnection.Execute(query, false);
	}

	/// <summary>
	/// Doubles single quotes so the value fits inside a quoted T-SQL literal. A null passes
	/// through, and string.Format renders it as empty.
	/// </summary>
	private static string EscapeLiteral(string strValue)
	{
		return strValue == null ? null : strValue.Replace("'", "''");
	}

	/// <summary>
	/// Wraps the name in brackets with each "]" doubled; null becomes [].
	/// </summary>
	internal static string QuoteIdentifier(string strName)
	{
		return "[" + (strName ?? string.Empty).Replace("]", "]]") + "]";
	}

	/// <summary>
	/// Called only by the parameterless CreateDatabase; the connection gets no connection string
	/// here.
	/// </summary>
	private Connection CreateNewConnection(int nCommandTimeout)
	{
		Connection result;
		if (!m_bOutputCommandToText)
		{
			result = new Connection(nCommandTimeout);
		}
		else
		{
			result = new TextOutputConnection(nCommandTimeout, m_strOutputCommandTextFile);
		}
		return result;
	}

	/// <summary>
	/// Makes the same choice as the other overload, with the branches in the opposite order.
	/// </summary>
	private Connection CreateNewConnection(string strConnectionString, string strUserID, SecureString oSecuredPwd, int nCommandTimeout)
	{
		Connection result;
		if (m_bOutputCommandToText)
		{
			result = new TextOutputConnection(strConnectionString, strUserID, oSecuredPwd, nCommandTimeout, m_strOutputCommandTextFile);
		}
		else
		{
			result = new Connection(strConnectionString, strUserID, oSecuredPwd, nCommandTimeout);
		}
		return result;
	}
}
