/*
 * Changes how the Db2 transaction cache queues stored procedure calls. A call whose parameter list
 * has an out parameter is stored as its own stored-procedure cache item. Every other call goes
 * through the inherited multi-transaction cache handling.
 */
using System.Data;

using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms.IbmDb2
{
    //=========================================================================
    internal class Db2TransactionCache : ObroViaMultiTransactionCache
    {
        //---------------------------------------------------------------------
        public Db2TransactionCache(IDorvolinConnectionMethods oConnectionMethods, string strBatchDelimiter) : base(oConnectionMethods, strBatchDelimiter)
        {
        }

        //---------------------------------------------------------------------
        protected override void AddProcedureToCache(string strProcedure, IDorvolinParameterList oParameterList, bool bAsReader, bool bPartialFlushOccurred)
        {
            // Only calls with an out parameter take this branch, so the item keeps the parameter
            // list it was given.
            if (oParameterList.HasOutParameter)
            {
                TransactionCacheItem oCacheItem = new TransactionCacheItem(strProcedure,
                                                                           System.Data.CommandType.StoredProcedure,
                                                                           oParameterList);

                // The caller's partial-flush flag is passed on unchanged.
                AddCachedItem(oCacheItem, bPartialFlushOccurred);
            }
            else
            {
                // Calls without out parameters keep the base class's caching exactly as it is.
                base.AddProcedureToCache(strProcedure, oParameterList, bAsReader, bPartialFlushOccurred);
            }
        }
    }
}
