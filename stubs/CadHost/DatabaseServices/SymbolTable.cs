// Stand-in for the CAD system: a symbol table (blocks, registered applications): records by name,
// names compared without regard to case.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        private Dictionary<string, ObjectId> records = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);
        private List<ObjectId> order = new List<ObjectId>();

        public ObjectId this[string key]
        {
            get
            {
                if (!records.TryGetValue(key, out ObjectId id))
                    throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
                return id;
            }
        }

        public bool Has(string key)
        {
            return records.ContainsKey(key);
        }

        /// <summary>Adds the record to the drawing under its name; a name that is taken is refused. An anonymous
        /// name (<c>*</c> and a letter, such as <c>*U</c>) is made unique with a number.</summary>
        public ObjectId Add(SymbolTableRecord value)
        {
            if (value.Name != null && value.Name.Length == 2 && value.Name[0] == '*' && char.IsLetter(value.Name[1]))
            {
                int number = order.Count;
                while (Has(value.Name + number))
                    number++;
                value.Name += number;
            }
            if (string.IsNullOrEmpty(value.Name) || Has(value.Name))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.DuplicateRecordName);
            ObjectId id = Database.AddObject(value, 0);
            value.OwnerId = ObjectId;
            records.Add(value.Name, id);
            order.Add(id);
            return id;
        }

        /// <summary>Enters a record made when the drawing is read.</summary>
        internal void Enter(SymbolTableRecord value, long handle)
        {
            ObjectId id = Database.AddObject(value, handle);
            value.OwnerId = ObjectId;
            records.Add(value.Name, id);
            order.Add(id);
        }

        /// <summary>Enters a record that is in the drawing already (a clone).</summary>
        internal void Adopt(SymbolTableRecord value)
        {
            records.Add(value.Name, value.ObjectId);
            order.Add(value.ObjectId);
        }

        internal override void CopyCollections()
        {
            records = new Dictionary<string, ObjectId>(records, StringComparer.OrdinalIgnoreCase);
            order = new List<ObjectId>(order);
        }

        public IEnumerator<ObjectId> GetEnumerator()
        {
            return order.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
