// Stand-in for the CAD system: the lines of a multiline style, kept in order of offset, the highest
// (the top line) first.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class MlineStyleElementCollection : IEnumerable
    {
        private readonly List<MlineStyleElement> elements = new List<MlineStyleElement>();

        public int Count => elements.Count;

        public MlineStyleElement this[int index] => elements[index];

        /// <summary>Adds the element in its place by offset; returns that index.</summary>
        public int Add(MlineStyleElement newElement, bool checkIfReferenced)
        {
            int i = elements.Count(e => e.Offset >= newElement.Offset);
            elements.Insert(i, newElement);
            return i;
        }

        public void RemoveAt(int index)
        {
            elements.RemoveAt(index);
        }

        internal MlineStyleElementCollection Copy()
        {
            var copy = new MlineStyleElementCollection();
            copy.elements.AddRange(elements.Select(e => new MlineStyleElement(e.Offset, e.Color)));
            return copy;
        }

        public IEnumerator GetEnumerator()
        {
            return elements.GetEnumerator();
        }
    }
}
