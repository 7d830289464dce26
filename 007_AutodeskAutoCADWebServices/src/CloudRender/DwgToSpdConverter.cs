/*
 * Turns the document into an .spd file inside a new temporary folder, in two asynchronous stages.
 * First it queues AutoCAD's -ETRANSMIT command to package the drawing into a zip. When that
 * command ends, it unzips the package and starts Dwg2Spd.exe on the unpacked drawing. The result
 * reaches the caller only through the constructor's callback. It gets true when the process exits
 * and the .spd exists with nonzero length. It gets false on cancel, command failure, a missing
 * zip, an extraction error or a start error. FILEDIA is forced to 0 while the command runs, and
 * the shared cleanup puts it back and unhooks the command event handlers.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.WebServices.CloudRender.Commands;
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Autodesk.AutoCAD.WebServices.CloudRender
{
    internal class DwgToSpdConverter
    {

        /// <summary>
        /// Set just before the command is queued and cleared by PackageCreationCleanup. The three
        /// handlers check it so that command events arriving outside that window do nothing.
        /// </summary>
        private bool mbEtransmitCommandStarted;
        private string msTempPath;
        /// <summary>
        /// Each of these names starts with a backslash because it is appended directly to
        /// msTempPath, which has no trailing separator.
        /// </summary>
        private string msZipFileName = @"\" + "drawing_transmit.zip";
        private string msUnzipFolder = @"\" + "unzipFiles";
        private string msSpdFilename = @"\" + "output.spd";
        /// <summary>
        /// Given without a directory, so the operating system's usual lookup for process start
        /// decides which executable runs.
        /// </summary>
        private string msTranlationExeLoc = "Dwg2Spd.exe";
        /// <summary>
        /// Holds the user's FILEDIA value so that PackageCreationCleanup can restore it.
        /// </summary>
        private short msOrgnFileDia;
        private Action<bool> mCallbackTranslationDone;
        private Document mDoc;

        public DwgToSpdConverter(Document doc, Action<bool> callback)
        {
            if (doc == null)
            {
                throw new ArgumentNullException("doc");
            }

            if (callback == null)
            {
                throw new ArgumentNullException("callback");
            }

            mCallbackTranslationDone = callback;
            mDoc = doc;
        }

        // output: true - success; false - failed
        public bool Convert()
        {
            // use E-transmit to create drawing package
            bool bRet = CreateEtransmitFile();

            // True only means that the folder was made and the command was queued; the real
            // outcome arrives later through the callback.
            return bRet; 
        }

        private bool CreateEtransmitFile()
        {
            // The handlers are attached before the command is sent, so the command's end, cancel
            // or fail event cannot be missed.
            mDoc.CommandEnded += new CommandEventHandler(DrawingPackageCreated);
            mDoc.CommandCancelled += new CommandEventHandler(DrawingPackageCreationCanceled);
            mDoc.CommandFailed += new CommandEventHandler(DrawingPackageCreationFailed);

            // create temporary folders 
            try
            {
                var path = Path.GetTempPath();
                // The tick count makes the folder name unique for each call, giving a path such as
                // the temp folder plus etransmit followed by a long number.
                msTempPath = path + string.Format("etransmit{0}", DateTime.Now.Ticks);

                Directory.CreateDirectory(msTempPath);
            }
            catch (Exception)
            {
                return false;
            }

            msOrgnFileDia = (short)Application.GetSystemVariable("FILEDIA");
            // With FILEDIA at 0, the command takes its file name from the command line instead of
            // opening a file dialog.
            Application.SetSystemVariable("FILEDIA", (short)0);

            // The underscore selects the English command name whatever the language, and the
            // hyphen selects the command-line form. The string becomes _-etransmit _create
            // followed by the folder path and \drawing_transmit.zip, ending with a newline that
            // submits it.
            string command = string.Format("_-etransmit _create {0}{1}\n", msTempPath, msZipFileName);

            mbEtransmitCommandStarted = true;

            // The command is sent from AutoCAD's main thread through the shared dispatcher, and it
            // runs after the current work finishes.
            RenderOnlineCommand.MainThreadDispatcher.BeginInvoke((Action)delegate ()
            {
                mDoc.SendStringToExecute(command, false, false, true);
            });

            return true;
        }

        private void DrawingPackageCreationCanceled(object sender, CommandEventArgs e)
        {
            if (mbEtransmitCommandStarted == true)
            {
                // The command name is compared in upper case, so only the hyphenated command-line
                // form matches.
                if (e.GlobalCommandName.ToUpper() == "-ETRANSMIT")
                {
                    // The cleanup runs first so FILEDIA is restored and the handlers are detached
                    // before the folder is removed and the caller is told.
                    PackageCreationCleanup();
                    DeleteDirectory();
                    mCallbackTranslationDone(false);
                }
            }
        }

        private void DrawingPackageCreationFailed(object sender, CommandEventArgs e)
        {
            if (mbEtransmitCommandStarted == true)
            {
                if (e.GlobalCommandName.ToUpper() == "-ETRANSMIT")
                {
                    PackageCreationCleanup();
                    DeleteDirectory();
                    mCallbackTranslationDone(false);
                }
            }
        }

        private void DrawingPackageCreated(object sender, CommandEventArgs e)
        {
            if (mbEtransmitCommandStarted == true)
            {
                if (e.GlobalCommandName.ToUpper() == "-ETRANSMIT")
                {
                    // The handlers are detached before the slow extraction and process start, so
                    // later commands do not re-enter this path.
                    PackageCreationCleanup();

                    // On success the callback is deferred to OnTranslationProcessExited.
                    if (ExtractDrawingPackage() == true)
                    {
                        // create spd from .dwg
                        DoSpdTranslation();
                    }
                    else
                    {
                        DeleteDirectory();
                        mCallbackTranslationDone(false);
                    }
                }
            }
        }

        /// <summary>
        /// Removing a new delegate instance works because delegates compare equal by target object
        /// and method.
        /// </summary>
        private void PackageCreationCleanup()
        {
            mbEtransmitCommandStarted = false;

            Application.SetSystemVariable("FILEDIA", msOrgnFileDia);

            mDoc.CommandEnded -= new CommandEventHandler(DrawingPackageCreated);
            mDoc.CommandCancelled -= new CommandEventHandler(DrawingPackageCreationCanceled);
            mDoc.CommandFailed -= new CommandEventHandler(DrawingPackageCreationFailed);
        }

        private bool ExtractDrawingPackage()
        {
            String sZipPath = msTempPath + msZipFileName;
            String extractPath = msTempPath + msUnzipFolder;

            // No zip means the command produced no package, which counts as failure.
            if (File.Exists(sZipPath) == false)
            {
                return false;
            }

            try
            {
                // Extraction errors, such as an existing target file or a corrupt archive, are
                // written to the trace output and turned into false.
                ZipFile.ExtractToDirectory(sZipPath, extractPath);
                return true;
            }
            catch (Exception e)
            {
                Trace.WriteLine(e.Message);
                Trace.WriteLine(e.StackTrace);
                return false;
            }
        }

        private void DoSpdTranslation()
        {
            String sSpdFilePath = msTempPath + msSpdFilename;

            //start the process without a console window and get notified when it exits.
            Process proc = new Process();
            proc.StartInfo.FileName = msTranlationExeLoc;
            proc.StartInfo.CreateNoWindow = true;
            proc.StartInfo.UseShellExecute = false;

            string targetFilename = mDoc.Database.Filename;
            string targetFilename2 = targetFilename.Substring(targetFilename.LastIndexOf('\\'));
            proc.StartInfo.Arguments = "\"" + msTempPath + msUnzipFolder + targetFilename2 + "\" \"" + sSpdFilePath + "\"";

            try
            {
                // Exited is attached and EnableRaisingEvents is set before Start, so a process
                // that ends quickly still raises the event.
                proc.Exited += new EventHandler(OnTranslationProcessExited);
                proc.EnableRaisingEvents = true;
                proc.Start();
            }
            catch (Exception)
            {
                // A start failure, for example when the executable is not found, removes the
                // temporary folder and reports false.
                DeleteDirectory();
                mCallbackTranslationDone(false);
            }
        }

        //Process exit event
        private void OnTranslationProcessExited(object sender, System.EventArgs e)
        {
            // Stays false on every early exit, and the finally block reports it.
            bool bRet = false;

            try
            {
                // Building a FileInfo for a missing file does not throw. Length is read only after
                // File.Exists passes, because the || operator short-circuits.
                var fileInfo = new FileInfo(SpdFilePath);
                // the spd file is not there or 0 length, then the translation failed
                if (File.Exists(SpdFilePath) == false || fileInfo.Length == 0)
                {
                    try
                    {
                        DeleteDirectory();
                    }
                    catch (IOException)
                    {
                        //I/O exception in deleting the temporary drawing file folder is ignored
                    }
                    // Returning here still runs the finally block, so the caller receives false.
                    return;
                }

                bRet = true;
            }
            finally
            {
                // On success the folder is kept, so the caller can read SpdFilePath and later
                // remove it with DeleteDirectory.
                mCallbackTranslationDone(bRet);
            }
        }

        //Delete the directory and the files in it
        public void DeleteDirectory()
        {
            // Deletes recursively, including the zip, the unzipped files and the .spd.
            if (Directory.Exists(DirectoryPath))
            {
                Directory.Delete(DirectoryPath, true);
            }
        }

        public long GetFileSize()
        {
            // Gives the size in bytes of the saved drawing file, or 0 when that file is not on
            // disk.
            var file = new FileInfo(mDoc.Database.Filename);
            if (file.Exists)
            {
                return file.Length;
            }
            return 0;
        }

        public string DwgFileName
        {
            get
            {
                string targetFilename = mDoc.Database.Filename;
                // Keeps only the part after the last backslash, so C:\work\plan.dwg gives
                // plan.dwg.
                return targetFilename.Substring(targetFilename.LastIndexOf('\\') + 1);
            }
        }

        public string DwgFilePath
        {
            get
            {
                // Gives the same path that DoSpdTranslation passes to the translator as its first
                // argument.
                return msTempPath + msUnzipFolder + @"\" + DwgFileName;
            }
        }

        public string SpdFilePath
        {
            get
            {
                return msTempPath + msSpdFilename;
            }
        }

        public string DirectoryPath
        {
            get
            {
                // Stays null until CreateEtransmitFile has set the temporary folder.
                return msTempPath;
            }
        }

    }
}
