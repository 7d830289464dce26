// Stand-in for the CAD system: the open documents; the stand-in has one open document at a time.
// Opening the next closes the one before, with the collection's events.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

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
            set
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

        private readonly List<Document> behind = new List<Document>();

        /// <summary>Opens the drawing file as the active document (the one before waits behind it). In recover mode
        /// (Internal.Utils) what can't be read is left out and, with AUDITCTL 1, listed in its audit log beside it
        /// (<name>.adt); a file with nothing that can be read is not recoverable.</summary>
        public Document Open(string fileName, bool forReadOnly)
        {
            Document current = active;
            if (!Autodesk.AutoCAD.Runtime.FileOperations.WillOpen(System.IO.Path.GetFullPath(fileName), forReadOnly))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.FilerError);
            var audit = Autodesk.AutoCAD.Internal.Utils.RecoverRequestedMode ? new List<string>() : null;
            Database db;
            try
            {
                db = Database.Read(fileName, audit);
            }
            catch (System.FormatException)
            {
                throw new Autodesk.AutoCAD.Runtime.Exception(audit != null ? Autodesk.AutoCAD.Runtime.ErrorStatus.DwgNotRecoverable : Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);
            }
            if (audit != null && current != null && (short)current.Database.GetSystemVariable("AUDITCTL") == 1)
                System.IO.File.WriteAllLines(System.IO.Path.ChangeExtension(fileName, ".adt"), new[] { "Recovering " + fileName }
                    .Concat(audit).Concat(new[] { audit.Count + " errors found, " + audit.Count + " fixed" }));
            var doc = new Document(System.IO.Path.GetFileName(fileName), db, current?.Editor, forReadOnly || new System.IO.FileInfo(fileName).IsReadOnly);
            if (current != null)
                behind.Add(current);
            active = null;
            Autodesk.AutoCAD.Internal.RecentDocument.Opened(fileName);
            MdiActiveDocument = doc;
            doc.Editor?.WriteMessage("\nOpened " + fileName + ".");
            DocumentActivated?.Invoke(this, new DocumentCollectionEventArgs(doc));
            return doc;
        }

        internal void Close(Document document)
        {
            if (document != active)
                return;
            DocumentToBeDestroyed?.Invoke(this, new DocumentCollectionEventArgs(active));
            active = behind.Count == 0 ? null : behind[behind.Count - 1];
            if (behind.Count > 0)
                behind.RemoveAt(behind.Count - 1);
            Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase = active?.Database;
            Closed(document);
        }
        public int Count => active == null ? 0 : 1;

        public IEnumerator GetEnumerator()
        {
            return (active == null ? new List<Document>() : new List<Document> { active }).GetEnumerator();
        }

        public event DocumentCollectionEventHandler DocumentActivated;

        public event DocumentDestroyedEventHandler DocumentDestroyed;

        /// <summary>After a document closed: the document before it is active again, and its file is closed.</summary>
        private void Closed(Document document)
        {
            DocumentActivated?.Invoke(this, new DocumentCollectionEventArgs(active));
            DocumentDestroyed?.Invoke(this, new DocumentDestroyedEventArgs(document.Database.Filename));
            Autodesk.AutoCAD.Runtime.FileOperations.HasClosed(document.Database.Filename, document.IsReadOnly, true);
        }

        /// <summary>A new drawing from the template file (named Drawing<n>.dwg, beside no file until it is saved), as the active document.</summary>
        public Document Add(string templateFileName)
        {
            Database db = Database.Read(templateFileName);
            var doc = new Document("Drawing" + (behind.Count + 2) + ".dwg", db, active?.Editor, false);
            if (active != null)
                behind.Add(active);
            active = null;
            MdiActiveDocument = doc;
            DocumentActivated?.Invoke(this, new DocumentCollectionEventArgs(doc));
            return doc;
        }

        /// <summary>Whether the user may switch documents (there is one document here).</summary>
        public bool DocumentActivationEnabled { get; set; } = true;
    }
}
