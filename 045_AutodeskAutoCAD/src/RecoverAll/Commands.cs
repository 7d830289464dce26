/*
 * Runs the RECOVERALL command, which can also be called from LISP. It may first show a warning
 * dialog, then asks for a host drawing, recovers and saves it, recovers the xrefs the host lists,
 * and shows a report. One RecoverEngine lives for the whole run, and the command stores the host
 * path and host error on it. The engine's XrefFullPaths dictionary maps each path to an error
 * text, or to null, and is what the report dialog receives. The engine calls run in the order
 * OpenAndRecover, FindXrefPaths, SaveDocument, RecoverAllXrefs, because FindXrefPaths needs the
 * opened host and RecoverAllXrefs works through the paths it collected.
 */
using System.IO;
using System.Windows.Forms;

using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.ApplicationServices;

using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;

using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.AutoCAD.Internal;
using Autodesk.Windows;
using Autodesk.AutoCAD.Internal.Scripts;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using TaskDialog = Autodesk.Windows.TaskDialog;

namespace Autodesk.AutoCAD.RecoverAll
{
    public class Commands
    {
        bool RecoverAllTaskDialogCallback(ActiveTaskDialog taskDialog, TaskDialogCallbackArgs args, object mpCallbackData)
        {
            switch (args.Notification)
            {
                // Enable the confirmation button only while the verification box is unchecked.

                // Handle only the TaskDialogNotification.VerificationClicked Event
                case TaskDialogNotification.VerificationClicked:
                    taskDialog.EnableButton(
                        1002,
                        !args.VerificationFlagChecked);
                    break;
            }
            return false;// return false to let the Taskdialog close.
        }                                 
        
        [CommandMethod("AcRecoverAll", "RECOVERALL", "RECOVERALL", CommandFlags.Session, "RECOVERALL")]
        public void RecoverAll()
        {
            // On non "Classic" interface mode we show an information dlg
            if (!Application.DocumentManager.MdiActiveDocument.Editor.UseCommandLineInterface)
            {
                int dialogResult = 0; //cancel
                TaskDialog dialog = TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), AcadTaskDialogs.RecoverAllWarning, null);
                dialog.Callback = RecoverAllTaskDialogCallback;
                // Without a current HostApplicationServices the dialog is shown with no owner
                // window; otherwise it is parented to the main application window.
                if (HostApplicationServices.Current == null)
                    dialogResult = dialog.Show((IWin32Window)null);
                else
                    dialogResult = dialog.Show(Application.MainWindow.Handle);

                // Any result other than 1001, including closing the dialog, ends the command
                // before RecoverEngine is created, so no system variables are changed.
                if (dialogResult != 1001) return;
            }
            // The using block makes Dispose restore the system variables and recover mode set by
            // the constructor, also on the cancel return inside the prompt loop and on exceptions.
            using (RecoverEngine recoverer = new RecoverEngine())
            {

                Document hostDwg = null;
                bool Ok = false;
                Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;

                // Ask to open a file
                PromptOpenFileOptions opts = new PromptOpenFileOptions(LocalResources.SelectFile);
                opts.DialogCaption = LocalResources.SelectFile;
                opts.Filter = LocalResources.dwgFilter;
                opts.FilterIndex = 0;

                bool fileOpenIsOk = false;
                do
                {
                    // The loop repeats after a missing file or any status other than OK or Cancel;
                    // only Cancel leaves the command, through the using block's Dispose.
                    PromptFileNameResult fileStatus = ed.GetFileNameForOpen(opts);
                    if (fileStatus.Status == PromptStatus.Cancel)
                        return;
                    else if (fileStatus.Status == PromptStatus.OK)
                    {
                        FileInfo file = new FileInfo(fileStatus.StringResult);
                        if (file.Exists)
                        {
                            recoverer.XrefHostPath = fileStatus.StringResult;
                            fileOpenIsOk = true;

                            // A read-only host is still recovered; the error is recorded up front
                            // so the result of OpenAndRecover can be combined with it below.
                            if (file.IsReadOnly)
                            {
                                recoverer.XrefHostError = LocalResources.HostReadOnlyError;
                            }
                        }
                        else
                        {
                            MessageBox.Show(
                                string.Format(LocalResources.FileNotFound, fileStatus.StringResult),
                                LocalResources.SelectFile, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }
                } while (!fileOpenIsOk);


                // Reached only with a path set by the loop, since the loop otherwise returns; the
                // length test guards an empty path.
                if (recoverer.XrefHostPath.Length > 0)
                {
                    string error;
                    Ok = recoverer.OpenAndRecover(recoverer.XrefHostPath, out hostDwg, out error);

                    // If opening raised no error but the host file was read-only, the read-only
                    // text is stored under the host path, and because that key now exists
                    // FindXrefPaths will not overwrite it. Otherwise the open error, possibly
                    // null, becomes the host error.
                    if (error == null && recoverer.XrefHostError != null)
                    {
                        recoverer.XrefFullPaths[recoverer.XrefHostPath] = LocalResources.HostReadOnlyError;
                    }
                    else
                    {
                        recoverer.XrefHostError = error;
                    }

                    if (hostDwg != null)
                    {
                        //search for xrefs inside the host drawing
                        int xrefNumber = recoverer.FindXrefPaths(hostDwg);

                        // Saving is tried only when OpenAndRecover returned true, so a host opened
                        // read-only is not saved. On failure the save message is stored alone or
                        // appended after a newline, and then copied to XrefHostError.
                        if (Ok && !recoverer.SaveDocument(hostDwg, recoverer.XrefHostPath))
                        {
                            if (error == null || error.Length <= 0)
                            {
                                recoverer.XrefFullPaths[recoverer.XrefHostPath] = LocalResources.DrawingSaveError;
                            }
                            else
                            {
                                recoverer.XrefFullPaths[recoverer.XrefHostPath] = recoverer.XrefFullPaths[recoverer.XrefHostPath] + "\n" + LocalResources.DrawingSaveError;
                            }
                            recoverer.XrefHostError = recoverer.XrefFullPaths[recoverer.XrefHostPath];
                        }

                        // The host is closed without saving again only when no error was recorded;
                        // a host with an error stays open.
                        if (recoverer.XrefHostError == null)
                        {
                            hostDwg.CloseAndDiscard();
                        }

                        // and recover it eventually found
                        if (xrefNumber > 0)
                        {
                            // xrefNumber is the size of the whole dictionary, so it may include
                            // the host's own entry.
                            recoverer.RecoverAllXrefs();
                        }

                        // The progress dialog is closed here only when the host opened; otherwise
                        // Dispose closes it.
                        recoverer.ProgressDialog.Close();
                    }
                    // The report is shown whenever a host path was processed, whether or not the
                    // host opened, and reads all results from the engine.
                    ReportLogDialog reportLogDialog = new ReportLogDialog();
                    if (reportLogDialog != null)
                    {
                        reportLogDialog.RecoverInformation = recoverer;
                        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(reportLogDialog);
                    }
                }
            }
        }


        /// <summary>
        /// This function can be called from LISP
        /// </summary>
        [LispFunction("RECOVERALL", "RECOVERALL")]
        public void RecoverAllFunc(ResultBuffer args)
        {
            // The LISP arguments are ignored; the call runs the same interactive command.
            RecoverAll();
        }
    }
}
