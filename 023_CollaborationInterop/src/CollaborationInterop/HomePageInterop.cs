/*
 * Implements the home page's drawing operations: opening or activating drawings, picking files,
 * creating a drawing from a template, and passing document activation to a script callback.
 * OpenDrawing first activates an already open document with the same path. Otherwise it may
 * request a sync for files in connector drives, then opens the file through the recent-documents
 * actions when the path has a recent entry, or else through the sheet-set or document-manager API.
 * All public members are virtual, so a subclass can replace any step. BindEvents and UnbindEvents
 * each add or remove one DocumentActivated handler and should be called in pairs.
 */
using System;
using System.Collections.Generic;
using AppHomeInterop.Resources;
using CollaborationUtils;
using DesktopConnectorInterop;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Windows;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using DocumentCollection = Autodesk.AutoCAD.ApplicationServices.DocumentCollection;
using static Autodesk.AutoCAD.Internal.RecentDocumentAction;

namespace CollaborationInterop
{
    public class HomePageInterop
    {
        public virtual void BindEvents()
        {
            Application.DocumentManager.DocumentActivated += DocumentManager_DocumentActivated;
        }

        public virtual void UnbindEvents()
        {
            Application.DocumentManager.DocumentActivated -= DocumentManager_DocumentActivated;
        }

        /// <summary>
        /// Runs the script callback only when the activation event carries no document, passing an
        /// empty JSON object. An empty callback name means no callback is registered, and nothing
        /// is sent.
        /// </summary>
        private static void DocumentManager_DocumentActivated(object sender, DocumentCollectionEventArgs e)
        {
            if (e.Document is null && Proxy.Instance is not null)
            {
                string callbackName = Proxy.Instance.GetJSCallbackFuncName(JSCallbackIndex.DocumentActivated);
                if (!string.IsNullOrEmpty(callbackName))
                {
                    PInvoke.AsyncCallback(callbackName, "{}");
                }
            }
        }

        public virtual ReturnCode OpenDrawing(string fileName, bool forReadOnly)
        {
            ReturnCode retCode;

            try
            {
                DocumentCollection docs = Application.DocumentManager;
                
                Document? doc = FindDocument(fileName);
                if (doc is not null)
                {
                    docs.MdiActiveDocument = doc;
                    retCode = ReturnCode.Success;
                }
                else
                {
                    // Sheet-set auto-load counts as on only when the SSMOPENMODE system variable
                    // equals 1; any other value skips the whole sync step below.
                    bool sheetSetAutoLoad = ((short)Application.GetSystemVariable("SSMOPENMODE") == 1) ? true : false;
                    bool isSheetSet = AcSmUtils.IsSheetSet(fileName);
                    if (sheetSetAutoLoad && (DesktopConnectorDrive.IsFileInDrives(fileName)))
                    {
                        // An invalid login aborts the open by throwing. The outer catch shows the
                        // not-available alert and rethrows, so the caller receives
                        // LoginInvalidException.
                        if(WSUtils.IsLoginValid() is false)
                            throw new LoginInvalidException();

                        // A sync is always requested for sheet sets, and for other files only when
                        // document support is disabled. Any error from the sync request is ignored
                        // and the open continues.
                        if (isSheetSet || DcCloudCollaboration.isDCDocSupportEnabled is false)
                        {
                            try
                            {
                                new DocsDrive().SyncOnNextOpen(fileName);
                            }
                            catch
                            {
                            }
                        }
                    }

                    // A path with a recent-documents entry is opened through the matching recent
                    // action, read-only or not, and that action's boolean result maps to Success
                    // or FailedOpenFileError. Other paths report Success once the open call
                    // returns without throwing.
                    if (RecentDocument.FromPath(fileName) is not null)
                        retCode = (forReadOnly ? Collection.OpenReadOnly : Collection.Open).Execute(fileName) ? ReturnCode.Success : ReturnCode.FailedOpenFileError;
                    else
                    {
                        if (isSheetSet)
                        {
                            AcSmUtils.OpenSheetSet(fileName);
                        }
                        else
                        {
                            docs.Open(fileName, forReadOnly);
                        }

                        retCode = ReturnCode.Success;
                    }
                }
            }
            catch (System.Exception)
            {
                // Every failure, including the login check above, shows this alert with the file
                // name and is then rethrown, so callers must still handle the exception.
                Application.ShowAlertDialog(String.Format(strings.HOMEPAGE_FILE_NOT_AVAILABLE, fileName));
                throw;
            }

            return retCode;
        }

        /// <summary>
        /// Returns the first open document whose name matches by PathUtils.ArePathsEqual, or null
        /// when none matches.
        /// </summary>
        public virtual Document? FindDocument(string filename)
        {
            Document? doc = null;
            DocumentCollection docs = Application.DocumentManager;

            foreach (Document d in docs)
            {
                if (PathUtils.ArePathsEqual(d.Name, filename))
                {
                    doc = d;
                    break;
                }
            }

            return doc;
        }

        /// <summary>
        /// Lets the user choose several files and returns every chosen name, or null when the
        /// dialog closes without OK.
        /// </summary>
        public virtual List<string>? SelectFilesOrFolder(string title)
        {
            OpenFileDialog.OpenFileDialogFlags flags = OpenFileDialog.OpenFileDialogFlags.AllowMultiple;
            var ofd = new OpenFileDialog(title, null!, "*", "", flags);
            if (ofd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                return new List<string>(ofd.GetFilenames());

            return null!;
        }

        public class LoginInvalidException : Exception
        {
            public LoginInvalidException() { }
        }

        /// <summary>
        /// Applies the same sync rule as OpenDrawing, with forceSync in place of the sheet-set
        /// test, but an invalid login returns quietly instead of throwing. Files outside connector
        /// drives are left alone.
        /// </summary>
        public virtual void syncIfFileInDocDrives(string fileName, bool forceSync)
        {
            if (DesktopConnectorDrive.IsFileInDrives(fileName))
            {
                if (!WSUtils.IsLoginValid())
                    return;

                if (forceSync || DcCloudCollaboration.isDCDocSupportEnabled is false)
                {
                    try
                    {
                        new DocsDrive().SyncOnNextOpen(fileName);
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Lets the user pick a drawing template and creates a new drawing from it; the template is
        /// kept as the last one used (General\NewTabPageLastTemplate), which MRUTemplates.TryUpdate
        /// moves to the front of the recent templates. False when no template is picked.
        /// </summary>
        public virtual bool CreateDrawingFromTemplate()
        {
            // The dialog offers dwt files and rejects URLs, so the chosen template is a file path.
            var ofd = new OpenFileDialog(strings.HOMEPAGE_TITLE_NEW_TEMPLATE, null!, "dwt", "SelectTemplate", OpenFileDialog.OpenFileDialogFlags.NoUrls);
            if (ofd.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                return false;

            string template = ofd.Filename;
            Application.DocumentManager.Add(template);
            // The General section is created when missing, so the write below always has a target.
            // Because the drawing is added first, an exception from Add leaves the stored template
            // setting unchanged.
            IConfigurationSection profile = Application.UserConfigurationManager.OpenCurrentProfile();
            (profile.ContainsSubsection("General") ? profile.OpenSubsection("General") : profile.CreateSubsection("General"))
                .WriteProperty("NewTabPageLastTemplate", template);
            return true;
        }
    }
}
