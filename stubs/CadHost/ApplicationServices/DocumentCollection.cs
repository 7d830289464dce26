// Stand-in for the CAD system: the open documents; the stand-in has one open document at a time.
// Opening the next closes the one before, with the collection's events.
using System.Collections;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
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
                // The working drawing follows the document that becomes active.
                Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase = active?.Database;
                if (active != null)
                    DocumentCreated?.Invoke(this, new DocumentCollectionEventArgs(active));
            }
        }

        public IEnumerator GetEnumerator()
        {
            return (active == null ? new List<Document>() : new List<Document> { active }).GetEnumerator();
        }
    
        /// <summary>Opens the drawing as the active document, in place of the one open now.</summary>
        public Document Open(string fileName, bool forReadOnly)
        {
            Editor editor = active?.Editor;
            MdiActiveDocument = new Document(System.IO.Path.GetFileName(fileName), Database.Read(fileName), editor, forReadOnly);
            editor?.WriteMessage("\nOpened " + fileName + ".");
            return active;
        }
}
}
