/*
 * Builds database connections for the Oracle path from an IDorvolinConfig, passing the generated
 * connection string and the config's command timeout to a Connection, or to a TextOutputConnection
 * that also receives the output file path when command output to text is switched on. The
 * parameterless methods and the alias methods all funnel into CreateConnection or
 * CreateStatsConnection with a config. Stats connections use their own connection string only when
 * the config asks for a separate database. Backup, upgrade and old-database openings report the
 * unsupported-DBMS error. The text-output flag and file are instance state read as each connection
 * is created, so set them before creating connections.
 */
using System;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms.Oracle
{
    class AcSystemWorkspace : IAcSystemWorkspace
    {
		/// <summary>
		/// Read only when a connection is created, so changing it later leaves connections already
		/// made as they were.
		/// </summary>
		private Boolean m_bOutputCommandToText = false;
		/// <summary>
		/// Defaults to TextOutputUtility.TextOutputFile and is handed to every TextOutputConnection
		/// made while the flag is on.
		/// </summary>
		private String m_strOutputCommandTextFile = Galtarix.ObroVia.Dbms.TextOutputUtility.TextOutputFile;
        
        internal AcSystemWorkspace()
		{
		}
        
        public IDorvolinConnection	CreateDatabase()
		{
			return CreateConnection();
		}

        public IDorvolinConnection	CreateDatabase(IDorvolinConfig oConfig)
		{
			return CreateConnection(oConfig);
		}

		public IDorvolinConnection	CreateConnection()
		{
			// Builds the config from a fixed string argument instead of one supplied by the
			// caller.
			IDorvolinConfig oConfig = new DorvolinConfig("#dDF*W4oP[");
			return this.CreateConnection(oConfig);
		}

        public IDorvolinConnection CreateStatsConnection()
        {
            IDorvolinConfig oConfig = new DorvolinConfig("#dDF*W4oP[");
            return this.CreateStatsConnection(oConfig);
        }

		public IDorvolinConnection	CreateConnection(IDorvolinConfig oDorvolinConfig)
		{
			ConnectionStringGenerator oConnectionStringGenerator= new ConnectionStringGenerator(oDorvolinConfig);
            IDorvolinConnection oConnection;
            if (m_bOutputCommandToText)
            {
                oConnection = new TextOutputConnection(oConnectionStringGenerator.ConnectionString, oDorvolinConfig.CommandTimeout, m_strOutputCommandTextFile);
            }
            else
            {
                oConnection = new Connection(oConnectionStringGenerator.ConnectionString, oDorvolinConfig.CommandTimeout);
            }
            return oConnection;
        }

        public IDorvolinConnection CreateStatsConnection(IDorvolinConfig oDorvolinConfig)
        {
            // When this is false, the stats connection is the ordinary connection from
            // CreateConnection, built on ConnectionString rather than StatsConnectionString.
            if (oDorvolinConfig.StatsUseSeparateDB)
            {
                ConnectionStringGenerator oConnectionStringGenerator = new ConnectionStringGenerator(oDorvolinConfig);
                IDorvolinConnection oConnection;
                if (m_bOutputCommandToText)
                {
                    oConnection = new TextOutputConnection(oConnectionStringGenerator.StatsConnectionString, oDorvolinConfig.CommandTimeout, m_strOutputCommandTextFile);
                }
                else
                {
                    oConnection = new Connection(oConnectionStringGenerator.StatsConnectionString, oDorvolinConfig.CommandTimeout);
                }
                return oConnection;
            }
            else
            {
                return this.CreateConnection(oDorvolinConfig);
            }
        }

        public IDorvolinConnection	ConnectWithConfig(IDorvolinConfig oConfig)
		{
			return this.CreateConnection(oConfig);
		}

		public IDorvolinConnection	OpenOldDatabase(IDorvolinConfig oConfig, string strACSystem)
		{
			// Null is returned only if ObroViaException.Raise returns instead of throwing.
			ObroViaException.Raise(ObroViaErrorEnum.OBROVIA_E_UNSUPPORTED_DBMS);
			return null;
		}
		public IDorvolinConnection	OpenOldMsdeBatchCat(string strMsdeFile)
		{
			ObroViaException.Raise(ObroViaErrorEnum.OBROVIA_E_UNSUPPORTED_DBMS);
			return null;
		}
		public void			Backup()
		{
			ObroViaException.Raise(ObroViaErrorEnum.OBROVIA_E_UNSUPPORTED_DBMS);
		}
		public IDorvolinConnection	OpenForUpgrade()
		{
			ObroViaException.Raise(ObroViaErrorEnum.OBROVIA_E_UNSUPPORTED_DBMS);
			return null;
		}
		public bool OutputCommandToText
		{
			set { m_bOutputCommandToText = value; }
		}
		public String OutputCommandTextFile
		{
			set { m_strOutputCommandTextFile = value; }
			get { return m_strOutputCommandTextFile; }
		}
	}
}
