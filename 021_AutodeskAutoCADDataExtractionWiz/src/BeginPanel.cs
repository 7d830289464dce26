/*
 * Runs the wizard's first page, where the user either starts a new extraction file (optionally
 * seeded from a template) or edits an existing one, picking files through AutoCAD open and save
 * dialogs. The radio buttons and the checkbox all lead to EnableDisableControls, which enables the
 * matching browse controls and gates the wizard's Next button on whether the active file box has
 * text. On Next, TryNext compares the controls with the stored BeginPanelData. Only when they
 * differ, or no output file name is held yet, does it choose the settings, open a stream on the
 * file, load the wizard data and mark the later panels dirty. It then checks each drawing file and
 * folder in the settings against the settings file's directory and, after a task dialog, removes
 * those that do not resolve.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.DataExtraction;
using System.Diagnostics.CodeAnalysis;
using System.Resources;
using System.IO;
using System.Collections.Generic;
using Autodesk.Windows;
using Autodesk.Windows.Forms;
using OpenFileDialog = Autodesk.AutoCAD.Windows.OpenFileDialog;
using SaveFileDialog = Autodesk.AutoCAD.Windows.SaveFileDialog;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// Summary description for Panel1Begin.
    /// </summary>
    public class BeginPanel : WizardPanelWithNavigation
    {
        private Label label5;
        private Label label6;
        private RadioButton editButton;
        private RadioButton createButton;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components;
        private Button createBrowseButton;
        private Button editBrowseButton;
        private TextBox tempFilenameTextBox;
        private TextBox editFilenameTextBox;
        private CheckBox templateCheckBox;
        /// <summary>
        /// Settings loaded through the create-mode browse button; no stream is opened on this file,
        /// and TryNext uses it only when the template checkbox is ticked.
        /// </summary>
        private DxExtractionSettings m_createTemplateSetting;
        /// <summary>
        /// Settings loaded through the edit-mode browse button; its file becomes the output file
        /// when TryNext runs in edit mode.
        /// </summary>
        private DxExtractionSettings m_editTemplateSetting;
        /// <summary>
        /// Path of the extraction file being written; an empty value forces TryNext to run its
        /// setup block and, in create mode, to ask for a new file name.
        /// </summary>
        private string m_strDxFileName = "";
        /// <summary>
        /// The last committed choices of this page, held in the shared wizard data; IsDirty
        /// compares the controls against it and DoDataExchange writes it.
        /// </summary>
        private BeginPanelData _beginData;
        /// <summary>
        /// Static, so the last save folder is shared by every instance of the panel; once set by
        /// LaunchSaveDxFileDialog it ends with a backslash.
        /// </summary>
        private static string m_initDirectory = "";
        private System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(BeginPanel));

        /// <summary>
        /// InitializeComponent must run before InitializeControl, which reads and sets the controls
        /// it creates.
        /// </summary>
        public BeginPanel(WizardManager wManager, string name, string previous, string next, bool finish)
            : base(wManager, name, previous, next, finish)
        {
            //
            // Required for Windows Form Designer support
            //
            this.InitializeComponent();

            InitializeControl();
        }

        private void InitializeControl()
        {
            // Relies on the base constructor having stored wizardManager, since the panel data is
            // fetched through it.
            _beginData = wizardManager.DataExtractionManager.WizardData.BeginPanelData;

            // Resets the page to create mode with no template and empty file boxes, then applies
            // the matching enable state and Next button state.
            this.createButton.Checked = true;
            this.editButton.Checked = false;
            this.templateCheckBox.Checked = false;
            this.tempFilenameTextBox.Text = "";
            this.editFilenameTextBox.Text = "";
            EnableDisableControls();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only the designer container is disposed here; the controls it tracks are released
            // with it.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }


        #region Component Designer generated code

        /// <summary>
        /// After the base scaling, the same factor is passed to ContainerExtensions.OnScaleControl
        /// for this panel.
        /// </summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            ContainerExtensions.OnScaleControl(this, factor);
        }

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(BeginPanel));
            this.editButton = new System.Windows.Forms.RadioButton();
            this.createButton = new System.Windows.Forms.RadioButton();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.createBrowseButton = new System.Windows.Forms.Button();
            this.tempFilenameTextBox = new System.Windows.Forms.TextBox();
            this.templateCheckBox = new System.Windows.Forms.CheckBox();
            this.editBrowseButton = new System.Windows.Forms.Button();
            this.editFilenameTextBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            //
            // editButton
            //
            resources.ApplyResources(this.editButton, "editButton");
            this.editButton.Name = "editButton";
            //
            // createButton
            //
            resources.ApplyResources(this.createButton, "createButton");
            this.createButton.Checked = true;
            this.createButton.Name = "createButton";
            this.createButton.TabStop = true;
            this.createButton.CheckedChanged += new System.EventHandler(this.createButton_CheckedChanged);
            //
            // label5
            //
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            //
            // label6
            //
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            //
            // createBrowseButton
            //
            resources.ApplyResources(this.createBrowseButton, "createBrowseButton");
            this.createBrowseButton.Name = "createBrowseButton";
            this.createBrowseButton.Click += new System.EventHandler(this.createBrowseButton_Click);
            //
            // tempFilenameTextBox
            //
            resources.ApplyResources(this.tempFilenameTextBox, "tempFilenameTextBox");
            this.tempFilenameTextBox.Name = "tempFilenameTextBox";
            this.tempFilenameTextBox.ReadOnly = true;
            this.tempFilenameTextBox.TabStop = false;
            //
            // templateCheckBox
            //
            resources.ApplyResources(this.templateCheckBox, "templateCheckBox");
            this.templateCheckBox.Name = "templateCheckBox";
            this.templateCheckBox.UseVisualStyleBackColor = true;
            this.templateCheckBox.CheckedChanged += new System.EventHandler(this.templateCheckBox_CheckedChanged);
            //
            // editBrowseButton
            //
            resources.ApplyResources(this.editBrowseButton, "editBrowseButton");
            this.editBrowseButton.Name = "editBrowseButton";
            this.editBrowseButton.Click += new System.EventHandler(this.editBrowseButton_Click);
            //
            // editFilenameTextBox
            //
            resources.ApplyResources(this.editFilenameTextBox, "editFilenameTextBox");
            this.editFilenameTextBox.Name = "editFilenameTextBox";
            this.editFilenameTextBox.ReadOnly = true;
            this.editFilenameTextBox.TabStop = false;
            //
            // BeginPanel
            //
            this.Controls.Add(this.editFilenameTextBox);
            this.Controls.Add(this.editBrowseButton);
            this.Controls.Add(this.templateCheckBox);
            this.Controls.Add(this.createBrowseButton);
            this.Controls.Add(this.tempFilenameTextBox);
            this.Controls.Add(this.editButton);
            this.Controls.Add(this.createButton);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label6);
            this.Name = "Panel1Begin";
            resources.ApplyResources(this, "$this");
            this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Font);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        /// <summary>
        /// True in edit mode whatever the checkbox shows, and in create mode only when the template
        /// box is ticked.
        /// </summary>
        public bool IsUsingTemplate
        {
            get { return (this.templateCheckBox.Checked || this.editButton.Checked); }
        }


        /// <summary>
        /// Only createButton has a handler; both radio buttons sit in the same container, so
        /// checking editButton unchecks createButton and raises this event too.
        /// </summary>
        private void createButton_CheckedChanged(Object sender, System.EventArgs e)
        {
            EnableDisableControls();
        }

        private void templateCheckBox_CheckedChanged(Object sender, System.EventArgs e)
        {
            EnableDisableControls();
        }

        /// <summary>
        /// Accepts only dxex files and opens a stream on the chosen file at once, so a file that is
        /// in use or not writable is reported while browsing. Any failure closes the stream and
        /// leaves the previous selection in place.
        /// </summary>
        private void editBrowseButton_Click(Object sender, System.EventArgs e)
        {
            try
            {
                DxExtractionSettings setting = LoadTemplate(LocalResources.GetString("SelectDxFile"), this.editFilenameTextBox.Text, "dxex");

                if (null != setting)
                {
                    // The stream is opened before the text box and field are updated, so if it
                    // throws, the previously shown file stays selected.
                    wizardManager.DataExtractionManager.OpenStream(setting.Filename);
                    this.editFilenameTextBox.Text = setting.Filename;
                    m_editTemplateSetting = setting;
                }
                EnableDisableControls();
            }
            catch (System.IO.IOException ex)
            {
                wizardManager.DataExtractionManager.CloseStream();
                MessageBox.Show(string.Format(LocalResources.GetString("DxFileInUse"), ex.Message), LocalResources.GetString("DxFileInUseTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch (System.UnauthorizedAccessException ex)
            {
                wizardManager.DataExtractionManager.CloseStream();
                MessageBox.Show(ex.Message, LocalResources.GetString("ExtractAlert"), MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch (System.Exception)
            {
                //one more exception - the operation failed.
                wizardManager.DataExtractionManager.CloseStream();
            }
        }

        /// <summary>
        /// Accepts three file types and opens no stream, because the template is only read to seed
        /// the new extraction.
        /// </summary>
        private void createBrowseButton_Click(Object sender, System.EventArgs e)
        {
            DxExtractionSettings setting = LoadTemplate(LocalResources.GetString("OpenTemplate"), this.tempFilenameTextBox.Text, "dxex;dxe;blk");
            //don't need to open access for this template.
            if (null != setting)
            {
                this.tempFilenameTextBox.Text = setting.Filename;
                m_createTemplateSetting = setting;
            }
            EnableDisableControls();
        }

        /// <summary>
        /// Example: with create checked and the template box clear, the checkbox is enabled, both
        /// browse buttons and file boxes are disabled, and Next is enabled. Ticking the template
        /// box while its text is empty disables Next.
        /// </summary>
        private void EnableDisableControls()
        {
            this.templateCheckBox.Enabled = this.createButton.Checked;
            // Chained assignment: the browse button and its text box share one enabled state.
            this.createBrowseButton.Enabled = this.tempFilenameTextBox.Enabled = this.templateCheckBox.Enabled && this.templateCheckBox.Checked;
            this.editBrowseButton.Enabled = this.editFilenameTextBox.Enabled = this.editButton.Checked;
            EnableDisableNextButton();
        }

        /// <summary>
        /// At most one file box can be enabled, because each depends on a different radio button.
        /// The Next button belongs to WizardBase, and whichever file box is enabled must hold text
        /// for it to be enabled.
        /// </summary>
        private void EnableDisableNextButton()
        {
            if (this.tempFilenameTextBox.Enabled)
            {
                if (this.tempFilenameTextBox.Text == null || this.tempFilenameTextBox.Text == "")
                    wizardManager.WizardBase.NavigateNext.Enabled = false;
                else
                    wizardManager.WizardBase.NavigateNext.Enabled = true;
            }
            else if (this.editFilenameTextBox.Enabled)
            {
                if (this.editFilenameTextBox.Text == null || this.editFilenameTextBox.Text == "")
                    wizardManager.WizardBase.NavigateNext.Enabled = false;
                else
                    wizardManager.WizardBase.NavigateNext.Enabled = true;
            }
            else
                wizardManager.WizardBase.NavigateNext.Enabled = true;
        }

        /// <summary>
        /// Reapplies the control and Next button state when the wizard calls InitPanel.
        /// </summary>
        public override void InitPanel()
        {
            EnableDisableControls();
        }

        /// <summary>
        /// Returning false keeps the wizard on this page; every failure path, including any
        /// exception, returns false.
        /// </summary>
        public override bool TryNext()
        {
            try
            {
                // These flags are reset whenever the setup block runs. The create-without-template branch is the
                // only one that sets the select-all flags back to true and clears IsUsingTemplate.
                wizardManager.Dirty = true;

                // Example: after going forward once, coming back and switching from create to edit
                // makes IsDirty true, so the settings are rebuilt. With nothing changed and a file
                // name held, only the drawing check below runs again.
                if (IsDirty() || "" == this.m_strDxFileName || null == this.m_strDxFileName)
                {
                    // Defaults assume a template-based extraction that writes a new file; only
                    // create without a template overrides them.
                    wizardManager.DataExtractionManager.WizardData.IsUsingTemplate = true;
                    wizardManager.DataExtractionManager.WizardData.IsCreateDxeFile = true;
                    wizardManager.DataExtractionManager.WizardData.ObjectPanelData.SelectAllType = false;
                    wizardManager.DataExtractionManager.WizardData.PropertyPanelData.SelectAllProperty = false;
                    if (createButton.Checked)
                    {
                        if (templateCheckBox.Checked)
                        {
                            // The template may be a dxex, dxe or blk file loaded through
                            // LoadTemplate.
                            wizardManager.DataExtractionManager.ExtractionSettings = m_createTemplateSetting;
                        }
                        else
                        {
                            //no template file is set, start the normal path.
                            wizardManager.DataExtractionManager.ExtractionSettings = new DxExtractionSettings();
                            wizardManager.DataExtractionManager.WizardData.IsUsingTemplate = false;
                            wizardManager.DataExtractionManager.WizardData.ObjectPanelData.SelectAllType = true;
                            wizardManager.DataExtractionManager.WizardData.PropertyPanelData.SelectAllProperty = true;
                        }
                        // If the last commit was edit mode, the held name is that edited file;
                        // clearing it makes create mode ask for a fresh file name.
                        if (!this._beginData.IsCreate)
                            this.m_strDxFileName = "";
                        // A name already chosen in create mode, for example when only the template
                        // checkbox changed, is reused without a new dialog or a new stream.
                        if ("" == this.m_strDxFileName || null == this.m_strDxFileName)
                        {
                            if (!this.LaunchSaveDxFileDialog())
                                return false;
                            (wizardManager.DataExtractionManager.ExtractionSettings as DxExtractionSettings).AdjustFileReferencesPerNewDxeFileName(m_strDxFileName);
                            try
                            {
                                wizardManager.DataExtractionManager.OpenStream(this.m_strDxFileName);
                            }
                            catch (System.IO.IOException ex)
                            {
                                // Clearing the name makes the next Next click run the setup block
                                // again and show the save dialog anew.
                                m_strDxFileName = "";
                                wizardManager.DataExtractionManager.CloseStream();
                                MessageBox.Show(string.Format(LocalResources.GetString("DxFileInUse"), ex.Message), LocalResources.GetString("DxFileInUseTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                                return false;
                            }
                            catch (System.UnauthorizedAccessException ex)
                            {
                                m_strDxFileName = "";
                                wizardManager.DataExtractionManager.CloseStream();
                                MessageBox.Show(ex.Message, LocalResources.GetString("ExtractAlert"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                                return false;
                            }
                            catch (System.Exception)
                            {
                                m_strDxFileName = "";
                                wizardManager.DataExtractionManager.CloseStream();
                                return false;
                            }
                        }
                    }
                    else
                    {
                        // Edit mode keeps IsUsingTemplate true from the defaults above and turns
                        // off IsCreateDxeFile.
                        wizardManager.DataExtractionManager.ExtractionSettings = m_editTemplateSetting;
                        wizardManager.DataExtractionManager.WizardData.IsCreateDxeFile = false;
                        try
                        {
                            // Opens the stream again on the file chosen while browsing. If no edit
                            // file was loaded, reading Filename throws and the general catch
                            // returns false.
                            wizardManager.DataExtractionManager.OpenStream(this.m_editTemplateSetting.Filename);
                        }
                        catch (System.IO.IOException ex)
                        {
                            wizardManager.DataExtractionManager.CloseStream();
                            MessageBox.Show(string.Format(LocalResources.GetString("DxFileInUse"), ex.Message), LocalResources.GetString("DxFileInUseTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return false;
                        }
                        catch (System.UnauthorizedAccessException ex)
                        {
                            wizardManager.DataExtractionManager.CloseStream();
                            MessageBox.Show(ex.Message, LocalResources.GetString("ExtractAlert"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return false;
                        }
                        catch (System.Exception)
                        {
                            wizardManager.DataExtractionManager.CloseStream();
                            return false;
                        }

                        // The file name is taken only after the stream opened without error.
                        this.m_strDxFileName = m_editTemplateSetting.Filename;
                    }
                    // The order matters: the wizard data is loaded from the chosen settings, the
                    // file name is recorded, the controls are stored in _beginData so later
                    // IsDirty calls compare against this commit, and then the other panels are
                    // marked dirty.
                    wizardManager.DataExtractionManager.WizardData.Load(wizardManager.DataExtractionManager.ExtractionSettings);
                    wizardManager.DataExtractionManager.WizardData.BeginPanelData.DxFileName = this.m_strDxFileName;
                    this.DoDataExchange(true);
                    SetDirtyInAllPanels(true);
                }

                // Drawing references are resolved against the folder of the settings file. This
                // runs on every successful Next, even when the setup block is skipped.
                string path = Path.GetDirectoryName(wizardManager.DataExtractionManager.ExtractionSettings.Filename);

                List<string> missingDrawingFile = new List<string>();
                foreach (IDxFileReference oneFile in wizardManager.DataExtractionManager.ExtractionSettings.DrawingDataExtractor.Settings.DrawingList.Files)
                {
                    // A zero-length resolved path is treated as a missing file.
                    if (oneFile.Resolve(path).Length == 0)
                    {
                        missingDrawingFile.Add(oneFile.ToString());
                    }
                }

                List<string> missingDrawingFolder = new List<string>();
                foreach (IDxFolder oneFolder in wizardManager.DataExtractionManager.ExtractionSettings.DrawingDataExtractor.Settings.DrawingList.Folders)
                {
                    if (oneFolder.Folder.Resolve(path).Length == 0)
                    {
                        missingDrawingFolder.Add(oneFolder.Folder.ToString());
                    }
                }

                // The combined count decides whether the user is shown the missing-items dialog at
                // all.
                long fileAndFolderNumber = missingDrawingFile.Count + missingDrawingFolder.Count;
                if (fileAndFolderNumber > 0)
                {
                    // Each entry is followed by a newline, files first and then folders. Example:
                    // missing a.dwg, b.dwg and one folder F give "a.dwg\nb.dwg\nF\n".
                    string combinedMessage = "";
                    if (missingDrawingFile.Count > 0)
                    {
                        foreach (string messageString in missingDrawingFile)
                        {
                            combinedMessage = combinedMessage + string.Format("{0}\n", messageString);
                        }
                    }
                    if (missingDrawingFolder.Count > 0)
                    {
                        foreach (string messageString in missingDrawingFolder)
                        {
                            combinedMessage = combinedMessage + string.Format("{0}\n", messageString);
                        }
                    }

                    // The key supplies the combined list to the task dialog loaded from the
                    // AutoCAD dialog source.
                    Dictionary<string, string> expandos = new Dictionary<string, string>();
                    expandos.Add("ListOfDrawingFiles", combinedMessage);
                    Autodesk.Windows.TaskDialog taskDialog = Autodesk.Windows.TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), AcadTaskDialogs.AcDxWizardDataExtractionFilesNotFound, expandos);
                    int nResult = taskDialog.Show(this.Handle);
                    // A result of 1002 leaves the settings unchanged and keeps the page; any other
                    // result goes on to remove the missing entries.
                    if (nResult == 1002)
                    {
                        // User cancel the operation.
                        return false;
                    }

                    // Remove all unavailable files and folders
                    foreach (IDxFileReference oneFile in wizardManager.DataExtractionManager.ExtractionSettings.DrawingDataExtractor.Settings.DrawingList.Files)
                    {
                        // Resolution is done again here because the lists above hold only display
                        // strings, not the references to remove.
                        if (oneFile.Resolve(path).Length == 0)
                        {
                            wizardManager.DataExtractionManager.ExtractionSettings.DrawingDataExtractor.Settings.DrawingList.RemoveFile(oneFile);
                        }
                    }
                    foreach (IDxFolder oneFolder in wizardManager.DataExtractionManager.ExtractionSettings.DrawingDataExtractor.Settings.DrawingList.Folders)
                    {
                        // Folders are checked the same way, through the folder's own Resolve, and
                        // removed from the drawing list.
                        if (oneFolder.Folder.Resolve(path).Length == 0)
                        {
                            wizardManager.DataExtractionManager.ExtractionSettings.DrawingDataExtractor.Settings.DrawingList.RemoveFolder(oneFolder);
                        }
                    }
                }

                //delete the other path controlled file.
                if (createButton.Checked)
                {
                    // Clears the box of the mode not used, after its value was stored, so
                    // switching modes later shows an empty field and Next stays disabled until a
                    // file is browsed.
                    this.editFilenameTextBox.Text = "";
                    if (!this.templateCheckBox.Checked)
                    {
                        // Without a template, the template box is cleared as well.
                        this.tempFilenameTextBox.Text = "";
                    }
                }
                else
                    this.tempFilenameTextBox.Text = "";

            }
            catch (System.Exception)
            {
                // Any exception, including one from the drawing checks or the task dialog, keeps
                // the wizard on this page.
                return false;
            }

            return true;
        }

        /// <summary>
        /// Returns loaded settings or null. A cancel returns null silently, while a file that is
        /// missing, has an unlisted extension or fails to load shows an error first. The dialog
        /// reopens until the chosen name passes ValidateDXEXFileName.
        /// </summary>
        private DxExtractionSettings LoadTemplate(string dialogTitle, string fileName, string extension)
        {
            OpenFileDialog.OpenFileDialogFlags Flags = (OpenFileDialog.OpenFileDialogFlags)640;

            String sInitDir = "";
            if (fileName != null && fileName.Length > 0)
            {
                // The previously chosen file, if any, becomes the dialog's starting path;
                // otherwise the Personal folder with a trailing backslash is used.
                sInitDir = fileName;
            }
            else
            {
                sInitDir = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                if (!sInitDir.EndsWith("\\", StringComparison.Ordinal))
                {
                    sInitDir += "\\";
                }
            }

            string sResult;
            OpenFileDialog fileOpenDialog;
            FileInfo nameExtension;
            DxExtractionSettings setting;
            for (; ; )
            {
                fileOpenDialog = new OpenFileDialog(
                                   dialogTitle, sInitDir, extension, "AcDxLoadTemplate", Flags);
                if (fileOpenDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                    return null;
                sResult = fileOpenDialog.Filename;

                // After user specify the file name via Open dialog box, make sure the file name doesn't contain unsupported characters.
                if (ValidateDXEXFileName(sResult))
                {
                    break;
                }
                else
                {
                    // The rejected name becomes the starting path, so the dialog reopens where the
                    // user was.
                    sInitDir = sResult;
                    MessageBox.Show(LocalResources.GetString("UnsupportCharactersMSG"), LocalResources.GetString("SelectUnsupportedNameDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }

            nameExtension = new FileInfo(sResult);
            // Substring(1) drops the dot before searching the semicolon-separated list. Example:
            // ".blk" gives "blk", found in "dxex;dxe;blk"; ".txt" gives -1 and is rejected. A file
            // that does not exist is rejected before the extension is read.
            if (!nameExtension.Exists ||
                extension.IndexOf(nameExtension.Extension.Substring(1), StringComparison.OrdinalIgnoreCase) < 0)
            {
                MessageBox.Show(LocalResources.GetString("DxFileBad"), LocalResources.GetString("DxFileBadTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }

            // A null result from LoadDxFile gets the same error message as a bad file.
            setting = wizardManager.DataExtractionManager.LoadDxFile(sResult);
            if (null == setting)
            {
                MessageBox.Show(LocalResources.GetString("DxFileBad"), LocalResources.GetString("DxFileBadTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
            return setting;
        }

        /// <summary>
        /// Checks only the file name without folder or extension. Example: "a=b.dxex" gives "a=b",
        /// which contains "=", so it fails; a comma in a folder name does not.
        /// </summary>
        private static bool ValidateDXEXFileName(string path)
        {
            string[] unsupportedCharArray = { "`", "=", "," };
            string tempPath = System.IO.Path.GetFileNameWithoutExtension(path);
            foreach (string unsupportedChars in unsupportedCharArray)
            {
                if (tempPath.Contains(unsupportedChars))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Public, and sets m_strDxFileName and the shared start folder as side effects. It returns
        /// false on Cancel or an IOException and rethrows any other exception.
        /// </summary>
        public bool LaunchSaveDxFileDialog()
        {
            try
            {
                //
                // Set up the flags for the Save File dialog
                //
                SaveFileDialog.SaveFileDialogFlags Flags;
                String sDialogTitle = LocalResources.GetString("SaveDataExtractionDialog");
                Flags = (SaveFileDialog.SaveFileDialogFlags)641;
                String sExtension = "dxex";

                //
                // Initial folder settings
                //
                if ("" == m_initDirectory)
                {
                    String sInitDir = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                    if (!sInitDir.EndsWith("\\", StringComparison.Ordinal))
                    {
                        sInitDir += "\\";
                    }
                    m_initDirectory = sInitDir;
                }
                else
                {
                    // Make sure initial directory is not stale.
                    DirectoryInfo tempDirectory = new DirectoryInfo(m_initDirectory);
                    if (!tempDirectory.Exists)
                    {
                        String sInitDir = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                        if (!sInitDir.EndsWith("\\", StringComparison.Ordinal))
                        {
                            sInitDir += "\\";
                        }
                        m_initDirectory = sInitDir;
                    }
                }

                // The dialog starts at the folder; inside the loop this is replaced by the last
                // name the user chose.
                string sFileName = m_initDirectory;

                for (; ; )
                {
                    //
                    // Instantiate a SaveFileDialog, specifying the flags
                    //
                    SaveFileDialog fileSaveDialog = new SaveFileDialog(
                            sDialogTitle, sFileName, sExtension, "AcDxSaveDxDialog", Flags);

                    //
                    // If the user clicks cancel, just exit...
                    //
                    if (fileSaveDialog.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
                        return false;

                    // Assigned before validation, so a rejected name becomes the starting path
                    // when the dialog reopens.
                    sFileName = fileSaveDialog.Filename;

                    // After user specify the file name via Save dialog box, make sure the file name doesn't contain unsupported characters.
                    if (ValidateDXEXFileName(sFileName))
                    {
                        break;
                    }
                    else
                    {
                        MessageBox.Show(LocalResources.GetString("UnsupportCharactersMSG"), LocalResources.GetString("NamingUnsupportedNameDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }

                // After a valid name, its folder is saved with a trailing backslash as the start
                // folder for the next save on any instance.
                m_strDxFileName = sFileName;
                FileInfo dxexFileInfo = new FileInfo(sFileName);
                m_initDirectory = dxexFileInfo.DirectoryName;
                if (!m_initDirectory.EndsWith("\\", StringComparison.Ordinal))
                {
                    m_initDirectory += "\\";
                }
                return true;
            }
            catch (System.IO.IOException)
            {
                return false;
            }
            catch (System.Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Only the save direction is handled; with bSave false nothing happens, and the result is
        /// true in both cases.
        /// </summary>
        private bool DoDataExchange(bool bSave)
        {
            if (bSave)
            {
                this._beginData.IsCreate = this.createButton.Checked;
                this._beginData.CreateTemplateFileName = this.tempFilenameTextBox.Text;
                this._beginData.EditTemplateFileName = this.editFilenameTextBox.Text;
                this._beginData.IsUsingTemplate = this.templateCheckBox.Checked;
            }

            return true;
        }

        /// <summary>
        /// Compares only the fields that matter for the current mode. Example: in edit mode a
        /// changed template checkbox or template path is not counted as a change.
        /// </summary>
        private bool IsDirty()
        {
            if (this.createButton.Checked != this._beginData.IsCreate)
                return true;
            if (this.createButton.Checked)
            {
                if (this.templateCheckBox.Checked != this._beginData.IsUsingTemplate)
                    return true;
                if (this.tempFilenameTextBox.Text != this._beginData.CreateTemplateFileName)
                    return true;
            }
            else
            {
                if (this.editFilenameTextBox.Text != this._beginData.EditTemplateFileName)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Sets the same dirty flag on the data of the six later panels, so a changed start choice
        /// reaches each of them.
        /// </summary>
        void SetDirtyInAllPanels(bool dirty)
        {
            wizardManager.DataExtractionManager.WizardData.SourcePanelData.Dirty = dirty;
            wizardManager.DataExtractionManager.WizardData.ObjectPanelData.Dirty = dirty;
            wizardManager.DataExtractionManager.WizardData.PropertyPanelData.Dirty = dirty;
            wizardManager.DataExtractionManager.WizardData.RefinePanelData.Dirty = dirty;
            wizardManager.DataExtractionManager.WizardData.OutputPanelData.Dirty = dirty;
            wizardManager.DataExtractionManager.WizardData.TStylePanelData.Dirty = dirty;
        }
    }
}
