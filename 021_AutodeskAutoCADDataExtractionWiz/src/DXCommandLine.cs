/*
 * Runs a data extraction entirely from command-line prompts, starting from an existing settings
 * file. The user types a path, or "~" to browse. The file is loaded into a single
 * ExtractionManager, and the run stops if any listed drawing is missing. When the loaded file has
 * the template extension, the user is asked for a new settings file name, with an overwrite check,
 * and a stream is opened on it. The manager's tables are then populated, the settings are written
 * to that stream, and Finish(true) runs. The finally block closes any stream still open on every
 * exit.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.ApplicationServices;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.Internal.Windows;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    public class DXCommandLine
    {
        /// <summary>
        /// Character Type Flags
        /// </summary>
        /// <remarks>
        /// These are the Character Type Flags returned by PathGetCharType()
        /// </remarks>
        public enum CharTypeFlags : uint
        {
            /// <summary>
            /// Flag values can be combined, so a character may report several types at once. Tests
            /// below mask individual bits.
            /// </summary>
            Invalid           = 0 /* Invalid character */ ,
            LongFileName      = 1 /* Long file name character */ ,
            ShortFileName     = 2 /* Short file name (8.3) character */ ,
            Wildcard          = 4 /* Wildcard character (? or *) */ ,
            Separator         = 8 /* Path Separator( / or \ or :) */
        }

        /// <summary>
        /// Returns the CharTypeFlags classification of one character. It is used to reject
        /// wildcards in output names.
        /// </summary>
        [DllImport("shlwapi.dll", EntryPoint = "PathGetCharType")]
        static extern CharTypeFlags PathGetCharType(char ch);

        #region Constructors

        /// <summary>
        /// Keyword lists are space-separated, as AutoCAD keyword prompts expect.
        /// </summary>
        internal const string KeywordsSource = "Objects Currentdwg Selectdwg Template";
        internal const string DxKeywordsSource = "Objects Selectdwg Template";
        internal const string KeywordsYesNo = "Yes No";
        internal const string KeywordsOutput = "Csv Txt Xls Mdb";
        /// <summary>
        /// One manager per instance holds the loaded settings, the wizard data and the open output
        /// stream shared by all methods.
        /// </summary>
        internal ExtractionManager dxMan;
        internal const string NoKW = "No";
        internal const string YesKW = "Yes";
        /// <summary>
        /// Constructor
        /// </summary>
        public DXCommandLine()
        {
            dxMan = new ExtractionManager();
            // Table insertion is switched off as soon as the object is built, before any prompt
            // runs.
            dxMan.WizardData.OutputPanelData.IsInsertTable = false;
        }

        #endregion

        #region methods

        /// <summary>
        /// Main interactive function
        /// </summary>
        /// <remarks>
        /// This displays the UI and runs all the commandline prompts
        /// </remarks>
        public void DoDxUiAndExtract()
        {
            Editor editor = AcApp.DocumentManager.MdiActiveDocument.Editor;

            // Flags the run as template-based before any file is loaded.
            dxMan.WizardData.IsUsingTemplate = true;
                    
            //
            //  Step 1 - 1
            //
            bool loaded = false;
            // Re-prompts until settings load. A cancelled prompt or a cancelled browse dialog ends
            // the command instead.
            while (!loaded)
            {
                // NOTE:  We don't have to worry about .dxe only if using commandline
                // we should offer to save and others can save to whereever the user wants.
                PromptStringOptions pStringOpts = new PromptStringOptions(LocalResources.GetString("IDS_GETDXE_PROMPT"));
                // Without AllowSpaces, a space would end the input, cutting off paths that contain
                // spaces.
                pStringOpts.AllowSpaces = true;
                PromptResult pStringRes = editor.GetString(pStringOpts);

                if (pStringRes.Status != PromptStatus.OK)
                    return;

                // Empty input just repeats the prompt.
                if (pStringRes.StringResult.Length == 0)
                    continue;

                // A single "~" opens the file dialog. If the dialog returns false, the whole
                // command ends.
                if (pStringRes.StringResult.Length == 1 && pStringRes.StringResult == "~")
                {
                    if (BrowseLoadTemplate(dxMan))
                    {
                        loaded = true;
                    }
                    else
                    {
                        return;
                    }
                }
                else if (checkFile(pStringRes.StringResult))
                {
                    // checkFile has already confirmed the file exists, so a null result here means
                    // the contents could not be used.
                    IDxExtractionSettings settings = dxMan.LoadDxFile(pStringRes.StringResult);

                    if (settings != null)
                    {
                        // Wizard data is loaded from the settings, then the manager's own settings
                        // are overwritten with a copy of them.
                        dxMan.WizardData.Load(settings);

                        // make sure we have the original description
                        (dxMan.ExtractionSettings as DxExtractionSettings).CopyFrom(settings);

                        loaded = true;
                    }
                    else
                    {
                        // A bad file prints a message and the loop asks again.
                        editor.WriteMessage(LocalResources.GetString("TemplateBad"));
                    }
                }
                else
                {
                    // checkFile has already printed its own message before this re-prompt.
                    continue;
                }
            }

            // Any drawing from the settings that cannot be found aborts the run.
            if (dxMan.ValidateDxDrawingList().Count > 0)
            {
                editor.WriteMessage(LocalResources.GetString("Template.FilesNotFound.CommandLine"));
                return;
            }

            //Bail if the extraction file name is not valid
            if (!DxUtil.IsStringValid(dxMan.ExtractionSettings.Filename))
                return;

            //
            //  Step 2 - 3
            //


            bool saveDxe = false;
            // The extension check ignores case. A match with Template.Extension() means the
            // results must go to a new settings file, so saveDxe is set.
            FileInfo fi = new FileInfo(dxMan.ExtractionSettings.Filename);
            if (string.Compare(fi.Extension, Template.Extension(), StringComparison.OrdinalIgnoreCase) == 0)
            {
                saveDxe = true;
                // The suggested name is the same path with the settings-file extension swapped in.
                string defaultName = Path.ChangeExtension(fi.FullName, DxExtractionSettings.Extension());
                PromptStringOptions pStringOpts2 = new PromptStringOptions(LocalResources.GetString("CommandLine.SavePrompt.Format"));
                pStringOpts2.AllowSpaces = true;
                pStringOpts2.DefaultValue = defaultName;
                PromptResult pStringRes2;
                string strFileName;
                // Loops until a usable name is chosen. A cancelled prompt, a cancelled browse or a
                // non-keyword answer ends the command.
                while (true)
                {
                    pStringRes2 = editor.GetString(pStringOpts2);

                    if (pStringRes2.Status != PromptStatus.OK)
                        return;

                    strFileName = pStringRes2.StringResult;

                    // Pressing Enter on an empty line accepts the suggested default name.
                    if (strFileName.Length == 0)
                        strFileName = defaultName;

                    // "~" opens the save dialog. A null return means it was cancelled, and the
                    // command ends.
                    if (strFileName == "~")
                    {
                        if ((strFileName = BrowseSaveTemplate()) != null)
                            break;
                        else
                            return;
                    }
                    else if (ValidateOutputFilename(strFileName))
                    {
                        // A name that does not exist yet is accepted at once. An existing one
                        // needs confirmation.
                        FileInfo fileInfo = new FileInfo(strFileName);
                        if (!fileInfo.Exists)
                        {
                            break;
                        }
                        else // File exists!
                        {
                            // Yes is the default answer. Yes keeps the name, No goes back to the
                            // file-name prompt, and anything else ends the command.
                            PromptKeywordOptions pKeyOpt = new PromptKeywordOptions(LocalResources.GetString("CommandLine.OverwritePrompt") +
                                LocalResources.GetString("IDS_YESNO_KEYWORDS_PROMPT"), KeywordsYesNo);
                            pKeyOpt.Keywords.Default = DXCommandLine.YesKW;
                            pStringRes2 = editor.GetKeywords(pKeyOpt);
                            if (pStringRes2.Status != PromptStatus.OK)
                            {
                                return;
                            }
                            string kwd = pStringRes2.StringResult;
                            if (kwd == DXCommandLine.YesKW)
                            {
                                break;
                            }
                            else if (kwd == DXCommandLine.NoKW)
                            {
                                continue;
                            }
                            else
                            {
                                return;
                            }
                        }
                    }
                }
                // Failing to open the chosen file prints a save-failure message and closes any
                // stream that was created.
                try
                {
                    dxMan.OpenStream(strFileName);
                }
                catch (System.Exception)
                {
                    editor.WriteMessage(LocalResources.GetString("CommandLine.SaveFailure"));
                    if (dxMan.Stream != null)
                        dxMan.CloseStream();
                    return;
                }
            }
            try
            {
                //
                // Set up data to make the DX happen
                //
                dxMan.PopulateTypeTable(true);
                dxMan.PopulatePropertyTable(true);
                dxMan.PopulateReportTable(true);

                // Settings are written only when a new file was requested and its stream is open.
                if (saveDxe && dxMan.Stream != null)
                {
                    try
                    {
                        DxExtractionSettings settings = dxMan.ExtractionSettings as DxExtractionSettings;
                        // Current wizard data is copied into the settings object before it is
                        // serialised to the stream.
                        dxMan.WizardData.Save(settings);
                        settings.Save(dxMan.Stream);
                        dxMan.CloseStream();
                    }
                    catch (System.Exception)
                    {
                        editor.WriteMessage(LocalResources.GetString("CommandLine.SaveFailure"));
                        return;
                    }
                }

                // Extraction runs after the save, so a failed save (which returns early) skips
                // extraction.
                dxMan.Finish(true);
                return;
            }
            catch (System.Exception)
            {
               return;
            }
            finally
            {
                // Runs after every return in the try, including the catch paths, and closes the
                // stream if it is still non-null.
                if (dxMan.Stream != null)
                    dxMan.CloseStream();
            }
        }

        /// <summary>
        /// Browse for .dxe file to save to 
        /// </summary>
        /// <returns>
        /// Target .dxe file name
        /// </returns>
        private string BrowseSaveTemplate()
        {
            // Any exception is treated like a cancel and returns null.
            try
            {
                SaveFileDialog.SaveFileDialogFlags flags =
                        SaveFileDialog.SaveFileDialogFlags.DoNotWarnIfFileExist
                        | SaveFileDialog.SaveFileDialogFlags.NoUrls
                        | SaveFileDialog.SaveFileDialogFlags.NoFtpSites;

                // Starts in My Documents and ensures a trailing backslash.
                String initialDir = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
                if (!initialDir.EndsWith("\\", StringComparison.Ordinal))
                    initialDir = initialDir + "\\";
                // The default extension is dxex. DoNotWarnIfFileExist stops the dialog from asking
                // about existing files.
                SaveFileDialog saveFileDlg = new SaveFileDialog(LocalResources.GetString("SaveDataExtractionDialog"),
                                            initialDir, "dxex",
                                            "AcDxSaveDxDialog",
                                            flags);
                // Only Cancel returns null. Any other result returns the chosen file name.
                if (saveFileDlg.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
                    return null;
                else
                    return saveFileDlg.Filename;
            }
            catch (System.IO.IOException)
            {
                return null;
            }
            catch (System.Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Checks if the file exists
        /// </summary>
        /// <param name="strFileName">file name</param>
        /// <returns>true if the file exists, otherwise returns false</returns>
        internal static bool checkFile(string strFileName)
        {
            // Prints the invalid-name message itself, so callers only re-prompt.
            Editor editor = AcApp.DocumentManager.MdiActiveDocument.Editor;
            if (!File.Exists(strFileName))
            {
                editor.WriteMessage(LocalResources.GetString("InvalidName"));
                return false;
            }
            return true;
        }

        /// <summary>
        /// Loads a template from browse window
        /// </summary>
        /// <returns>true if sucessfully loaded, otherwise returns false</returns>
        internal static bool BrowseLoadTemplate(ExtractionManager em)
        {
            // URLs and FTP sites are excluded from the dialog.
            OpenFileDialog.OpenFileDialogFlags flags =
                OpenFileDialog.OpenFileDialogFlags.NoUrls
                | OpenFileDialog.OpenFileDialogFlags.NoFtpSites;

            // The filter accepts dxex, dxe and blk files.
            OpenFileDialog openFileDlg = new OpenFileDialog(LocalResources.GetString("OpenDialog"),
															"",
                                                            "dxex;dxe;blk",
                                                            "AcDxBeginPanel",
                                                            flags);

            bool goAgain = true;
            // The dialog reopens after an unreadable file. It stops on a successful load (true) or
            // on any result other than OK (false).
            while (goAgain)
            {
                System.Windows.Forms.DialogResult result = openFileDlg.ShowDialog();
                if (result == System.Windows.Forms.DialogResult.OK)
                {
                    IDxExtractionSettings settings = em.LoadDxFile(openFileDlg.Filename);
                    if (settings != null)
                    {
                        em.WizardData.Load(settings);

                        // make sure we have the original description
                        (em.ExtractionSettings as DxExtractionSettings).CopyFrom(settings);

                        goAgain = false;
                        return true;
                    }
                    else
                    {
                        // The message box title is formatted with the host product's name.
                        System.Windows.Forms.MessageBox.Show(LocalResources.GetString("TemplateBad"),
                            string.Format(LocalResources.GetString("MsgTitle"),Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.Product.ToString()),
                            System.Windows.Forms.MessageBoxButtons.OK);
                    }
                }
                else
                {
                    goAgain = false;
                }
            }
            return false;
        }

        /// <summary>
        /// Validate wild card and file name
        /// </summary>
        /// <param name="sUserInput"></param>
        /// <returns></returns>
        private bool ValidateOutputFilename(string sUserInput)
        {
            Editor editor = AcApp.DocumentManager.MdiActiveDocument.Editor;
            CharTypeFlags flags = CharTypeFlags.Invalid;
            try
            {
                string ext = Path.GetExtension(sUserInput);
                string newName = sUserInput;

                // Every character is classified. Any wildcard bit rejects the name, so "out*.dxex"
                // fails at '*'.
                foreach (char ch in newName.ToCharArray())
                {
                    // if file name contains wild cards
                    flags = PathGetCharType(ch);
                    if ((flags & CharTypeFlags.Wildcard) != CharTypeFlags.Invalid)
                        return false;
                }

                FileInfo fi = new FileInfo(newName);
                // A path ending in a separator, such as "C:\\dir\\", has an empty Name and is
                // rejected.
                if (fi.Name.Length == 0)
                    return false;

                if (ext.Length == 0)
                    newName = sUserInput + Autodesk.AutoCAD.DataExtraction.DxExtractionSettings.Extension();
            }
            catch (System.IO.PathTooLongException)
            {
                return false;
            }
            catch (System.ArgumentException)
            {
                return false;
            }
            catch (System.UnauthorizedAccessException)
            {
                return false;
            }
            catch (System.IO.IOException)
            {
                return false;
            }
            return true;
        }
        

        /// <summary>
        /// Copies the wizard data into the settings, opens a stream on the given file and writes
        /// the settings into it. The stream is left open for the caller to close.
        /// </summary>
        private void SaveDxeFile(string filename)
        {
            DxExtractionSettings settings = dxMan.ExtractionSettings as DxExtractionSettings;
            dxMan.WizardData.Save(settings);
            dxMan.OpenStream(filename);
            settings.Save(dxMan.Stream);
        }
        #endregion
    }
}
