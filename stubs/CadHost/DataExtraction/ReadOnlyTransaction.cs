// Stand-in for the CAD system: a transaction that only reads the drawing.
using System;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class ReadOnlyTransaction : IDisposable
    {
        private readonly Database database;

        /// <summary>A drawing read for data extraction has its table style Standard, as every drawing of the host
        /// has (Database.Tablestyle makes it when the drawing has none yet).</summary>
        public ReadOnlyTransaction(Database database)
        {
            this.database = database;
            _ = database?.Tablestyle;
        }

        public DBObject GetObject(ObjectId id)
        {
            if (id.IsNull)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NullObjectId);
            return id.Database.GetObject(id);
        }

        public void Dispose()
        {
        }
    }
}
