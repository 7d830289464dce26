using Galtarix.IObroVia;

namespace Galtarix.IKdoLib
{
	/// <summary>
	/// The database that a move transaction goes to: a SQL Server database to create or an
	/// existing one, an Oracle schema or a DB2 database, with its login.
	/// </summary>
	public abstract class KdoTransactionTarget
	{
		protected string m_strDbms;
		protected bool m_bCreate;
		protected bool m_bSqlAuthentication;
		protected string m_strUserID;
		protected string m_strPassword;

		public string Server { get; private set; }
		public string Database { get; private set; }

		public void InitializeSqlServer(string strServer, string strDatabase, bool bSqlAuthentication, string strUserID, string strPassword)
		{
			Initialize(Constants.DbmsSqlServer, strServer, strDatabase, strUserID, strPassword, true);
			m_bSqlAuthentication = bSqlAuthentication;
		}

		public void InitializeExistingSqlServer(string strServer, string strDatabase, bool bSqlAuthentication, string strUserID, string strPassword)
		{
			Initialize(Constants.DbmsSqlServer, strServer, strDatabase, strUserID, strPassword, false);
			m_bSqlAuthentication = bSqlAuthentication;
		}

		/// <summary>The schema of the user (strUserID) on the Oracle service.</summary>
		public void InitializeOracle(string strServiceName, string strUserID, string strPassword)
		{
			Initialize(Constants.DbmsOracle, strServiceName, strUserID, strUserID, strPassword, false);
		}

		public void InitializeIbmDb2(string strServer, string strDatabase, string strUserID, string strPassword)
		{
			Initialize(Constants.DbmsIbmDb2, strServer, strDatabase, strUserID, strPassword, false);
		}

		protected void Initialize(string strDbms, string strServer, string strDatabase, string strUserID, string strPassword, bool bCreate)
		{
			m_strDbms = strDbms;
			Server = strServer;
			Database = strDatabase;
			m_strUserID = strUserID;
			m_strPassword = strPassword;
			m_bCreate = bCreate;
		}

		/// <summary>The target's connection; a SQL Server database to create is created first (4015 when it exists).</summary>
		protected KdoDatabase OpenConnection()
		{
			if (m_strDbms == null)
			{
				throw KdoErrors.Create(KdoErrors.General, "The move transaction is not initialized.");
			}
			KdoDatabase oTarget = new KdoDatabase();
			oTarget.Attach(KdoErrors.Wrap(() => m_strDbms == Constants.DbmsOracle ? KdoConnections.Oracle(Server, m_strUserID, m_strPassword)
				: m_strDbms == Constants.DbmsIbmDb2 ? KdoConnections.IbmDb2(Server, Database, m_strUserID, m_strPassword)
				: KdoConnections.SqlServer(Server, Database, m_bSqlAuthentication, m_strUserID, m_strPassword, m_bCreate)));
			return oTarget;
		}
	}
}
