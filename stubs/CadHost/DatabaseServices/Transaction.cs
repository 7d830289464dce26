// Stand-in for the CAD system: a transaction on a drawing. Objects opened for write keep a copy of
// their state and new objects are noted, so that Abort (or Dispose without Commit) puts the drawing
// back, with the system variables it set; Commit keeps the changes (a nested transaction hands its undo to the one around it).
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Transaction : IDisposable
    {
        private readonly TransactionManager manager;
        private readonly Dictionary<DBObject, DBObject> snapshots = new Dictionary<DBObject, DBObject>();
        private readonly List<DBObject> created = new List<DBObject>();
        private readonly List<Action> undo = new List<Action>();
        private bool ended;

        internal Transaction(TransactionManager manager)
        {
            this.manager = manager;
        }

        public DBObject GetObject(ObjectId id, OpenMode mode)
        {
            if (id.IsNull)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NullObjectId);
            DBObject obj = id.Database.GetObject(id);
            if (mode == OpenMode.ForWrite && !snapshots.ContainsKey(obj) && !created.Contains(obj))
                snapshots.Add(obj, obj.Snapshot());
            return obj;
        }

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => GetObject(id, mode);

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer) => GetObject(id, mode);

        /// <summary>Notes how to undo a change made outside an object (a system variable) if the transaction is aborted.</summary>
        internal void AddUndo(Action action)
        {
            undo.Add(action);
        }

        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (add && !created.Contains(obj))
                created.Add(obj);
        }

        public void Commit()
        {
            End(true);
        }

        public void Abort()
        {
            End(false);
        }

        public void Dispose()
        {
            if (!ended)
                End(false);
        }

        private void End(bool commit)
        {
            if (ended)
                throw new InvalidOperationException("eNotTopTransaction: the transaction has ended");
            ended = true;
            Transaction outer = manager.Pop(this);
            if (commit && outer != null)
            {
                foreach (var pair in snapshots)
                    if (!outer.snapshots.ContainsKey(pair.Key) && !outer.created.Contains(pair.Key))
                        outer.snapshots.Add(pair.Key, pair.Value);
                outer.created.AddRange(created);
                outer.undo.AddRange(undo);
            }
            else if (!commit)
            {
                foreach (var pair in snapshots)
                    pair.Key.Restore(pair.Value);
                foreach (DBObject obj in created)
                    manager.Database.RemoveObject(obj);
                for (int i = undo.Count - 1; i >= 0; i--)
                    undo[i]();
            }
        }
    }
}
