/*
 * Defers the statements of a SQL sub-transaction and blocks partial flushes once a deferred call
 * expects an output parameter. PreProcessStatement intercepts only statements whose parameter list
 * has an embedded output parameter. It formats each one as an embedded stored procedure call,
 * caches it and sets the waiting flag. FlushTransactionCache then logs and raises
 * eFLUSH_NoCommitOccurred unless a commit has occurred. InitTransactionCache clears the flag along
 * with the base state.
 */
using Galtarix.RENLETEC.Log;
using Galtarix.IObroVia;
using System;
using System.Data;
using System.Linq;

namespace Galtarix.ObroVia.Dbms.MsSql
{
    /// <summary>
    /// This class represents a statement cache for deferring of a SQL sub-transaction.
    /// </summary>
    internal class MsSqlTransactionCache : ObroViaMultiTransactionCache
    {
        public MsSqlTransactionCache(IDorvolinConnectionMethods oConnectionMethods, string strBatchDelimiter)
            : base(oConnectionMethods, strBatchDelimiter)
        {
            m_bIsWaitingForCommit = false;
        }

        public override bool IsWaitingForCommit
        {
            get
            {
                return m_bIsWaitingForCommit;
            }

            set
            {
                m_bIsWaitingForCommit = value;
            }
        }

        public override void InitTransactionCache()
        {
            // The base reset runs first and the flag is cleared after it, so a reinitialized cache
            // never carries a pending wait over.
            base.InitTransactionCache();

            m_bIsWaitingForCommit = false;
        }

        public override void FlushTransactionCache(string strNextStatement)
        {
            // A flush while an output-parameter call is waiting and no commit has occurred would
            // run only part of the batch, so it is logged and raised.
            if (m_bIsWaitingForCommit && CommitOccurred == false)
            {
                // log exception
                CaptureLog oLog = new CaptureLog();
                // The log and exception text list every cached item, followed by the statement
                // that triggered the flush.
                string strDesc = Environment.NewLine + string.Join(string.Empty, TransactionCacheItems.Select(oItem => oItem.ToString()).ToArray()) + Environment.NewLine + strNextStatement;
                oLog.LogError("Partial flush is not permitted.", 0, 0, (int)ObroViaErrorEnum.eFLUSH_NoCommitOccurred, 0, 0, Environment.NewLine, Environment.StackTrace.ToString(), strDesc);
                ObroViaException.Raise(ObroViaErrorEnum.eFLUSH_NoCommitOccurred, strDesc);
            }

            base.FlushTransactionCache(strNextStatement);
        }

        protected override bool PreProcessStatement(string strStatement, IDorvolinParameterList oParameterList)
        {
            // Returning false leaves the statement to the normal path; true is returned only after
            // the statement has been cached.
            bool bIsOutputParameterExpected = oParameterList.HasEmbededOutputParameter;
            if (bIsOutputParameterExpected == false)
            {
                //don't do anything special
                return false;
            }
            else
            {
                AddProcedureToCache(strStatement, oParameterList);
                m_bIsWaitingForCommit = true;
                return true;
            }
        }

        protected virtual void AddProcedureToCache(string strProcedure, IDorvolinParameterList oParameterList)
        {
            // Connection must be this namespace's Connection type, or the cast throws
            // InvalidCastException.
            String strStatement = ((Connection)Connection).FormatEmbeddedStoredProcedure(strProcedure, oParameterList);
            AddStatementToCache(strStatement, oParameterList);
        }

        private void AddStatementToCache(string strStatement, IDorvolinParameterList oParameterList)
        {
            // An empty formatted statement is dropped without being cached.
            if (strStatement.Length > 0)
            {
                // Trailing whitespace is ignored in this check, so with ";" as the delimiter,
                // "EXEC p ;" is not given a second ";".
                if (!strStatement.TrimEnd().EndsWith(Delimiter))
                {
                    strStatement += Delimiter;
                }
                TransactionCacheItem oItem = new TransactionCacheItem(strStatement, CommandType.Text, oParameterList);
                AddCachedItem(oItem, false);
                // The size is checked after each single add.
                VerifyTransactionCacheSize();
            }
        }

        private bool m_bIsWaitingForCommit;
    }
}
