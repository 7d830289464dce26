// Stand-in for the CAD system: the columns of a lookup action's table, in order.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Internal.DatabaseServices
{
    public sealed class LookupColumnDescriptorCollection : IEnumerable<LookupColumnDescriptor>
    {
        private readonly List<LookupColumnDescriptor> columns = new List<LookupColumnDescriptor>();

        public int Count => columns.Count;

        public LookupColumnDescriptor this[int index] => columns[index];

        public void Add(LookupColumnDescriptor column) => columns.Add(column);

        public IEnumerator<LookupColumnDescriptor> GetEnumerator() => columns.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
