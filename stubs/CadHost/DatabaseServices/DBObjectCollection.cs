// Stand-in for the CAD system: a list of objects (often not in a drawing).
using System.Collections.ObjectModel;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class DBObjectCollection : Collection<DBObject>, System.IDisposable
    {
        public void Dispose()
        {
        }
    }
}
