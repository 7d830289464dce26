// Stand-in for the CAD system's drawing-indexing runtime: the extractor run, the steps of a job in
// order (prepare, index, graphics, end), either as a script for the host or through a plug-in's actions.
using System;
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DwgIndx
{
    public static class ExtractorWorker
    {
        /// <summary>Writes the script of the run; with useScriptFilesForSubL the graphics step is the LISP
        /// function instead of the command. 0, or 1 when the file can't be written.</summary>
        public static uint CreateScript(WorkerParams workerParams, string scriptFile, bool useScriptFilesForSubL)
        {
            string p = workerParams.ParamFilePath;
            string graphics = useScriptFilesForSubL ? "(dwf2f2ddwgauto \"" + p.Replace("\\", "/") + "\")" : "DWF2F2DDWGAUTO\n" + p;
            try
            {
                File.WriteAllText(scriptFile, "PREPAREFORPROPERTYEXTRACTION\n" + p + "\nINDEXEXTRACTOR\n" + p + "\n" + graphics + "\nEXTRACTOREND\n" + p + "\n");
                return 0;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is ArgumentException)
            {
                new WorkerMessenger().LogError("CreateScript: " + ex.Message);
                return 1;
            }
        }

        /// <summary>Runs the steps through the actions; 0, or 1 when a step failed (logged).</summary>
        public static uint RunCoreActions(WorkerParams workerParams, IDwgIndxCoreActions actions, Database database)
        {
            var messenger = new WorkerMessenger();
            try
            {
                actions.PrepareForPropertyExtraction();
                actions.IndexExtractor();
                actions.Dwf2F2dDwgAuto();
                actions.ExtractorEnd();
                return 0;
            }
            catch (Exception ex)
            {
                messenger.LogError("RunCoreActions: " + ex.GetType().Name + ": " + ex.Message);
                return 1;
            }
        }
    }
}
