// Stand-in for the CAD system: the open documents; the stand-in has one open document at a time.
// Opening the next closes the one before, with the collection's events.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class DocumentCollection : IEnumerable
    {
        private Document active;

        internal DocumentCollection()
        {
        }

        public event DocumentCollectionEventHandler DocumentCreated;

        public event DocumentCollectionEventHandler DocumentToBeDestroyed;

        public Document MdiActiveDocument
        {
            get { return active; }
            internal set
            {
                if (active != null)
                    DocumentToBeDestroyed?.Invoke(this, new DocumentCollectionEventArgs(active));
                active = value;
                if (active != null)
                    DocumentCreated?.Invoke(this, new DocumentCollectionEventArgs(active));
            }
        }

        public int Count => active == null ? 0 : 1;

        public IEnumerator GetEnumerator()
        {
            return (active == null ? new List<Document>() : new List<Document> { active }).GetEnumerator();
        }
    }
}
