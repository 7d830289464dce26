// Stand-in for the CAD system: a list of typed values (LISP arguments and results, xdata).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ResultBuffer : IEnumerable<TypedValue>, IDisposable
    {
        private readonly List<TypedValue> values = new List<TypedValue>();

        public ResultBuffer(params TypedValue[] values)
        {
            this.values.AddRange(values);
        }

        public void Add(TypedValue value)
        {
            values.Add(value);
        }

        public TypedValue[] AsArray()
        {
            return values.ToArray();
        }

        public ResultBufferEnumerator GetEnumerator()
        {
            return new ResultBufferEnumerator(values.GetEnumerator());
        }

        IEnumerator<TypedValue> IEnumerable<TypedValue>.GetEnumerator()
        {
            return GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public void Dispose()
        {
        }

        /// <summary>Two buffers are equal when they hold the same values in the same order.</summary>
        public override bool Equals(object obj) => obj is ResultBuffer other && values.Count == other.values.Count
            && values.Zip(other.values, (a, b) => a.TypeCode == b.TypeCode && Equals(a.Value, b.Value)).All(same => same);

        public override int GetHashCode() => values.Count;
    }
}
