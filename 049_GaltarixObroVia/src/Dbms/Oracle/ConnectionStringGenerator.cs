using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms.Oracle
{
	/// <summary>
	/// Builds the ODP.NET connection strings of the main and the statistics database from the
	/// configuration.
	/// </summary>
	internal class ConnectionStringGenerator
	{
		private readonly DorvolinConfig m_oConfig;

		internal ConnectionStringGenerator(IDorvolinConfig oConfig)
		{
			m_oConfig = (DorvolinConfig)oConfig;
		}

		internal string ConnectionString
		{
			get { return Format(m_oConfig.OracleServiceName, m_oConfig.OracleUserID, m_oConfig.OraclePassword); }
		}

		internal string StatsConnectionString
		{
			get { return Format(m_oConfig.StatsOracleServiceName, m_oConfig.StatsOracleUserID, m_oConfig.StatsOraclePassword); }
		}

		/// <summary>Data Source=ORCL;User Id=capture;Password=secret</summary>
		private static string Format(string strServiceName, string strUserID, string strPassword)
		{
			return "Data Source=" + strServiceName + ";User Id=" + strUserID + ";Password=" + strPassword;
		}
	}
}
