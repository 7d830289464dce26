// Stand-in for the CAD system: the values of a result buffer, one after the other.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ResultBufferEnumerator : IEnumerator<TypedValue>
    {
        private readonly IEnumerator<TypedValue> values;

        internal ResultBufferEnumerator(IEnumerator<TypedValue> values)
        {
            this.values = values;
        }

        public TypedValue Current => values.Current;

        object IEnumerator.Current => Current;

        public bool MoveNext() => values.MoveNext();

        public void Reset() => values.Reset();

        public void Dispose() => values.Dispose();
    }
}
