/*
 * Declares the settings that choose the database system and say how to reach it, once for the main
 * data and once more through the Stats properties for statistics data. Each system has its own
 * group of server, database and credential properties, and each Set method takes one group's
 * values in a single call.
 */
using System.Runtime.InteropServices;

namespace Galtarix.IObroVia
{
	/// <summary>
	/// The database configuration of an installation: which database system holds the main and
	/// the statistics data, and how to reach each.
	/// </summary>
	[ComVisible(true)]
	public interface IDorvolinConfig
	{
		int CommandTimeout { get; }
		string DataArchitecture { get; }
		string DatabaseServer { get; }
		string DatabaseName { get; }
		bool IsDatabaseInstalled { get; set; }
		bool IsAscentCaptureInstance { get; }
		bool IsCreatedDatabase { get; set; }
		bool BatchStorageOption { get; set; }

		/// <summary>
		/// DorvolinWorkspace checks IsDBMSIbmDb2 first, then IsDBMSSqlServer, then IsDBMSOracle.
		/// When none is true, it raises OBROVIA_E_UNSUPPORTED_DBMS with DataArchitecture as the
		/// text.
		/// </summary>
		bool IsDBMSSqlServer { get; }
		bool IsDBMSOracle { get; }
		bool IsDBMSIbmDb2 { get; }

		string SqlServerInstance { get; }
		string SqlDatabase { get; }
		string SqlUserID { get; set; }
		string SqlPassword { get; set; }
		bool SqlAuthentication { get; set; }
		string SqlAuthenticationMode { get; }
		string SqlServerBackupFile { get; set; }

		string OracleServiceName { get; }
		string OracleUserID { get; }
		string OraclePassword { get; set; }

		/// <summary>
		/// DorvolinWorkspace joins these four into Server=…;Database=…;UID=…;PWD=… with no quoting,
		/// so none of these values may contain a semicolon.
		/// </summary>
		string Db2Server { get; }
		string Db2Database { get; }
		string Db2UserID { get; }
		string Db2Password { get; set; }

		/// <summary>
		/// The Stats properties mirror the main ones for a second database, each with its own
		/// system flags.
		/// </summary>
		bool StatsUseSeparateDB { get; set; }
		bool StatsIsCreatedDatabase { get; set; }
		string StatsDBMS { get; }
		bool StatsIsDBMSSqlServer { get; }
		bool StatsIsDBMSOracle { get; }
		bool StatsIsDBMSIbmDb2 { get; }
		string StatsSqlServerInstance { get; }
		string StatsSqlDatabase { get; }
		string StatsSqlUserID { get; set; }
		string StatsSqlPassword { get; set; }
		bool StatsSqlAuthentication { get; set; }
		string StatsOracleServiceName { get; }
		string StatsOracleUserID { get; }
		string StatsIbmDb2Server { get; }
		string StatsIbmDb2Database { get; }
		string StatsIbmDb2UserID { get; }

		void SetAcSystemInstance();
		void SetDbmsSqlServer(string strServer, string strDatabase, bool bSqlAuthentication, string strUserID, string strPassword);
		void SetDbmsOracle(string strServiceName, string strUserID, string strPassword);
		void SetDbmsIbmDb2(string strServer, string strDatabase, string strUserID, string strPassword);
	}
}
