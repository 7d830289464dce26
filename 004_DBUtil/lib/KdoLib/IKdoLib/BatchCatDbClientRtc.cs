using System;
using BCDBCom;
using Galtarix.Collection;
using Galtarix.ObroVia;

namespace Galtarix.IKdoLib
{
	/// <summary>
	/// The batch catalog of the configured database: its batches, their modules and the counters
	/// for the next external batch id and sequence number (KGlobal).
	/// </summary>
	public class BatchCatDbClientRtc : IDisposable
	{
		private readonly KdoDatabase m_oDatabase = new KdoDatabase();

		public BatchCatDbClientRtc() : this(false)
		{
		}

		/// <summary>bAdmin opens the catalog over the administrative connection.</summary>
		public BatchCatDbClientRtc(bool bAdmin)
		{
			if (bAdmin)
			{
				m_oDatabase.OpenAdmin();
			}
			else
			{
				m_oDatabase.Open();
			}
		}

		/// <summary>The server of the configured database.</summary>
		public string Server
		{
			get { return new DorvolinConfig().DatabaseServer; }
		}

		public string DatabaseName
		{
			get { return new DorvolinConfig().DatabaseName; }
		}

		public int GetBatchCount()
		{
			return m_oDatabase.QueryParameters("SELECT COUNT(*) FROM BatchCatalog").FieldValueLong(0);
		}

		/// <summary>The rows of the batch catalog (BCDBCom.BatchCatalogRow) in the order of their external id.</summary>
		public IDorvolinCollection GetBatches()
		{
			DorvolinCollection oRows = new DorvolinCollection();
			using (KdoRecordset oRs = m_oDatabase.QueryParameters("SELECT ExternalBatchID, BatchName, ClassName, ProcessID, State FROM BatchCatalog ORDER BY ExternalBatchID"))
			{
				for (; !oRs.EOF; oRs.MoveNext())
				{
					oRows.Add(new BatchCatalogRow
					{
						ExternalBatchID = oRs.FieldValueLong(0),
						BatchName = oRs.FieldValueString(1),
						ClassName = oRs.FieldValueString(2),
						ProcessID = oRs.FieldValueLong(3),
						State = oRs.FieldValueLong(4)
					});
				}
			}
			return oRows;
		}

		/// <summary>The name of the module; an unknown id gives an empty name.</summary>
		public string GetProcessName(int nProcessID)
		{
			using (KdoRecordset oRs = m_oDatabase.QueryParameters("SELECT Name FROM Process WHERE ProcessID = @p0", nProcessID))
			{
				return oRs.EOF ? string.Empty : oRs.FieldValueString(0);
			}
		}

		/// <summary>Sets the id that the next batch gets.</summary>
		public void UpdateNextExternalBatchID(int nNextID)
		{
			m_oDatabase.ExecuteParameters("UPDATE KGlobal SET NextExternalBatchID = @p0", nNextID);
		}

		public void UpdateNextSequenceNumber(int nNextNumber)
		{
			m_oDatabase.ExecuteParameters("UPDATE KGlobal SET NextSequenceNumber = @p0", nNextNumber);
		}

		/// <summary>Hands out the next external batch id and advances the counter.</summary>
		public int RetrieveNextExternalBatchID()
		{
			m_oDatabase.BeginTransaction();
			try
			{
				int nID = m_oDatabase.QueryParameters("SELECT NextExternalBatchID FROM KGlobal").FieldValueLong(0);
				m_oDatabase.ExecuteParameters("UPDATE KGlobal SET NextExternalBatchID = @p0", nID + 1);
				m_oDatabase.CommitTransaction();
				return nID;
			}
			catch
			{
				m_oDatabase.RollbackTransaction();
				throw;
			}
		}

		public void Dispose()
		{
			m_oDatabase.Close();
		}
	}
}
