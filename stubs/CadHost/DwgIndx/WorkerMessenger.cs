// Stand-in for the CAD system's drawing-indexing runtime: the log of an indexing job. Its lines go to
// the command line of the active document (to standard error when there is none).
using System;

namespace Autodesk.AutoCAD.DwgIndx
{
    public class WorkerMessenger : IDisposable
    {
        public void LogMessage(string message) => Write(message);

        public void LogError(string message) => Write("ERROR: " + message);

        internal static void Write(string line)
        {
            var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc != null)
                doc.Editor.WriteMessage("\n" + line + "\n");
            else
                Console.Error.WriteLine(line);
        }

        public void Dispose()
        {
        }
    }
}
