// Stand-in for the CAD system's drawing-indexing runtime: runs a command's work and reports an
// exception on the command line instead of handing it to the host.
using System;

namespace Autodesk.AutoCAD.DwgIndx
{
    public static class ExceptionTools
    {
        public static void TryCatchAction(Action action)
        {
            try
            {
                action();
            }
            catch (Exception ex)
            {
                WorkerMessenger.Write("ERROR: " + ex.GetType().Name + ": " + ex.Message);
            }
        }
    }
}
