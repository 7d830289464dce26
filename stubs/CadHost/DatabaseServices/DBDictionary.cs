// Stand-in for the CAD system: a dictionary of the drawing (such as the multiline styles'): objects
// under names, compared without regard to case, listed in the order they were set.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DBDictionary : DBObject, IEnumerable<DBDictionaryEntry>
    {
        private List<DBDictionaryEntry> entries = new List<DBDictionaryEntry>();

        public int Count => entries.Count;

        public bool Contains(string entryName)
        {
            return IndexOf(entryName) >= 0;
        }

        public ObjectId GetAt(string entryName)
        {
            int i = IndexOf(entryName);
            if (i < 0)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
            return entries[i].Value;
        }

        /// <summary>Puts the object under the name (replacing what was there); a new object joins the drawing.</summary>
        public ObjectId SetAt(string searchKey, DBObject newValue)
        {
            if (newValue.ObjectId.IsNull)
                Database.AddObject(newValue, 0);
            int i = IndexOf(searchKey);
            if (i >= 0)
                entries[i] = new DBDictionaryEntry(searchKey, newValue.ObjectId);
            else
                entries.Add(new DBDictionaryEntry(searchKey, newValue.ObjectId));
            return newValue.ObjectId;
        }

        public string NameAt(ObjectId objId)
        {
            foreach (DBDictionaryEntry e in entries)
                if (e.Value == objId)
                    return e.Key;
            throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
        }

        /// <summary>Renames an entry; the new name may not be taken by another.</summary>
        public void SetName(string oldName, string newName)
        {
            int i = IndexOf(oldName), j = IndexOf(newName);
            if (i < 0)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
            if (j >= 0 && j != i)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.DuplicateRecordName);
            entries[i] = new DBDictionaryEntry(newName, entries[i].Value);
        }

        /// <summary>Takes the entry out of the dictionary (the object stays, until it is erased).</summary>
        public ObjectId Remove(string key)
        {
            ObjectId id = GetAt(key);
            entries.RemoveAt(IndexOf(key));
            return id;
        }

        private int IndexOf(string name)
        {
            return entries.FindIndex(e => string.Equals(e.Key, name, StringComparison.OrdinalIgnoreCase));
        }

        internal override void CopyCollections()
        {
            entries = entries.ToList();
        }

        public IEnumerator<DBDictionaryEntry> GetEnumerator()
        {
            return entries.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
