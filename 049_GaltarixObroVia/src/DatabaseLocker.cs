using System;
using System.Data;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Locks a database for one process by holding a lock on the lock table inside an open
	/// transaction; the lock lasts until Unlock or Dispose. Each database system supplies its lock
	/// statement and recognises its own errors.
	/// </summary>
	internal abstract class DatabaseLocker : IDisposable
	{
		protected IDbConnection m_oConnection;
		protected IDbTransaction m_oTransaction;

		protected DatabaseLocker(string strConnection, object oCredential)
		{
		}

		/// <summary>Name of the table whose row the lock is taken on.</summary>
		internal string DatabaseLockTableName
		{
			get { return "Dorvolin_DbLock"; }
		}

		internal abstract string FormatLockCommand(string strMode);

		internal abstract bool IsDuplicateException(Exception oException);

		internal abstract bool IsLockingException(Exception oException);

		/// <summary>A count query with {0} for the table name.</summary>
		internal abstract string TableExistsFormat { get; }

		protected int Execute(string strSQL)
		{
			using (IDbCommand oCommand = m_oConnection.CreateCommand())
			{
				oCommand.CommandText = strSQL;
				oCommand.Transaction = m_oTransaction;
				return oCommand.ExecuteNonQuery();
			}
		}

		protected bool IsLockTableCreated()
		{
			using (IDbCommand oCommand = m_oConnection.CreateCommand())
			{
				oCommand.CommandText = string.Format(TableExistsFormat, DatabaseLockTableName);
				oCommand.Transaction = m_oTransaction;
				return Convert.ToInt32(oCommand.ExecuteScalar()) > 0;
			}
		}

		/// <summary>Ends the locking transaction and closes the connection.</summary>
		public void Unlock()
		{
			if (m_oTransaction != null)
			{
				try
				{
					m_oTransaction.Rollback();
				}
				finally
				{
					m_oTransaction.Dispose();
					m_oTransaction = null;
				}
			}
			if (m_oConnection != null && m_oConnection.State != ConnectionState.Closed)
			{
				m_oConnection.Close();
			}
		}

		public void Dispose()
		{
			Unlock();
			if (m_oConnection != null)
			{
				m_oConnection.Dispose();
			}
		}
	}
}
