using System;
using Galtarix.IObroVia;
using Galtarix.ObroVia;

namespace Galtarix.IKdoLib
{
	/// <summary>
	/// The separate database that the statistics move to: Begin opens it with the statistics
	/// schema inside a transaction, the caller copies the rows into it, Commit keeps them and makes
	/// it the configured statistics database, Rollback drops them.
	/// </summary>
	public class KdoStatsMoveTransaction : KdoTransactionTarget, IDisposable
	{
		private bool m_bHasEnterpriseLicense;
		private KdoDatabase m_oTarget;

		/// <summary>What the caller found licensed, and the licence server confirms (feature 15).</summary>
		public bool HasEnterpriseLicense
		{
			get { return m_bHasEnterpriseLicense && KdoLicence.HasFeature(KdoLicence.EnterpriseFeature); }
			set { m_bHasEnterpriseLicense = value; }
		}

		/// <summary>
		/// Opens the target statistics database in a transaction, with the statistics schema
		/// installed where it is missing. Without the enterprise licence the move is refused.
		/// </summary>
		public KdoDatabase Begin()
		{
			if (!HasEnterpriseLicense)
			{
				throw KdoLicence.Refusal();
			}
			m_oTarget = OpenConnection();
			if (!m_oTarget.TableExists("StatsBatch"))
			{
				m_oTarget.InstallSchema(KdoConnections.StatsSchema);
				m_oTarget.ChangeSchemaLevel(true, DorvolinServicePackNum.DorvolinServicePack0, KdoDatabaseRtc.CurrentServicePack);
			}
			m_oTarget.BeginTransaction();
			return m_oTarget;
		}

		/// <summary>Keeps the copied rows and makes the target the configured statistics database.</summary>
		public void Commit()
		{
			m_oTarget.CommitTransaction();
			m_oTarget.Close();
			m_oTarget = null;
			DorvolinConfig oConfig = new DorvolinConfig();
			if (m_strDbms == Constants.DbmsOracle)
			{
				oConfig.SetStatsDbmsOracle(Server, m_strUserID, m_strPassword);
			}
			else if (m_strDbms == Constants.DbmsIbmDb2)
			{
				oConfig.SetStatsDbmsIbmDb2(Server, Database, m_strUserID, m_strPassword);
			}
			else
			{
				oConfig.SetStatsDbmsSqlServer(Server, Database, m_bSqlAuthentication, m_strUserID, m_strPassword);
			}
			oConfig.StatsIsCreatedDatabase = m_bCreate;
		}

		/// <summary>Drops what was copied; the configuration stays as it was.</summary>
		public void Rollback()
		{
			if (m_oTarget != null)
			{
				m_oTarget.Close();
				m_oTarget = null;
			}
		}

		public void Dispose()
		{
			Rollback();
		}
	}
}
