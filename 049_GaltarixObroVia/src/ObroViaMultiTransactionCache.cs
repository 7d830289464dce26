using System;
using System.Collections.Generic;
using System.Data;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Holds the statements of a transaction while TransactionCacheRetryEnabled is set, and runs
	/// them on the connection as one database transaction when the transaction is committed or
	/// the cache grows too large; a failed run can be submitted again.
	/// </summary>
	internal class ObroViaMultiTransactionCache
	{
		/// <summary>Size in characters above which the cache is flushed (partially) before it grows further.</summary>
		internal const int MaxTransactionCacheSize = 64 * 1024;

		private readonly IDorvolinConnectionMethods m_oConnectionMethods;
		private readonly string m_strDelimiter;
		private List<TransactionCacheItem> m_oItems = new List<TransactionCacheItem>();
		private List<TransactionCacheItem> m_oLastFlushed = new List<TransactionCacheItem>();
		private bool m_bCommitOccurred;
		private bool m_bPartialFlushOccurred;

		internal ObroViaMultiTransactionCache(IDorvolinConnectionMethods oConnectionMethods, string strDelimiter)
		{
			m_oConnectionMethods = oConnectionMethods;
			m_strDelimiter = strDelimiter;
		}

		protected IDorvolinConnectionMethods Connection
		{
			get { return m_oConnectionMethods; }
		}

		internal string Delimiter
		{
			get { return m_strDelimiter; }
		}

		internal List<TransactionCacheItem> TransactionCacheItems
		{
			get { return m_oItems; }
		}

		/// <summary>True while the cache is flushed by a commit rather than by its size.</summary>
		internal bool CommitOccurred
		{
			get { return m_bCommitOccurred; }
		}

		public virtual bool IsWaitingForCommit
		{
			get { return false; }
			set { }
		}

		public virtual void InitTransactionCache()
		{
			m_oItems = new List<TransactionCacheItem>();
			m_bCommitOccurred = false;
			m_bPartialFlushOccurred = false;
		}

		/// <summary>Caches a statement, or a procedure call when a parameter list is given.</summary>
		internal void AddStatement(string strStatement, IDorvolinParameterList oParameterList)
		{
			if (oParameterList == null)
			{
				// Each statement ends with the delimiter, so consolidated items stay separate statements.
				if (!strStatement.TrimEnd().EndsWith(m_strDelimiter))
				{
					strStatement += m_strDelimiter;
				}
				AddCachedItem(new TransactionCacheItem(strStatement, CommandType.Text), m_bPartialFlushOccurred);
				VerifyTransactionCacheSize();
			}
			else if (!PreProcessStatement(strStatement, oParameterList))
			{
				AddProcedureToCache(strStatement, oParameterList, false, m_bPartialFlushOccurred);
				VerifyTransactionCacheSize();
			}
		}

		protected virtual bool PreProcessStatement(string strStatement, IDorvolinParameterList oParameterList)
		{
			return false;
		}

		/// <summary>
		/// A call that is too big for the cache, or whose output values the caller wants, stays a
		/// stored procedure item; any other is cached as the text of the call.
		/// </summary>
		protected virtual void AddProcedureToCache(string strProcedure, IDorvolinParameterList oParameterList, bool bAsReader, bool bPartialFlushOccurred)
		{
			if (m_oConnectionMethods.IsTooBigForCache(oParameterList) || oParameterList.HasOutParameter)
			{
				AddCachedItem(new TransactionCacheItem(strProcedure, CommandType.StoredProcedure, oParameterList), bPartialFlushOccurred);
			}
			else
			{
				string strCall = m_oConnectionMethods.FormatStoredProcedure(strProcedure, oParameterList, bAsReader);
				AddCachedItem(new TransactionCacheItem(strCall + m_strDelimiter, CommandType.Text), bPartialFlushOccurred);
			}
		}

		internal void AddCachedItem(TransactionCacheItem oItem, bool bPartialFlushOccurred)
		{
			m_bPartialFlushOccurred = bPartialFlushOccurred;
			m_oItems.Add(oItem);
		}

		/// <summary>Flushes the cache once it holds more than MaxTransactionCacheSize characters.</summary>
		internal void VerifyTransactionCacheSize()
		{
			int nSize = 0;
			foreach (TransactionCacheItem oItem in m_oItems)
			{
				nSize += oItem.Size;
			}
			if (nSize > MaxTransactionCacheSize)
			{
				FlushTransactionCache(null);
				m_bPartialFlushOccurred = true;
			}
		}

		/// <summary>Runs the cached statements in one transaction and empties the cache.</summary>
		public virtual void FlushTransactionCache(string strNextStatement)
		{
			m_oLastFlushed = TransactionCacheItem.ConsolidateItems(m_oItems);
			m_oItems = new List<TransactionCacheItem>();
			Run(m_oLastFlushed);
		}

		/// <summary>Commits: runs what the cache holds and clears it.</summary>
		internal void Commit()
		{
			m_bCommitOccurred = true;
			try
			{
				FlushTransactionCache(null);
			}
			finally
			{
				InitTransactionCache();
			}
		}

		/// <summary>Runs the statements of the last flush again, e.g. after a deadlock.</summary>
		internal void Resubmit()
		{
			Run(m_oLastFlushed);
		}

		private void Run(List<TransactionCacheItem> oItems)
		{
			if (oItems.Count == 0)
			{
				return;
			}
			m_oConnectionMethods.ConnectionBeginTransaction();
			try
			{
				foreach (TransactionCacheItem oItem in oItems)
				{
					m_oConnectionMethods.ExecuteCachedItem(oItem);
				}
				m_oConnectionMethods.ConnectionCommitTransaction();
			}
			catch (Exception)
			{
				m_oConnectionMethods.ConnectionRollbackTransaction();
				throw;
			}
		}

		public override string ToString()
		{
			return string.Join(Environment.NewLine, m_oItems);
		}
	}
}
