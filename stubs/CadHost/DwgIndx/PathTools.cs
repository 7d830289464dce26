// Stand-in for the CAD system's drawing-indexing runtime: the places of an extractor run's files.
using System.IO;

namespace Autodesk.AutoCAD.DwgIndx
{
    public static class PathTools
    {
        /// <summary>Makes the job's output folder.</summary>
        public static void PrepareWorkerRun(WorkerParams workerParams)
        {
            Directory.CreateDirectory(workerParams.OutputFolderPath);
        }

        /// <summary>The run's script, beside the parameter file.</summary>
        public static string BuildScriptFilePath(WorkerParams workerParams)
        {
            return Path.Combine(Path.GetDirectoryName(workerParams.ParamFilePath), "dwgextractor.scr");
        }
    }
}
