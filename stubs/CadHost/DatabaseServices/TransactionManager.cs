// Stand-in for the CAD system: the drawing's transactions, nested one in another.
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class TransactionManager
    {
        private readonly List<Transaction> open = new List<Transaction>();

        internal TransactionManager(Database database)
        {
            Database = database;
        }

        internal Database Database { get; }

        public Transaction StartTransaction()
        {
            var t = new Transaction(this);
            open.Add(t);
            return t;
        }

        /// <summary>Opens the object in the innermost open transaction.</summary>
        public DBObject GetObject(ObjectId id, OpenMode mode)
        {
            return GetObject(id, mode, false);
        }

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased)
        {
            if (open.Count == 0)
                throw new InvalidOperationException("eNoActiveTransactions");
            return open[open.Count - 1].GetObject(id, mode);
        }

        /// <summary>The innermost open transaction, or null.</summary>
        internal Transaction TopTransaction => open.Count == 0 ? null : open[open.Count - 1];

        /// <summary>Ends the innermost transaction, which must be t; returns the one around it.</summary>
        /// <summary>There is no screen to flush the graphics to.</summary>
        public void QueueForGraphicsFlush()
        {
        }

        internal Transaction Pop(Transaction t)
        {
            if (open.Count == 0 || open[open.Count - 1] != t)
                throw new InvalidOperationException("eNotTopTransaction");
            open.RemoveAt(open.Count - 1);
            return open.Count == 0 ? null : open[open.Count - 1];
        }
    
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer) => GetObject(id, mode, openErased);
}
}
