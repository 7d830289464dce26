using System.Collections.Generic;
using System.Text;
using System.Data;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia
{
    /// <summary>
    /// A cache item as stored in a transaction cache. Associates some SQL code
    /// with some parameters, and additionally keeps track of its own size for easy book-keeping.
    /// </summary>
    internal class TransactionCacheItem
    {
        /// <summary>
        /// Size counts the characters of the statement text plus what the parameter list reports as
        /// its cache size, and is used for bookkeeping.
        /// </summary>
        private StringBuilder       m_oTextCache = null;
        private CommandType         m_oCommandType;
        private IDorvolinParameterList   m_oParameterList;
        private int                 m_nSize;
        private IDbCommand          m_oCommand;

        internal TransactionCacheItem(string strText, CommandType oCommandType)
            : this(strText, oCommandType, null)
        { }

        internal TransactionCacheItem(string strText, CommandType oCommandType, IDorvolinParameterList oParameterList)
        {
            m_oTextCache = new StringBuilder(strText);
            m_oCommandType = oCommandType;
            m_oParameterList = oParameterList;

            m_nSize = m_oTextCache.Length;

            if (oParameterList != null)
            {
                m_nSize += oParameterList.TransactionCacheSize;
            }
        }

        /// <summary>
        /// The text is copied into a new builder, so appending to the copy leaves the source
        /// unchanged. The parameter list and command are shared with the source.
        /// </summary>
        internal TransactionCacheItem(TransactionCacheItem oItem)
        {
            if (oItem.m_oTextCache != null)
            {
                m_oTextCache = new StringBuilder(oItem.Text);
            }
            m_oCommandType = oItem.CommandType;
            m_oParameterList = oItem.ParameterList;
            m_nSize = oItem.Size;
            m_oCommand = oItem.Command;
        }

        /// <summary>
        /// Wraps a command object that has no text. Text would throw here because the builder is
        /// null. TableDirect keeps the item out of consolidation.
        /// </summary>
        internal TransactionCacheItem(IDbCommand oCommand)
        {
            m_oTextCache = null;
            m_nSize = 0;
            m_oCommandType = CommandType.TableDirect;
            m_oCommand = oCommand;
            m_oParameterList = null;
        }

        public string Text
        {
            get { return m_oTextCache.ToString(); }
        }

        public CommandType CommandType
        {
            get { return m_oCommandType; }
        }

        public IDorvolinParameterList ParameterList
        {
            get { return m_oParameterList; }
        }

        public int Size
        {
            get { return m_nSize; }
        }

        public IDbCommand Command
        {
            get { return m_oCommand; }
        }

        public void AddStatement(string strStatement)
        {
            m_oTextCache.Append(strStatement);
            // Size grows only by the text length. Parameter lists added later are not counted.
            m_nSize += strStatement.Length;
        }

        public void AddStatement(string strStatement, IDorvolinParameterList oParameterList)
        {
            AddStatement(strStatement);
            // Replaces any earlier parameter list instead of merging with it, so only the most
            // recent statement's parameters are kept.
            m_oParameterList = oParameterList;
        }

        /// <summary>
        /// Returns true if all statements in this transaction cache item can be consolidated into a
        /// single statement. (at the moment this only applies to inline SQL statements - i.e., those
        /// with a CommandType of CommandType.Text.
        /// </summary>
        /// <remarks>Consolidation may be unsupported or not always appropriate using specific DBMSs or client libraries
        /// (i.e., some client libraries do not allow more than a single statement; to batch multiple
        /// statements, they insist on using the provided batch command stuff, etc). In addition,
        /// implementations of consolidation may have limits on the number of statements cached before
        /// consolidating (e.g., there may be parameter count limits)</remarks>
        /// <returns>true if this transaction item can participate in a command consolidation (i.e.,
        /// most items do when executing on most DBMSs), or false if the item cannot participate
        /// in a consolidation (e.g., if the command type is a stored procedure).</returns>
        public virtual bool CanConsolidate
        {
            get
            {
                // for simplicity, we currently only consolidate inline SQL statements
                return m_oCommandType == CommandType.Text;
            }
        }

        /// <summary>
        /// Takes a collection of transaction cache items, and tries to cache consecutive sequences of 
        /// consolidatable items into a single command.
        /// </summary>
        /// <param name="oItems">the collection of transaction items to evaluate for consolidation</param>
        /// <returns>a new collection of items, containing all consolidateable items grouped into a single consolidated statement</returns>
        public static List<TransactionCacheItem> ConsolidateItems(List<TransactionCacheItem> oItems)
        {
            // Runs of Text items next to each other are merged into one item, and every other item
            // stays separate. For example, the order Text, Text, StoredProcedure, Text gives three
            // items.
            List<TransactionCacheItem> newCacheItems = new List<TransactionCacheItem>();
            TransactionCacheItem pendingConsolidation = null;

            foreach (TransactionCacheItem item in oItems)
            {
                if (pendingConsolidation == null || !pendingConsolidation.CanConsolidate || !item.CanConsolidate)
                {
                        // unrelated to the other item - let the caches know this is a separate batch
                    pendingConsolidation = new TransactionCacheItem(item);
                    newCacheItems.Add(pendingConsolidation);
                }
                else if (pendingConsolidation.CanConsolidate && item.CanConsolidate)
                {
                        // both items can participate in consolidation - append this item to the pending one
                    if (item.ParameterList != null && item.ParameterList.Count > 0)
                    {
                        // Statements are joined exactly as written, so each statement's text must
                        // carry its own separator.
                        pendingConsolidation.AddStatement(item.Text, item.ParameterList);
                    }
                    else
                    {
                        pendingConsolidation.AddStatement(item.Text);
                    }
                }
            }

            return newCacheItems;
        }

        /// <summary>
        /// Overrides ToString() to return the user-readable text for the transaction cache item. This is mainly
        /// used for debugging purposes
        /// </summary>
        /// <returns>a user-readable string representation of this transaction cache item</returns>
        public override string ToString()
        {
            return Text;
        }
    }
}
