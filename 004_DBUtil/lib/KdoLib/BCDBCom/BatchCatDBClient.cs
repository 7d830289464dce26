/*
 * Gives COM callers the batch catalog and the administration audit. BatchCatDBClient keeps two
 * connections: the catalog one, opened by OpenDatabase and needed by the count and tracking
 * queries, and an optional audit one handed in through SetDatabase. InsertActionAudit writes to
 * the handed-in connection when there is one, else opens the statistics database for that one
 * insert and closes it afterwards. Dispose closes both.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace BCDBCom
{
	/// <summary>An action of the administration audit (the statistics table StatsAdministrative).</summary>
	public interface IActionAuditRecord
	{
		int ActionKey { get; set; }
		DateTime ActionDateTime { get; set; }
		string ModuleName { get; set; }
		string ModuleUniqueID { get; set; }
		string UserID { get; set; }
		string UserName { get; set; }
		string WindowsUserID { get; set; }
		string WindowsUserName { get; set; }
		string StationID { get; set; }
		string MachineName { get; set; }
		string MachineAddress { get; set; }
		int SiteID { get; set; }
		string SiteName { get; set; }
		string Param1 { get; set; }
		string Param2 { get; set; }
		string Param3 { get; set; }
		string Param4 { get; set; }
	}

	public class ActionAuditRecord : IActionAuditRecord
	{
		public int ActionKey { get; set; }
		public DateTime ActionDateTime { get; set; }
		public string ModuleName { get; set; }
		public string ModuleUniqueID { get; set; }
		public string UserID { get; set; }
		public string UserName { get; set; }
		public string WindowsUserID { get; set; }
		public string WindowsUserName { get; set; }
		public string StationID { get; set; }
		public string MachineName { get; set; }
		public string MachineAddress { get; set; }
		public int SiteID { get; set; }
		public string SiteName { get; set; }
		public string Param1 { get; set; }
		public string Param2 { get; set; }
		public string Param3 { get; set; }
		public string Param4 { get; set; }
	}

	/// <summary>
	/// The batch catalog client of the capture modules (parts 046, 050): the batch count, the user
	/// tracking setting (KGlobal.UserTracking) and the audit records, which go to the statistics
	/// database handed in by SetDatabase, else to the configured one.
	/// </summary>
	[ComVisible(true)]
	[ProgId("BCDBCom.BatchCatDBClient")]
	public class BatchCatDBClient : IDisposable
	{
		private KdoDatabase m_oDatabase;
		private KdoDatabase m_oAuditDatabase;

		public void OpenDatabase()
		{
			// Closing first lets OpenDatabase be called again without leaving the earlier
			// connection open.
			CloseDatabase();
			m_oDatabase = new KdoDatabase();
			m_oDatabase.Open();
		}

		public void CloseDatabase()
		{
			if (m_oDatabase != null)
			{
				m_oDatabase.Close();
				m_oDatabase = null;
			}
		}

		private KdoDatabase Database
		{
			get
			{
				if (m_oDatabase == null)
				{
					// Every catalog query goes through this property, so a call before
					// OpenDatabase or after CloseDatabase raises a NotOpen error instead of a null
					// reference.
					throw KdoErrors.Create(KdoErrors.NotOpen, "OpenDatabase was not called.");
				}
				return m_oDatabase;
			}
		}

		public int GetBatchCount()
		{
			// FieldValueLong(0) reads the single count column of the one result row.
			return Database.QueryParameters("SELECT COUNT(*) FROM BatchCatalog").FieldValueLong(0);
		}

		public bool IsUserTrackingEnabled()
		{
			// Any nonzero value in KGlobal.UserTracking counts as enabled.
			return Database.QueryParameters("SELECT UserTracking FROM KGlobal").FieldValueLong(0) != 0;
		}

		/// <summary>The (statistics) database that the audit records go to.</summary>
		public void SetDatabase(ref object oDatabase)
		{
			// The cast throws when the object is not a KdoDatabase; a null clears the target, so
			// later inserts open their own connection again.
			m_oAuditDatabase = (KdoDatabase)oDatabase;
		}

		public void InsertActionAudit(IActionAuditRecord oRecord)
		{
			KdoDatabase oTarget = m_oAuditDatabase;
			// bOwn records whether this call opened the connection, so the finally block closes
			// only such a connection and leaves a handed-in one open.
			bool bOwn = oTarget == null;
			if (bOwn)
			{
				oTarget = new KdoDatabase();
				oTarget.OpenStatsDB();
			}
			try
			{
				// Each row gets a new GUID in brace form ("B") as its AdministrativeID; the
				// eighteen values fill @p0 to @p17 in column order.
				oTarget.ExecuteParameters("INSERT INTO StatsAdministrative (AdministrativeID, ActionKey, ActionDateTime, ModuleName, ModuleUniqueID, UserID, UserName, WindowsUserID, WindowsUserName, StationID, MachineName, MachineAddress, SiteID, SiteName, Param1, Param2, Param3, Param4) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17)",
					Guid.NewGuid().ToString("B"), oRecord.ActionKey, oRecord.ActionDateTime, oRecord.ModuleName, oRecord.ModuleUniqueID, oRecord.UserID, oRecord.UserName,
					oRecord.WindowsUserID, oRecord.WindowsUserName, oRecord.StationID, oRecord.MachineName, oRecord.MachineAddress, oRecord.SiteID, oRecord.SiteName,
					oRecord.Param1, oRecord.Param2, oRecord.Param3, oRecord.Param4);
			}
			finally
			{
				if (bOwn)
				{
					oTarget.Close();
				}
			}
		}

		public void Dispose()
		{
			CloseDatabase();
			// The handed-in audit connection is closed here too, so it ends with this object.
			if (m_oAuditDatabase != null)
			{
				m_oAuditDatabase.Close();
				m_oAuditDatabase = null;
			}
		}
	}
}
