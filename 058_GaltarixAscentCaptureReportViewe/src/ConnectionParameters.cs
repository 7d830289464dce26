using System;
using Galtarix.ObroVia;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// The login that the reports use on the database: the capture system database (bACSystem), or
	/// the statistics database, which is the system database unless the statistics are kept in a
	/// separate one. The derived classes build the report engine's connection string for their
	/// database system.
	/// </summary>
	public class ConnectionParameters
	{
		protected string m_strConnectionString = string.Empty;
		protected bool m_bIntegratedSecurity;
		protected bool m_bUseOleDBForOracle;

		public ConnectionParameters(DorvolinConfig oConfig, bool bACSystem)
		{
			bool bStats = !bACSystem && oConfig.StatsUseSeparateDB;
			if (bStats ? oConfig.StatsIsDBMSOracle : oConfig.IsDBMSOracle)
			{
				Server = bStats ? oConfig.StatsOracleServiceName : oConfig.OracleServiceName;
				UserID = bStats ? oConfig.StatsOracleUserID : oConfig.OracleUserID;
				Database = UserID;
				Password = bStats ? oConfig.StatsOraclePassword : oConfig.OraclePassword;
			}
			else
			{
				Server = bStats ? oConfig.StatsSqlServerInstance : oConfig.DatabaseServer;
				Database = bStats ? oConfig.StatsSqlDatabase : oConfig.DatabaseName;
				UserID = bStats ? oConfig.StatsSqlUserID : oConfig.SqlUserID;
				Password = bStats ? oConfig.StatsSqlPassword : oConfig.SqlPassword;
			}
		}

		/// <summary>The parameters of the configured database system: Oracle, else SQL Server.</summary>
		public static ConnectionParameters Create(DorvolinConfig oConfig, bool bACSystem)
		{
			if (!bACSystem && oConfig.StatsUseSeparateDB ? oConfig.StatsIsDBMSOracle : oConfig.IsDBMSOracle)
			{
				return new OracleConnectionParameters(oConfig, bACSystem);
			}
			return new SqlServerConnectionParameters(oConfig, bACSystem);
		}

		public string Server { get; private set; }
		public string Database { get; private set; }
		public string UserID { get; private set; }
		public string Password { get; private set; }

		public string ConnectionString
		{
			get { return m_strConnectionString; }
		}

		public bool IntegratedSecurity
		{
			get { return m_bIntegratedSecurity; }
		}

		public bool UseOleDBForOracle
		{
			get { return m_bUseOleDBForOracle; }
		}
	}
}
