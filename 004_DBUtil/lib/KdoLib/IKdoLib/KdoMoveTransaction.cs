using System;
using Galtarix.IObroVia;
using Galtarix.ObroVia;

namespace Galtarix.IKdoLib
{
	/// <summary>
	/// The target of a move of the system database (DatabaseMove.Move): a SQL Server database to
	/// create or an existing one, an Oracle schema, a DB2 database, or the product's own instance.
	/// OpenTarget opens it with the schema installed and empty; ApplyConfiguration then makes it
	/// the configured database.
	/// </summary>
	public class KdoMoveTransaction : KdoTransactionTarget, IDisposable
	{
		/// <summary>The product's own instance: a move there needs no enterprise licence.</summary>
		public bool IsACSystem
		{
			get { return m_strDbms == Constants.DbmsStandard; }
		}

		/// <summary>The product's own SQL Server instance, with its own login and the configured database name.</summary>
		public void InitializeACSystem()
		{
			DorvolinConfig oConfig = new DorvolinConfig();
			Initialize(Constants.DbmsStandard, oConfig.SqlStandardInstance, oConfig.SqlDatabase, "sa", DorvolinConfig.MsdePassword, true);
			m_bSqlAuthentication = true;
		}

		/// <summary>
		/// Opens the target with the library's schema and no rows. A target that exists already
		/// when it is to be created, or that already holds a catalog, is error 4015.
		/// </summary>
		public KdoDatabase OpenTarget()
		{
			KdoDatabase oTarget = OpenConnection();
			if (!oTarget.TableExists("KGlobal"))
			{
				oTarget.InstallSchema(KdoConnections.CaptureSchema);
				oTarget.InstallSchema(KdoConnections.StatsSchema);
				oTarget.ChangeSchemaLevel(false, DorvolinServicePackNum.DorvolinServicePack0, KdoDatabaseRtc.CurrentServicePack);
				oTarget.ChangeSchemaLevel(true, DorvolinServicePackNum.DorvolinServicePack0, KdoDatabaseRtc.CurrentServicePack);
			}
			else if (oTarget.QueryParameters("SELECT COUNT(*) FROM KGlobal").FieldValueLong(0) > 0)
			{
				oTarget.Close();
				throw KdoErrors.Create(KdoErrors.DatabaseExists, "The database " + Database + " on " + Server + " already holds a batch catalog.");
			}
			return oTarget;
		}

		/// <summary>Makes the target the configured system database.</summary>
		public void ApplyConfiguration()
		{
			DorvolinConfig oConfig = new DorvolinConfig();
			if (m_strDbms == Constants.DbmsStandard)
			{
				oConfig.SetAcSystemInstance();
			}
			else if (m_strDbms == Constants.DbmsOracle)
			{
				oConfig.SetDbmsOracle(Server, m_strUserID, m_strPassword);
			}
			else if (m_strDbms == Constants.DbmsIbmDb2)
			{
				oConfig.SetDbmsIbmDb2(Server, Database, m_strUserID, m_strPassword);
			}
			else
			{
				oConfig.SetDbmsSqlServer(Server, Database, m_bSqlAuthentication, m_strUserID, m_strPassword);
			}
			oConfig.IsCreatedDatabase = m_bCreate;
		}

		public void Dispose()
		{
			m_strPassword = null;
		}
	}
}
