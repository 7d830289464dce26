/*
 * Opens the statistics database on construction and hands out wrapped commands against it. Dispose
 * rolls back any open transaction, closes the connection and releases the COM object.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Summary description for KdoDatabaseWrap.
	/// </summary>
	public class KdoDatabaseWrap : IDisposable
	{
		private IKdoDatabase m_oDatabase;
      
		public KdoDatabaseWrap()
		{
			m_oDatabase = new KdoDatabase();
			m_oDatabase.ActivatePassword = "<ACTIVATE_PASSWORD>";
			m_oDatabase.OpenStatsDB();
		}

		public void Dispose()
		{
			if (null != m_oDatabase)
			{
				if (m_oDatabase.IsOpen)
				{
					if (m_oDatabase.IsInTransaction)
					{
						// A transaction that was begun but not committed is discarded here, so
						// callers must call CommitTransaction before disposing to keep their
						// changes.
						m_oDatabase.RollbackTransaction();
					}
					m_oDatabase.Close();
				}
				if (Marshal.IsComObject(m_oDatabase))
				{
					Marshal.ReleaseComObject(m_oDatabase);
				}
				m_oDatabase = null;
			}
		}

		public KdoCommandWrap GetNewCommand(string pszCommand)
		{
			// The caller owns the returned wrapper and should dispose it to release the command.
			return new KdoCommandWrap(m_oDatabase.GetNewCommand(pszCommand, 
					Galtarix.IKdoLib.CommandType.Auto));
		}

		public void BeginTransaction()
		{
			m_oDatabase.BeginTransaction();
		}
		
		public void CommitTransaction()
		{
			m_oDatabase.CommitTransaction();
		}
	}
}
