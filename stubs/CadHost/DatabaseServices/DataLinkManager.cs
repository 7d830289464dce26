// Stand-in for the CAD system: the data links of a drawing, by name.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class DataLinkManager
    {
        private readonly Database database;

        internal DataLinkManager(Database database)
        {
            this.database = database;
        }

        private IEnumerable<DataLink> Links => database.Objects.OfType<DataLink>().Where(l => !l.IsErased);

        public int DataLinkCount => Links.Count();

        public ObjectIdCollection GetDataLink()
        {
            return new ObjectIdCollection(Links.Select(l => l.ObjectId).ToArray());
        }

        public ObjectId GetDataLink(string name)
        {
            return Links.FirstOrDefault(l => string.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase))?.ObjectId ?? ObjectId.Null;
        }

        /// <summary>Adds the link to the drawing; its name must be free.</summary>
        public ObjectId AddDataLink(DataLink dataLink)
        {
            if (!GetDataLink(dataLink.Name).IsNull)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.DuplicateRecordName);
            ObjectId id = database.AddObject(dataLink, 0);
            // Unlike AutoCAD, where the caller adds a new data link to its transaction with
            // AddNewlyCreatedDBObject, this stub does that itself when a transaction is open.
            database.TransactionManager.TopTransaction?.AddNewlyCreatedDBObject(dataLink, true);
            return id;
        }
    }
}
