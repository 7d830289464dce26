// Stand-in for the CAD system: the host's notices of the drawing files it opens and closes. Every
// instance hears the same notices: the document collection raises them when it opens a drawing (a
// vetoed open is not done) and when it closes one.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Runtime
{
    public sealed class FileOperations
    {
        private static readonly List<FileOperationsEventHandler> willOpen = new List<FileOperationsEventHandler>();
        private static readonly List<FileOperationsEventHandler> openAborted = new List<FileOperationsEventHandler>();
        private static readonly List<FileOperationsEventHandler> hasClosed = new List<FileOperationsEventHandler>();

        public event FileOperationsEventHandler FileWillOpen { add { willOpen.Add(value); } remove { willOpen.Remove(value); } }
        public event FileOperationsEventHandler FileOpenAborted { add { openAborted.Add(value); } remove { openAborted.Remove(value); } }
        public event FileOperationsEventHandler FileHasClosed { add { hasClosed.Add(value); } remove { hasClosed.Remove(value); } }

        /// <summary>Tells the handlers that the file is about to open; false when one of them vetoed it (they then hear it aborted).</summary>
        internal static bool WillOpen(string filePath, bool readOnly)
        {
            var e = new FileOperationsEventArgs(filePath, readOnly, true);
            foreach (var handler in willOpen.ToArray())
                handler(e);
            if (e.VetoStatus == FileOperationsEventArgs.VetoStatusType.None)
                return true;
            foreach (var handler in openAborted.ToArray())
                handler(e);
            return false;
        }

        internal static void HasClosed(string filePath, bool readOnly, bool unmodified)
        {
            var e = new FileOperationsEventArgs(filePath, readOnly, unmodified);
            foreach (var handler in hasClosed.ToArray())
                handler(e);
        }
    }
}
