/*
 * Holds the state of one recover-all run and carries out the recovery steps that the command calls
 * in turn. The constructor records the SDI, AUDITCTL and ISAVEBAK system variables, forces them to
 * 0, 1 and 1, turns on recover-all mode and creates the progress dialog; Dispose restores each
 * changed variable and turns the mode off. FindXrefPaths fills a dictionary from xref path to a
 * known error text, where null marks a drawing still to be recovered. RecoverAllXrefs opens each
 * such drawing through OpenAndRecover, saves it with SaveDocument and appends new messages to the
 * dictionary. A static cancel flag is shared with ProgressDialog.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Windows.Forms;

using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;
using COMException = System.Runtime.InteropServices.COMException;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;


namespace Autodesk.AutoCAD.RecoverAll
{
    // Delegate declaration.
    public delegate void ResponseDelegate(int i, int j, string name);


    internal class RecoverEngine : IDisposable
    {
        /// <summary>
        /// Keys are drawing paths. A null value means the drawing still needs recovery; otherwise
        /// the value holds one or more messages joined by newlines, which the report shows.
        /// </summary>
        private Dictionary<string, string> xrefPaths_;

        /// <summary>
        /// Static so the progress dialog can set it without a reference to the engine;
        /// RecoverAllXrefs clears it at its start.
        /// </summary>
        public static bool isCancel;

        // cache and reset the following to their original values at the end
        private short sdiMode_;
        private short auditCtl_;
        private short iSaveBak_;

        private string xrefHostPath_;
        private string xrefHostError_;

        // define the progress Dlg
        public event ResponseDelegate progressEvent;


        public string XrefHostPath
        {
            get { return xrefHostPath_; }
            set { xrefHostPath_ = value; }
        }
        public string XrefHostError
        {
            get { return xrefHostError_; }
            set { xrefHostError_ = value; }
        }
        public Dictionary<string, string> XrefFullPaths
        {
            get { return xrefPaths_; }
        }

        public ProgressDialog ProgressDialog
        {
            get { return progressDialog_; }
        }

        ProgressDialog progressDialog_;

        public RecoverEngine()
        {
            xrefPaths_ = new Dictionary<string, string>();

            // SDI 0 allows several drawings to be open at once, AUDITCTL 1 makes audits write a
            // report file, and ISAVEBAK 1 keeps a backup when saving.
            sdiMode_ = (short)Application.GetSystemVariable("SDI");
            if (sdiMode_ != 0)
                Application.SetSystemVariable("SDI", 0);

            auditCtl_ = (short)Application.GetSystemVariable("AUDITCTL");
            if (auditCtl_ != 1)
                Application.SetSystemVariable("AUDITCTL", 1);

            iSaveBak_ = (short)Application.GetSystemVariable("ISAVEBAK");
            // Each variable is written only when it differs, and Dispose uses the same test, so
            // variables that already had these values are never touched.
            if (iSaveBak_ != 1)
                Application.SetSystemVariable("ISAVEBAK", 1);


            Utils.SetRecoverAllMode(true);

            progressDialog_ = new ProgressDialog();
        }


        #region IDisposable Members

        public void Dispose()
        {
            // An InvalidInput error from restoring SDI is swallowed so that the other variables
            // are still restored; any other error is rethrown, and the remaining restores are
            // skipped.
            try
            {
                // Restore System Variables
                if (sdiMode_ != 0)
                    Application.SetSystemVariable("SDI", sdiMode_);
            }
            catch (Exception eX)
            {
                if (eX.ErrorStatus == ErrorStatus.InvalidInput)
                {
                    // Ignored.
                }
                else
                {
                    throw eX;   // Some other error.
                }
            }
            if (auditCtl_ != 1)
                Application.SetSystemVariable("AUDITCTL", auditCtl_);
            if (iSaveBak_ != 1)
                Application.SetSystemVariable("ISAVEBAK", iSaveBak_);

            Utils.SetRecoverAllMode(false);

            // The dialog may already be disposed after a cancel, since closing a form shown
            // modelessly disposes it.
            if (!this.progressDialog_.IsDisposed)
            {
                this.progressDialog_.Close();
            }
        }
        #endregion


        #region Open and Recover Drawing

        /// <summary>
        /// Returns false only when the drawing opened read-only. A null document or an
        /// unrecoverable drawing still returns true with error set, so callers must also check
        /// recoveredDocument and error. Example: a drawing that opens read-only gives a document,
        /// DrawingReadOnlyError and false.
        /// </summary>
        public bool OpenAndRecover(string Filename, out Document recoveredDocument, out string error)
        {
            bool isOk = true;

            recoveredDocument = null;
            error = null;

            try
            {
                // Recover-requested mode covers only the Open call and is cleared in finally, even
                // when an exception is rethrown.
                Utils.SetRecoverRequestedMode(true);
                recoveredDocument = Application.DocumentManager.Open(Filename, false);
                if (recoveredDocument == null)
                {
                    error = LocalResources.DrawingNotRecoverableError;
                }
                else if (recoveredDocument.IsReadOnly)
                {
                    error = LocalResources.DrawingReadOnlyError;
                    isOk = false; // It's recoverable but not saveable.
                }
            }
            catch (Exception eX)
            {
                if (eX.ErrorStatus == ErrorStatus.DwgNotRecoverable)
                {
                    error = LocalResources.DrawingNotRecoverableError;
                }
                else
                {
                    // Only DwgNotRecoverable is turned into an error text; any other AutoCAD error
                    // propagates to the caller.
                    throw eX;
                }
            }
            catch (COMException)
            {
                error = LocalResources.DrawingNotRecoverableError;
            }
            finally
            {
                Utils.SetRecoverRequestedMode(false);
            }
            return isOk;
        }
        #endregion


        #region Recover All Xrefs
        /// <summary>
        /// Recover All Xrefs
        /// </summary>
        public void RecoverAllXrefs()
        {
            int i = 0;
            // Clearing the flag first means a cancel from an earlier run does not stop this one.
            isCancel = false;

            // Set up event handler
            progressEvent += new ResponseDelegate(progressDialog_.UpdateProgress);

            // Errors are gathered in a separate dictionary and merged after the loop, so
            // xrefPaths_ is not changed while its keys are enumerated.
            Dictionary<string, string> xrefErrors = new Dictionary<string, string>();

            foreach (string Filename in xrefPaths_.Keys)
            {
                Document recoveredDocument = null;
                string error = null;
                bool isOk = false;

                if (!isCancel)
                {
                    // Fire event
                    progressEvent(++i, xrefPaths_.Count, Filename);

                    if (xrefPaths_[Filename] != null)
                    {
                        // no need to recover already read only or unsaveable
                        continue;
                    }

                    isOk = OpenAndRecover(Filename, out recoveredDocument, out error);
                    if (error != null)
                    {
                        xrefErrors[Filename] = error;
                    }
                }

                // Once the flag is set, this entry and every later one get the cancel message,
                // including entries that already had an error. Because the check follows
                // OpenAndRecover, a drawing that was being opened when cancel was pressed is also
                // tagged.
                if (isCancel)
                {
                    xrefErrors[Filename] = LocalResources.CommandCanceledError;
                }
                else if (recoveredDocument == null)
                {
                    // Whenever no document came back, the unrecoverable text replaces any error
                    // from OpenAndRecover.
                    xrefErrors[Filename] = LocalResources.DrawingNotRecoverableError;
                }
                else
                {
                    // A drawing opened read-only (isOk false) is not saved and stays open; its
                    // read-only error was already recorded above.
                    if (isOk)
                    {
#pragma warning disable
                        if (SaveDocument(recoveredDocument, recoveredDocument.Database.Filename))
#pragma warning restore
                        {
                            // Only a drawing that saved is closed; one that failed to save stays
                            // open.
                            recoveredDocument.CloseAndDiscard();
                        }
                        else
                        {
                            xrefErrors[Filename] = LocalResources.DrawingSaveError;
                        }
                    }
                }
            }

            // An entry that already has a non-empty message gets the new one after a newline;
            // otherwise the new message replaces the null or empty value.
            foreach (string Filename in xrefErrors.Keys)
            {
                if (xrefPaths_[Filename] != null && xrefPaths_[Filename].Length > 0)
                {
                    xrefPaths_[Filename] += "\n" + xrefErrors[Filename];
                }
                else
                {
                    xrefPaths_[Filename] = xrefErrors[Filename];
                }
            }
        }
        #endregion


        #region Save Drawing

        /// <summary>
        /// Returns false without saving for a null database or an empty filename, and for any
        /// AutoCAD or COM exception during the save. Otherwise it saves in place in the current DWG
        /// format.
        /// </summary>
        internal bool SaveDocument(Document doc, string filename)
        {
            if (doc.Database == null || filename.Length == 0)
            {
                return false;
            }
            try
            {
                // The document is locked for the save because the command runs in session context,
                // where writes to a database need an explicit lock.
                using (doc.LockDocument())
                {
                    doc.Database.SaveAs(filename, true, DwgVersion.Current, null);
                }
            }
            catch (Exception)
            {
                return false;
            }
            catch (COMException)
            {
                return false;
            }
            return true;
        }

        #endregion


        #region Find Xref Paths

        // Find Xref paths in drawing 'doc'
        //    prior to recovery
        public int FindXrefPaths(Document doc)
        {
            // Retrieve the xref graph
            XrefGraph xg = doc.Database.GetHostDwgXrefGraph(false);
            // Each node of the host's xref graph is examined; nodes without a block table record
            // id are skipped.
            for (int j = 0; j < xg.NumNodes; j++)
            {
                ObjectId Btrid = xg.GetXrefNode(j).BlockTableRecordId;
                if (Btrid.IsNull) continue;

                // Start a transaction
                using (Transaction trans1 = doc.Database.TransactionManager.StartTransaction())
                {
                    try
                    {

                        BlockTableRecord btr = (BlockTableRecord)trans1.GetObject
                            (Btrid, OpenMode.ForRead, false);
                        if (btr != null && btr.PathName != null && btr.PathName.Length > 0)
                        {
                            string error = null;

                            string path = btr.PathName;
                            // Only a Resolved xref whose file is writable ends with a null error
                            // and so gets recovered later. Every other status gets a message and
                            // is skipped by RecoverAllXrefs, even an unloaded or unreferenced xref
                            // whose file exists and is writable.
                            switch (btr.XrefStatus)
                            {
                                case XrefStatus.Unresolved:
                                    error = LocalResources.UnexpectedError;
                                    break;
                                case XrefStatus.FileNotFound:
                                    // failed to locate it
                                    error = LocalResources.DrawingNotFoundError;
                                    break;
                                case XrefStatus.Resolved:

                                    Database xrefDb = btr.GetXrefDatabase(false);

                                    if (xrefDb != null && xrefDb.Filename != null && xrefDb.Filename.Length > 0)
                                    {
                                        // use the resolved path
                                        path = xrefDb.Filename;

                                        FileInfo file = new FileInfo(xrefDb.Filename);
                                        if (file.IsReadOnly)
                                            error = LocalResources.DrawingReadOnlyError;
                                    }
                                    else
                                    {
                                        // fail safe
                                        error = LocalResources.UnexpectedError;
                                    }
                                    break;
                                case XrefStatus.Unloaded:
                                case XrefStatus.Unreferenced:

                                    FileInfo file1 = new FileInfo(btr.PathName);
                                    if (file1.Exists)
                                    {
                                        if (file1.IsReadOnly)
                                        {
                                            error = LocalResources.DrawingReadOnlyError;
                                        }
                                        else
                                        {
                                            error = LocalResources.UnexpectedError;
                                        }
                                    }
                                    else
                                    {
                                        // missing or at an unreadable location
                                        error = LocalResources.DrawingNotFoundError;
                                    }
                                    break;
                                default:
                                    error = LocalResources.UnexpectedError;
                                    break;
                            }

                            // The first entry for a path is kept, so an entry the command added
                            // for the host earlier keeps its value.
                            if (!xrefPaths_.ContainsKey(path))
                                xrefPaths_.Add(path, error);
                        }
                    }
                    catch (Exception eX)
                    {
                        // An erased record skips the node; the finally block still commits the
                        // read-only transaction.
                        if (eX.ErrorStatus == ErrorStatus.WasErased)
                        {
                            continue;
                        }
                        else
                        {
                            throw;
                        }
                    }
                    finally
                    {
                        trans1.Commit();
                    }
                }
            }
            // Returns the size of the whole dictionary, so entries added before this call are
            // counted too.
            return xrefPaths_.Count;
        }
        #endregion

    }
}
