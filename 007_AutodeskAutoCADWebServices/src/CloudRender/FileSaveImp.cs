/*
 * Makes sure the drawing is saved to disk before continuing, and reports the outcome through a
 * callback. If the drawing has changes or is still a .dwt template, the user is asked with
 * OK/Cancel. On OK, command handlers are hooked, _qsave is queued, and the callback fires later
 * from the command's end, cancel or fail event. On Cancel, SaveFile returns false and the callback
 * is never called. If nothing needs saving, the callback fires at once with true.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using System;
using System.IO;
using System.Windows.Forms;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;


namespace Autodesk.AutoCAD.WebServices.CloudRender
{
    internal class FileSaveImp
    {
        /// <summary>
        /// True only between queuing _qsave and SaveFileCleanUp; the handlers ignore events outside
        /// that window.
        /// </summary>
        private bool mbQsaveCommandStarted;
        private Action<bool> mCallbackFileSaved;
        private Document mDoc;

        public FileSaveImp(Document doc, Action<bool> callback)
        {
            if (callback == null)
            {
                throw new ArgumentNullException("callback");
            }

            if (doc == null)
            {
                throw new ArgumentNullException("doc");
            }

            mCallbackFileSaved = callback;
            mDoc = doc;
        }

        /// <summary>
        /// Returns true when saving is under way or not needed, and false when the user declines.
        /// </summary>
        public bool SaveFile()
        {
            object isModified = Application.GetSystemVariable("DBMOD");
            string targetFilename = mDoc.Database.Filename;
            if (IsDwgNotSaved() == true)
            {
                DialogResult retVal = MessageBox.Show(
                    LocalResources.PromptSaveFile,
                    LocalResources.SaveDrawing_Title,
                    MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Question);

                if (retVal == DialogResult.OK)
                {
                    mbQsaveCommandStarted = true;
                    mDoc.CommandEnded += new CommandEventHandler(DrawingFileSaved);
                    mDoc.CommandCancelled += new CommandEventHandler(SaveFileCancelled);
                    mDoc.CommandFailed += new CommandEventHandler(SaveFileFailed);

                    // Queued rather than run in place, so the save happens after the current work
                    // and its result comes back through the command events.
                    mDoc.SendStringToExecute("_qsave\n", false, false, false);
                    return true;
                }

                return false;
            }

            mCallbackFileSaved(true);

            return true;
        }

        /// <summary>
        /// DBMOD is nonzero when the drawing has unsaved changes. A filename ending in .dwt, in any
        /// case, also counts as unsaved whatever DBMOD says.
        /// </summary>
        private bool IsDwgNotSaved()
        {
            object isModified = Application.GetSystemVariable("DBMOD");
            string targetFilename = mDoc.Database.Filename;

            // 0 means not modified
            return (Convert.ToInt16(isModified) != 0 || targetFilename.EndsWith(".dwt", StringComparison.OrdinalIgnoreCase));
        }

        private void SaveFileCancelled(object sender, CommandEventArgs e)
        {
            if (mbQsaveCommandStarted == true)
            {
                if (e.GlobalCommandName.ToUpper() == "QSAVE")
                {
                    // Cleanup comes before the callback, so a callback that starts another save
                    // finds no stale handlers.
                    SaveFileCleanUp();
                    mCallbackFileSaved(false);
                }
            }
        }

        private void SaveFileFailed(object sender, CommandEventArgs e)
        {
            if (mbQsaveCommandStarted == true)
            {
                if (e.GlobalCommandName.ToUpper() == "QSAVE")
                {
                    SaveFileCleanUp();
                    mCallbackFileSaved(false);
                }
            }
        }

        private void SaveFileCleanUp()
        {
            mbQsaveCommandStarted = false;
            mDoc.CommandEnded -= new CommandEventHandler(DrawingFileSaved);
            mDoc.CommandCancelled -= new CommandEventHandler(SaveFileCancelled);
            mDoc.CommandFailed -= new CommandEventHandler(SaveFileFailed);
        }

        private void DrawingFileSaved(object sender, CommandEventArgs e)
        {
            if (mbQsaveCommandStarted == true)
            {
                if (e.GlobalCommandName.ToUpper() == "QSAVE")
                {
                    SaveFileCleanUp();

                    var path = mDoc.Database.Filename;
                    // Both checks are repeated after QSAVE ends. If the file is not on disk or
                    // still counts as unsaved, the outcome is false, even though the command ended
                    // normally.
                    if (File.Exists(path) == false || IsDwgNotSaved() == true)
                    {
                        mCallbackFileSaved(false);
                    }
                    else
                    {
                        mCallbackFileSaved(true);
                    }
                }
            }
        }

    }
}
