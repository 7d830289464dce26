using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using Galtarix.IObroVia;
using Galtarix.ObroVia;

namespace Galtarix.IKdoLib
{
	/// <summary>
	/// The connections of part 049's layer that the database classes use: the configured main and
	/// statistics databases, and a database named by server, database and login (a move's target).
	/// </summary>
	internal static class KdoConnections
	{
		internal const string CaptureSchema = "Capture";
		internal const string StatsSchema = "Stats";

		internal static IDorvolinConnection Main(bool bExclusive)
		{
			return new DorvolinWorkspace { Exclusive = bExclusive }.GetACSystemConnection();
		}

		internal static IDorvolinConnection Stats()
		{
			DorvolinConfig oConfig = new DorvolinConfig();
			if (!oConfig.StatsUseSeparateDB)
			{
				return Main(false);
			}
			if (oConfig.StatsIsDBMSOracle)
			{
				return new ObroVia.Dbms.Oracle.AcSystemWorkspace().CreateStatsConnection();
			}
			if (oConfig.StatsIsDBMSIbmDb2)
			{
				return IbmDb2(oConfig.StatsIbmDb2Server, oConfig.StatsIbmDb2Database, oConfig.StatsIbmDb2UserID, oConfig.StatsIbmDb2Password);
			}
			return new ObroViaSqlServer().Stats();
		}

		/// <summary>Creates the configured main database (SQL Server) and returns the open connection to it.</summary>
		internal static IDorvolinConnection CreateMain()
		{
			DorvolinConfig oConfig = new DorvolinConfig();
			if (!oConfig.IsDBMSSqlServer)
			{
				IDorvolinConnection oExisting = Main(false);
				oExisting.Open();
				return oExisting;
			}
			return new ObroViaSqlServer().Create(oConfig);
		}

		/// <summary>
		/// The configured system (bStats: statistics) database through a connection that writes its
		/// statements to PatchDB.sql (SQL Server and Oracle; reads still go to the database).
		/// </summary>
		internal static IDorvolinConnection Script(bool bStats)
		{
			DorvolinConfig oConfig = new DorvolinConfig();
			IAcSystemWorkspace oWorkspace;
			if (bStats ? oConfig.StatsUseSeparateDB && oConfig.StatsIsDBMSOracle : oConfig.IsDBMSOracle)
			{
				oWorkspace = new ObroVia.Dbms.Oracle.AcSystemWorkspace();
			}
			else
			{
				oWorkspace = new ObroVia.Dbms.MsSql.AcSystemWorkspace();
			}
			oWorkspace.OutputCommandToText = true;
			return bStats ? oWorkspace.CreateStatsConnection() : oWorkspace.CreateConnection();
		}

		/// <summary>A connection to a SQL Server database; bCreate creates the database first (error 4015 when it exists).</summary>
		internal static IDorvolinConnection SqlServer(string strServer, string strDatabase, bool bSqlAuthentication, string strUserID, string strPassword, bool bCreate)
		{
			SqlConnectionStringBuilder oBuilder = new SqlConnectionStringBuilder { DataSource = strServer, InitialCatalog = strDatabase, Pooling = false };
			if (!bSqlAuthentication)
			{
				oBuilder.IntegratedSecurity = true;
			}
			IDorvolinConnection oConnection = new ObroVia.Dbms.MsSql.Connection(oBuilder.ConnectionString, bSqlAuthentication ? strUserID : null,
				ObroVia.Dbms.MsSql.Connection.ToSecureString(strPassword ?? string.Empty), new DorvolinConfig().CommandTimeout);
			if (bCreate)
			{
				try
				{
					oConnection.Create();
				}
				catch (Exception oException) when (oException.Message.IndexOf("already exists", StringComparison.OrdinalIgnoreCase) >= 0)
				{
					throw KdoErrors.Create(KdoErrors.DatabaseExists, oException.Message, oException);
				}
			}
			return oConnection;
		}

		internal static IDorvolinConnection Oracle(string strServiceName, string strUserID, string strPassword)
		{
			return new ObroVia.Dbms.Oracle.Connection("Data Source=" + strServiceName + ";User Id=" + strUserID + ";Password=" + strPassword, new DorvolinConfig().CommandTimeout);
		}

		internal static IDorvolinConnection IbmDb2(string strServer, string strDatabase, string strUserID, string strPassword)
		{
			return new ObroVia.Dbms.IbmDb2.Connection(DorvolinWorkspace.Db2ConnectionString(strServer, strDatabase, strUserID, strPassword), new DorvolinConfig().CommandTimeout);
		}

		/// <summary>
		/// The statements of a schema script shipped with this library (Schema/*.sql), one per GO
		/// batch; in the form strForm (Schema/NAME.Oracle.sql) where the library has one.
		/// </summary>
		internal static IEnumerable<string> SchemaBatches(string strSchema, string strForm = "")
		{
			Assembly oAssembly = Assembly.GetExecutingAssembly();
			using (Stream oStream = oAssembly.GetManifestResourceStream("Galtarix.IKdoLib.Schema." + strSchema + strForm + ".sql") ?? oAssembly.GetManifestResourceStream("Galtarix.IKdoLib.Schema." + strSchema + ".sql"))
			using (StreamReader oReader = new StreamReader(oStream))
			{
				List<string> oLines = new List<string>();
				foreach (string strLine in oReader.ReadToEnd().Replace("\r", "").Split('\n'))
				{
					if (strLine.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase))
					{
						string strBatch = string.Join("\n", oLines.Where(s => !s.TrimStart().StartsWith("--"))).Trim();
						if (strBatch.Length > 0)
						{
							yield return strBatch;
						}
						oLines.Clear();
					}
					else
					{
						oLines.Add(strLine);
					}
				}
			}
		}

		/// <summary>The tables that a schema script creates, in their order.</summary>
		internal static string[] SchemaTables(string strSchema)
		{
			return SchemaBatches(strSchema).Where(s => s.StartsWith("CREATE TABLE ", StringComparison.OrdinalIgnoreCase))
				.Select(s => s.Substring(13).Split(' ', '(')[0]).ToArray();
		}

		/// <summary>part 049's SQL Server system workspace.</summary>
		private class ObroViaSqlServer
		{
			internal IDorvolinConnection Stats()
			{
				return new ObroVia.Dbms.MsSql.AcSystemWorkspace().CreateStatsConnection();
			}

			internal IDorvolinConnection Create(IDorvolinConfig oConfig)
			{
				try
				{
					return new ObroVia.Dbms.MsSql.AcSystemWorkspace().CreateDatabase(oConfig);
				}
				catch (Exception oException) when (oException.Message.IndexOf("already exists", StringComparison.OrdinalIgnoreCase) >= 0)
				{
					throw KdoErrors.Create(KdoErrors.DatabaseExists, oException.Message, oException);
				}
			}
		}
	}
}
