// Stand-in for the CAD system: the progress meter of the status bar, written to the command line.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    public class ProgressMeter : IDisposable
    {
        private int limit = 100, done, shown;

        public void SetLimit(int max)
        {
            limit = Math.Max(1, max);
        }

        public void Start(string displayString)
        {
            done = shown = 0;
            Show(displayString + " ");
        }

        /// <summary>One step; a dot for each tenth of the limit.</summary>
        public void MeterProgress()
        {
            done++;
            for (; shown < Math.Min(10, done * 10 / limit); shown++)
                Show(".");
        }

        public void Stop()
        {
            Show("\n");
        }

        private static void Show(string text) => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage(text);

        public void Dispose()
        {
        }
    }
}
