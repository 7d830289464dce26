// Stand-in for the CAD system: the columns of a table.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ColumnsCollection
    {
        internal ColumnsCollection(int count)
        {
            Count = count;
        }

        public int Count { get; internal set; }
    }
}
