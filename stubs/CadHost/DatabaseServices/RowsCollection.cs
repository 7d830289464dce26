// Stand-in for the CAD system: the rows of a table.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class RowsCollection
    {
        internal RowsCollection(int count)
        {
            Count = count;
        }

        public int Count { get; internal set; }
    }
}
