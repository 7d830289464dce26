/*
 * Registers AutoCAD commands and AutoLISP functions that run the indexing and extraction steps on
 * the active drawing. Most commands prompt for a JSON index file through PromptForIndexFile, then
 * either build an IndexExtractor in IndexExtractorCommonInit and use it or its WorkerParams, or
 * pass the path straight to Utils routines. A numeric status of zero is treated as success, and
 * other values are printed or logged. Several commands are split into a prompting wrapper and an
 * internal NoPrompt or Guts method, so other code can run the same step with a path it already
 * has. IndexExtractor is meant to be followed by ExtractorEnd, and every Lisp function here
 * returns an empty list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Diagnostics;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DwgIndx;
using AcadIndexDataExtractor;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

// This line is not mandatory, but improves loading performances
[assembly: CommandClass(typeof(DwgIndxCoreMgd.IndexExtractorCommand))]
namespace DwgIndxCoreMgd
{
    /// <summary>
    /// The class has no fields, so the per-document instances that AutoCAD creates for the instance
    /// commands share no state, and the static members keep none either.
    /// </summary>
    public class IndexExtractorCommand
    {
        // This class may contain many commands (with CommandMethod attributes)
        // that will exist for the duration of a drawing being open (edited)
        // in AutoCAD.

        // The CommandMethod attribute can be applied to any public  member 
        // function of any public class.
        // The function should take no arguments and return nothing.
        // If the method is an instance member then the enclosing class is 
        // instantiated for each document opened. When the document is closed,
        // the member is not called again. If the member is a static member then
        // it is not called  for each document. Only once.
        // AutoCAD only has one instance of very command.

        private static string PromptForIndexFile(Editor ed)
        { 
            // Kept when the user presses Enter on an empty answer, because an OK status with an
            // empty string falls through both branches below.
            string default_index_json = "c:\\data\\index.json";
            var pr = ed.GetString(String.Format("Enter name of JSON index file [{0}]:", default_index_json));
            // Any status other than OK, such as Cancel, counts as cancelling the prompt.
            if (pr.Status != PromptStatus.OK)
            {
                ed.WriteMessage("\nIndexing cancelled.\n");
                // An empty result tells callers the prompt was cancelled. DWF2F2DDWGAUTO,
                // INITIALBUBBLE and XREFBUBBLE test for it, while the other commands pass it on to
                // IndexExtractorCommonInit or Utils unchanged.
                default_index_json = "";
            }
            else if (pr.StringResult.Length > 0)
                default_index_json = pr.StringResult;
            return default_index_json;
        }

        /// <summary>
        /// Builds IndexingOptions from the drawing's file name and the JSON path, and returns false
        /// with the extractor left null when the options are not valid. Every extractor-based
        /// command and Guts method depends on this check before it touches the extractor.
        /// </summary>
        internal static bool IndexExtractorCommonInit(out AcadIndexDataExtractor.IndexExtractor theExtractor, Document doc, string jsonFilename)
        {
            // An out parameter must be assigned on every path, including the early return for
            // invalid options.
            theExtractor = null;
            string filename = doc.Name;
            Editor ed = doc.Editor;

            ed.WriteMessage(String.Format("\nIndexing {0} to {1}\n", filename, jsonFilename));

            IndexingOptions options = new IndexingOptions(filename, jsonFilename);
            if (!options.IsValid)
            {
                ed.WriteMessage("\nInvalid options.\n");
                return false;
            }

            theExtractor = new IndexExtractor(options);
            return theExtractor != null;
        }

        /// <summary>
        /// Registered in the DWGExtractor group as a modal command. The attribute makes the method
        /// an instance member, so it runs on the per-document instance.
        /// </summary>
        [CommandMethod("DWGExtractor", "IndexExtractor", CommandFlags.Modal)]
        public void DoIt() // This method can have any name
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;

            var json_path = PromptForIndexFile(doc.Editor);
            IndexExtractorGuts(doc, json_path);
        }

        /// <summary>
        /// Internal so that other code can index a drawing without the prompt. The using block
        /// disposes the messenger on every exit, including the early return when initialisation
        /// fails.
        /// </summary>
        internal static void IndexExtractorGuts(Document doc, string indexJsonFilename)
        {
            using (WorkerMessenger messenger = new WorkerMessenger())
            {
                AcadIndexDataExtractor.IndexExtractor extractor = null;
                if (!IndexExtractorCommonInit(out extractor, doc, indexJsonFilename))
                    return;

                Editor ed = doc.Editor;

                // Preserve the current database (working database), and restore it
                // at the end of indexing.
                Autodesk.AutoCAD.DatabaseServices.Database origWorkingDb = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase;
                // The finally block puts the working database back even if ExtractIndex throws, so
                // later commands see the same database as before.
                try
                {
                    int status = RunExtractor(extractor, messenger);

                    // Any nonzero status is reported as a failure, and its value is printed.
                    if (status != 0)
                    {
                        ed.WriteMessage("\nERROR: Indexing failed " + status.ToString() + ".\n");
                    }
                    else
                    {
                        ed.WriteMessage("\nIndexing completed successfully.\n");
                        // Indexing alone does not produce the output file. The ExtractorEnd
                        // command must be run afterwards with the same index file.
                        ed.WriteMessage("\n*** Run EXTRACTOREND to generate the bubble.json file. ***\n");
                    }
                }
                finally
                {
                    Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase = origWorkingDb;
                }
            }
        }

        [CommandMethod("DWGExtractor", "ExtractorEnd", CommandFlags.Modal)]
        public void ExtractorEnd()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            var json_path = PromptForIndexFile(doc.Editor);
            ExtractorEndGuts(doc, json_path);
        }

        /// <summary>
        /// Reuses the same initialisation, so the options must be valid here too. Only the
        /// extractor's WorkerParams is used, and ExtractIndex is not run again.
        /// </summary>
        internal static void ExtractorEndGuts(Document doc, string indexJsonFilename)
        {
            AcadIndexDataExtractor.IndexExtractor extractor = null;
            if (!IndexExtractorCommonInit(out extractor, doc, indexJsonFilename))
                return;

            uint status = Utils.ExtractorEnd(extractor.Options.WorkerParams);
            doc.Editor.WriteMessage(String.Format("\nExtractorEnd returned {0}\n", status));
        }

        /// <summary>
        /// Times ExtractIndex with a stopwatch and logs the elapsed seconds under a fixed tag. The
        /// status is returned unchanged, so for example a run that takes 2.5 seconds and returns 0
        /// logs elapsedSeconds=2.5 and still reports success.
        /// </summary>
        private static int RunExtractor(IndexExtractor extractor, WorkerMessenger messenger)
        {
            System.Diagnostics.Stopwatch sw = System.Diagnostics.Stopwatch.StartNew();

            int status = extractor.ExtractIndex();

            messenger.LogMessage($"{"dwgindxcoremgd-indexextractorcommand-runextractor"}: ExtractIndex: elapsedSeconds={sw.Elapsed.TotalSeconds}");

            return status;
        }

        /// <summary>
        /// Passes the prompted JSON path and the drawing's file name directly to Utils, without
        /// building IndexingOptions.
        /// </summary>
        [CommandMethod("DWGExtractor", "PREPAREFORPROPERTYEXTRACTION" , CommandFlags.Modal)]
        public void PrepareForPropertyExtractionCommand()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            var jsonPath = PromptForIndexFile(doc.Editor);
            string dwgFilePath = doc.Name;
            Utils.PrepareForPropertyExtraction(jsonPath, dwgFilePath);
        }

        /// <summary>
        /// Returns false when the answer is empty or cancelled. When mustExist is set, it also
        /// returns false if the folder is missing, so a target folder that does not exist yet is
        /// still accepted.
        /// </summary>
        private bool PromptForFolder(Editor ed, string prompt, string defaultDir, bool mustExist, out string folder)
        {
            if (!PromptForNonEmptyString(ed, prompt, defaultDir, out folder))
                return false;

            if (mustExist && !Directory.Exists(folder))
            {
                ed.WriteMessage("\nInvalid folder path. The folder does not exist.\n");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Keeps prompting until the status is OK, Cancel or None, and any other status prints a
        /// retry message. The result is true only when a non-empty string was obtained.
        /// </summary>
        private bool PromptForNonEmptyString(Editor ed, string prompt, string defaultString, out string resultString)
        {
            resultString = null;
            while (true)
            {
                var pr = ed.GetString(prompt);
                if (pr.Status == PromptStatus.OK)
                {
                    // An empty answer takes the default. With a default of C:\src, pressing Enter
                    // yields C:\src, while with the empty defaults used by
                    // CreateSimpleSharePackage it yields an empty string and the method returns
                    // false.
                    resultString = string.IsNullOrEmpty(pr.StringResult) ? defaultString : pr.StringResult;
                    break;
                }
                else if (pr.Status == PromptStatus.Cancel)
                {
                    // resultString stays null here, so the final test returns false.
                    ed.WriteMessage("\nCancelled.\n");
                    break;
                }
                else if (pr.Status == PromptStatus.None)
                {
                    resultString = defaultString;
                    break;
                }
                else
                    ed.WriteMessage("\nInvalid input, try again.\n");
            }
            return !string.IsNullOrEmpty(resultString);
        }

        /// <summary>
        /// Collects paths until the user gives an empty answer, cancels, or names a file that does
        /// not exist. That last answer is dropped and simply ends the list, so zero files is a
        /// valid result. It reads from the active document's editor rather than a passed one.
        /// </summary>
        private void GetCustomFiles(out List<string> files)
        {
            files = new List<string>();

            PromptResult pr;
            do
            {
                pr = (Application.DocumentManager.MdiActiveDocument.Editor).
                    GetString("\nPlease specify full path for additional file to be included: ");
                if (pr.Status != PromptStatus.OK || string.IsNullOrEmpty(pr.StringResult) || !File.Exists(pr.StringResult))
                    break;
                files.Add(pr.StringResult);
            }
            while (pr.Status == PromptStatus.OK);
        }

        [CommandMethod("DWGExtractor", "CREATEBUBBLEPACKAGE", CommandFlags.Modal)]
        public void CreateBubblePackage()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = doc.Editor;

            // The default source folder is the process's current directory, not the drawing's
            // folder.
            string defDir = Directory.GetCurrentDirectory();
            string sourceFolder;
            string msg = string.Format("\nEnter folder path from which to create bubble [{0}]: ",
                defDir);
            if (!PromptForFolder(ed, msg, defDir, true, out sourceFolder))
                return;

            // The default output folder is a sibling named Result. For C:\work\proj,
            // GetDirectoryName gives C:\work and the default becomes C:\work\Result. With a
            // trailing separator, C:\work\proj\ gives C:\work\proj\Result.
            string defResultDirName = Path.GetDirectoryName(sourceFolder);
            string defResultDir = Path.Combine(defResultDirName, "Result");
            msg = string.Format("\nEnter folder path to store bubble output [{0}]: ",
                defResultDir);
            string targetFolder;
            if (!PromptForFolder(ed, msg, defResultDir, false, out targetFolder))
                return;

            // Now ask for the drawing file to be processed
            string drawingPath;
            // An empty answer falls back to the active drawing's own file.
            var pr = doc.Editor.GetString(String.Format("\nSpecify the pathname for the drawing file [{0}]:", doc.Name));
            if (pr.Status != PromptStatus.OK)
            {
                doc.Editor.WriteMessage("\n Failed to get output folder.\n");
                return;
            }
            drawingPath = pr.StringResult;
            if (string.IsNullOrEmpty(drawingPath))
                drawingPath = doc.Name;
            // The drawing path must name an existing file before any custom files are requested.
            if (!File.Exists(drawingPath))
            {
                doc.Editor.WriteMessage("\nCannot find the specified drawing file.\n");
                return;
            }

            List<string> customFiles;
            GetCustomFiles(out customFiles);

            // All four properties are set before Build, and Count is read only after Build has
            // run.
            BubbleBuilder buildBubble = new BubbleBuilder();
            buildBubble.SourceFolder = sourceFolder;
            buildBubble.TargetFolder = targetFolder;
            buildBubble.DrawingPath = drawingPath;
            buildBubble.CustomFiles = customFiles;
            buildBubble.Build();

            doc.Editor.WriteMessage("\nA total of " + buildBubble.Count.ToString() + " files are copied to result folder.\n");
        }

        /// <summary>
        /// Exposed to AutoLISP as collectf2dmetadata. It reads one text argument and passes it to
        /// Utils. If the argument cannot be read, nothing is collected, and the caller gets the
        /// same empty list either way.
        /// </summary>
        [LispFunction("collectf2dmetadata")]
        public ResultBuffer CollectF2dMetadataFunction(ResultBuffer rbArgs)
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
            // No document may be active when this is called from Lisp, so a null editor is passed
            // on to LispTools in that case.
            var ed = doc == null ? null : doc.Editor;

            ResultBuffer rbEnd = new ResultBuffer();
            // The ListBegin and ListEnd pair with nothing between them forms the empty list that
            // is returned on every path.
            rbEnd.Add(new TypedValue((int)LispDataType.ListBegin));

            TypedValue[] tvArgs;
            string stringArg;
            if (LispTools.GetTypedValuesFromResultBuffers(out tvArgs, rbArgs, 1U, ed) &&
                LispTools.GetTypedValueText(out stringArg, tvArgs, 0U, ed))
            {
                Autodesk.AutoCAD.DwgIndx.Utils.CollectF2dMetadataFunction(stringArg);
            }

            rbEnd.Add(new TypedValue((int)LispDataType.ListEnd));
            return rbEnd;
        }

        [CommandMethod("DWGExtractor", "CreateSimpleSharePackage", CommandFlags.Modal)]
        public void CreateSimpleSharePackage()
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
            var ed = doc.Editor;

            string inputFolder;
            // With an empty default, pressing Enter alone ends the command, because
            // PromptForNonEmptyString then returns false.
            if (!PromptForFolder(ed,
                "\nEnter the input folder name: ",
                string.Empty,           // There is no useful default.
                true,                   // The input folder must exist.
                out inputFolder))
            {
                return;
            }

            string packageFile;
            if (!PromptForNonEmptyString(ed,
                "\nEnter the output package file name: ",
                string.Empty,           // There is no useful default.
                out packageFile))
            {
                return;
            }

            // The status is printed together with both inputs and is not otherwise checked.
            uint status = Utils.CreateSimpleSharePackage(inputFolder, packageFile);

            ed.WriteMessage(string.Format("\nInputFolder: {0}", inputFolder));
            ed.WriteMessage(string.Format("\nPackageFile: {0}", packageFile));
            ed.WriteMessage(string.Format("\nCreateSimpleSharePackage: Result={0}", status));
            ed.WriteMessage(Environment.NewLine);
        }

        /// <summary>
        /// A static command method, so the enclosing class is not instantiated for it. The body
        /// runs inside ExceptionTools.TryCatchAction.
        /// </summary>
        [CommandMethod("DWGExtractor", "DWF2F2DDWGAUTO", CommandFlags.Modal)]
        public static void Dwf2F2dAutoCommand()
        {
            ExceptionTools.TryCatchAction(() =>
            {
                var doc = Application.DocumentManager.MdiActiveDocument;
                var ed = doc.Editor;

                string indexParamsPath = PromptForIndexFile(doc.Editor);
                // An empty path means the index prompt was cancelled, so nothing is converted.
                if (!string.IsNullOrEmpty(indexParamsPath))
                {
                    Dwf2F2dAutoCommandNoPrompt(doc, indexParamsPath);
                }
            });
        }

        /// <summary>
        /// The WorkerParams built from the index path and the drawing name are disposed once the
        /// conversion returns.
        /// </summary>
        internal static void Dwf2F2dAutoCommandNoPrompt(Document document, string indexParamsPath)
        {
            using (var workerParams = new WorkerParams(indexParamsPath, document.Name))
            {
                // The host's IsRunningDWFToF2D flag is passed along with the drawing's database.
                uint status = Utils.DWFToF2DAutoCommandGuts(workerParams, document.Database, IndexingOptions.IsRunningDWFToF2D);
                if (status != 0)
                {
                    document.Editor.WriteMessage($"ERROR: DWFToF2DAutoCommandGuts returned {status}\n");
                }
            }
        }

        /// <summary>
        /// Decides whether to convert before delegating to dwf2f2ddwg. The default comes from
        /// IsRunningDWFToF2D, and a RUNDWF2F2D value in the drawing's ACAD_DWGEXTRACTOR_VARS
        /// overrides it when Utils can read it. For example, a false host flag with a stored true
        /// still enables the conversion.
        /// </summary>
        [LispFunction("dwf2f2ddwgauto")]
        public static ResultBuffer Dwf2F2dDwgAutoFunction(ResultBuffer rbArgs)
        {
            using (WorkerMessenger messenger = new WorkerMessenger())
            {
                bool isDwgIndexerJob = AcadIndexDataExtractor.IndexingOptions.IsRunningDWFToF2D;
                // Stays null when no drawing value was read, which the log prints as "?".
                bool? is_override = null;
                bool enable = isDwgIndexerJob;  // Initialize with the proper default for the current host application.

                // The output layer state must be fresh even when we are not converting.
                // If we failed to read/write the xrefs for instance, some other external
                // service may try to reload an xref that does not exist.
                var doc = Application.DocumentManager.MdiActiveDocument;
                if (doc != null)
                {
                    bool rundwf2f2d = false;
                    if (Utils.GetSimpleDwgVarBool(ref rundwf2f2d, doc.Database, "ACAD_DWGEXTRACTOR_VARS", "RUNDWF2F2D"))
                    {
                        is_override = rundwf2f2d;
                        enable = rundwf2f2d;
                    }
                }
                // Logs, for example, Enabled=1 IsRunning=0 Rundwf2f2d=1 when a drawing setting
                // turned the conversion on.
                messenger.LogMessage($"DWF2F2DDWGAUTO: Enabled={(enable ? "1" : "0")} IsRunning={(isDwgIndexerJob ? "1" : "0")} Rundwf2f2d={(is_override.HasValue ? (is_override.Value ? "1" : "0") : "?")}");
                // Cleared on every path before the enable test, so the saved flag is reset even
                // when no conversion follows.
                Utils.setViewAndLayerStateDataSaved(false);

                // When the conversion is disabled, the function returns the same empty list that
                // dwf2f2ddwg returns.
                if (!enable)
                {
                    ResultBuffer rbEnd2 = new ResultBuffer();
                    rbEnd2.Add(new TypedValue((int)LispDataType.ListBegin));
                    rbEnd2.Add(new TypedValue((int)LispDataType.ListEnd));
                    return rbEnd2;
                }
            }
            // The messenger above is already disposed at this point, and Dwf2F2dDwgFunction
            // creates its own.
            return Dwf2F2dDwgFunction(rbArgs);
        }

        /// <summary>
        /// The first Lisp argument is the index parameter file. An optional second argument names
        /// the drawing to work on, and without it the active document's file name is used. Failures
        /// are logged under a fixed tag instead of being thrown, and an empty list is always
        /// returned.
        /// </summary>
        [LispFunction("dwf2f2ddwg")]
        public static ResultBuffer Dwf2F2dDwgFunction(ResultBuffer rbArgs)
        {
            using (WorkerMessenger messenger = new WorkerMessenger())
            {
                var doc = Application.DocumentManager.MdiActiveDocument;
                var ed = doc == null ? null : doc.Editor;

                ResultBuffer rbEnd = new ResultBuffer();
                rbEnd.Add(new TypedValue((int)LispDataType.ListBegin));

                // An empty value means no step has failed yet, and each later step runs only while
                // it stays empty.
                string failMessage = string.Empty;
                TypedValue[] tvArgs;
                if (!LispTools.GetTypedValuesFromResultBuffers(out tvArgs, rbArgs, 1U, ed))
                {
                    failMessage = "failed-gettypedvaluesfromresultbuffers-1";
                }
                else if (!LispTools.GetTypedValueText(out var indexParamsPath, tvArgs, 0U, ed))
                {
                    failMessage = "failed-gettypedvaluetext-0";
                }
                else
                {
                    string workingFile = null;
                    // A second argument, when present, takes precedence over the active document,
                    // so no document needs to be open in that case.
                    if (tvArgs.Length > 1)
                    {
                        if (!LispTools.GetTypedValueText(out workingFile, tvArgs, 1U, ed))
                        {
                            failMessage = "failed-gettypedvaluetext-1";
                        }
                    }
                    else if (doc == null)
                    {
                        failMessage = "failed-null-document";
                    }
                    else
                        workingFile = doc.Name;

                    // The converter runs only when both the index path and the working file were
                    // obtained.
                    if (String.IsNullOrEmpty(failMessage))
                    {
                        using (var workParams = new WorkerParams(indexParamsPath, workingFile))
                        {
                            if (!Utils.RunDWFToF2DConverterDwg(messenger, workParams))
                                failMessage = "failed-rundwftof2dconverterdwg";
                        }
                    }
                }

                // Only the first failure reached is logged, because each later step is skipped
                // once a message is set.
                if (!String.IsNullOrEmpty(failMessage))
                {
                    messenger.LogError(String.Format("{0}: {1}", "dwgindxcoremgd-indexextractorcommand-dwf2f2ddwgfunction", failMessage));
                }

                rbEnd.Add(new TypedValue((int)LispDataType.ListEnd));
                return rbEnd;
            }
        }

        /// <summary>
        /// Writes a script from the WorkerParams and queues it with _SCRIPT on the active document,
        /// instead of running the extraction inside this command.
        /// </summary>
        [CommandMethod("DWGExtractor", "DwgExtractorScripted", CommandFlags.Modal)]
        public void DwgExtractorScriptCommand()
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
            string indexParamsPath = PromptForIndexFile(doc.Editor);

            AcadIndexDataExtractor.IndexExtractor extractor = null;
            if (!IndexExtractorCommonInit(out extractor, doc, indexParamsPath))
                return;

            Editor ed = doc.Editor;
            WorkerParams workParams = extractor.Options.WorkerParams;

            // Prepares the worker run before the script path is built from the same WorkerParams.
            PathTools.PrepareWorkerRun(workParams);
            var scriptFile = PathTools.BuildScriptFilePath(workParams);

            // Script files are used for the sub-steps only when the host is neither full AutoCAD
            // nor the core console.
            bool useScriptFilesForSubL = (!Utils.IsAutoCAD() && !Utils.IsCoreConsole());
            uint status = ExtractorWorker.CreateScript(workParams, scriptFile, useScriptFilesForSubL);

            if (status != 0)
            {
                ed.WriteMessage(String.Format("\nFailed to create script (status {0}): {1}\n", status, scriptFile));
                ed.WriteMessage("\nNothing extracted.\n");
            }
            else
            {
                ed.WriteMessage(System.String.Format("\n{0} script generated and started.\n", scriptFile));

                // Turn Filedia off so that running .dwfx files works correctly.
                short oldFiledia = Convert.ToInt16(Application.GetSystemVariable("FILEDIA"));
                short newFiledia = oldFiledia;
                // FILEDIA is changed only when it is 1, and any other value is left as it was.
                if (oldFiledia == 1)
                {
                    Application.SetSystemVariable("FILEDIA", 0);
                    newFiledia = 0;
                }

                // Builds, for example, "_SCRIPT run.scr" followed by a newline. The underscore
                // prefix selects the command's global name whatever the language of the user
                // interface.
                string cmd = "_SCRIPT ";
                cmd += scriptFile;
                cmd += "\n";

                // Make the document activate before sending the messages to execute.
                doc.SendStringToExecute(cmd, true, false, true);

                // Restore filedia.
                if (oldFiledia != newFiledia)
                {
                    // Restores the value only when it was changed above.
                    Application.SetSystemVariable("FILEDIA", oldFiledia);
                }
            }
        }

        /// <summary>
        /// Runs the core actions in-process on the drawing's database, rather than through a script
        /// as DwgExtractorScripted does.
        /// </summary>
        [CommandMethod("DWGExtractor", "DwgExtractor", CommandFlags.Modal)]
        public void DwgExtractorRunCommand()
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
            string indexParamsPath = PromptForIndexFile(doc.Editor);

            AcadIndexDataExtractor.IndexExtractor extractor = null;
            if (!IndexExtractorCommonInit(out extractor, doc, indexParamsPath))
                return;

            WorkerParams workParams = extractor.Options.WorkerParams;

            var coreActions = new ExtractorCoreActions(doc, workParams);

            uint status = ExtractorWorker.RunCoreActions(workParams, coreActions, doc.Database);

            // Prints the parameter file path and the raw status, without treating a nonzero status
            // differently.
            doc.Editor.WriteMessage($"\nRunExtractor(\"{workParams.ParamFilePath}\") returned {status}.\n");
        }

        [CommandMethod("DWGExtractor", "INITIALBUBBLE", CommandFlags.Modal)]
        public static void InitialBubbleCommand()
        {
            ExceptionTools.TryCatchAction(() =>
            {
                var doc = Application.DocumentManager.MdiActiveDocument;
                var ed = doc.Editor;

                string indexParamsPath = PromptForIndexFile(doc.Editor);
                if (!string.IsNullOrEmpty(indexParamsPath))
                {
                    InitialBubbleCommandNoPrompt(doc, indexParamsPath);
                }
            });
        }

        /// <summary>
        /// Creates the initial bubble from the drawing's database and the index path, and prints
        /// the status only when it is nonzero.
        /// </summary>
        internal static void InitialBubbleCommandNoPrompt(Document document, string indexParamsPath)
        {
            uint status = Utils.CreateInitialBubble(document.Database, indexParamsPath);
            if (status != 0)
            {
                document.Editor.WriteMessage($"ERROR: CreateInitialBubble returned {status}\n");
            }
        }

        [CommandMethod("DWGExtractor", "XREFBUBBLE", CommandFlags.Modal)]
        public static void XrefBubbleCommand()
        {
            ExceptionTools.TryCatchAction(() =>
            {
                var doc = Application.DocumentManager.MdiActiveDocument;
                var ed = doc.Editor;

                string indexParamsPath = PromptForIndexFile(doc.Editor);
                if (!string.IsNullOrEmpty(indexParamsPath))
                {
                    XrefBubbleCommandNoPrompt(doc, indexParamsPath);
                }
            });
        }

        /// <summary>
        /// Creates the xref bubble in the same way as InitialBubbleCommandNoPrompt, and reports
        /// only a nonzero status.
        /// </summary>
        internal static void XrefBubbleCommandNoPrompt(Document document, string indexParamsPath)
        {
            uint status = Utils.CreateXrefBubble(document.Database, indexParamsPath);
            if (status != 0)
            {
                document.Editor.WriteMessage($"ERROR: CreateXrefBubble returned {status}\n");
            }
        }
    }
}
