// Stand-in for the CAD system: the watcher that tells a document when the drawings of its extraction
// tables change. The stand-in has no file watching: it keeps the documents it was given.
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxNotificationManager
    {
        private static readonly DxNotificationManager Instance = new DxNotificationManager();
        private readonly List<Document> documents = new List<Document>();

        public static DxNotificationManager GetNotificationManager()
        {
            return Instance;
        }

        public void AddDocument(Document document)
        {
            if (!documents.Contains(document))
                documents.Add(document);
        }
    }
}
