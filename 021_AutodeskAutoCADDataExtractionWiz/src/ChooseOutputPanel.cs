/*
 * Runs the wizard step where the user chooses where extracted data goes: into an AutoCAD table, an
 * external file, or both. DoDataExchange moves state between the controls and the shared
 * OutputPanelData; it loads only when InitPanel finds that data dirty and saves on TryNext or
 * TryPrevious. Saving an export choice calls isValidExportFileName, which completes the typed
 * name, works out the output type from its extension, checks the folder and test-creates the file.
 * Control events keep the Next button and the table-style/finish routing in line with the check
 * boxes, and two flags record whether the name must be validated again.
 */
using System;
using System;
using System.Data;
using System.Windows.Forms;
using System.Drawing;
using System.IO;
using System.Text;
using Autodesk.AutoCAD.ApplicationServices;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.DataExtraction.DataSourcing;
using Autodesk.AutoCAD.Windows;
using Autodesk.Windows;
using Autodesk.Windows.Forms;


namespace Autodesk.AutoCAD.DataExtractionWizard
{
	/// <summary>
	/// Wizard panel whose choices are stored in the wizard data's OutputPanelData, so later panels
	/// and the extraction read them from there.
	/// </summary>
	public class ChooseOutputPanel : WizardPanelWithNavigation
	{
	    /// <summary>
	    /// Full path of the last loaded, browsed or validated export file; the text box is compared
	    /// against it to decide whether validation can be skipped.
	    /// </summary>
	    string m_strFullName = ""; 
	    /// <summary>
	    /// Set whenever the name may have changed (key press or browse), forcing the full check in
	    /// isValidExportFileName; cleared after a successful check.
	    /// </summary>
	    bool m_forceFileNameValidate = true;
	   
	    /// <summary>
	    /// Output type worked out from the file extension during validation, or loaded from the
	    /// stored data; NONE means it is not yet known.
	    /// </summary>
	    AdoOutput.OutputType m_OutputType;
	    /// <summary>
	    /// True when the name came from typing or auto-fill, so an existing file triggers an
	    /// overwrite prompt; a name picked in the save dialog clears it.
	    /// </summary>
	    bool m_filenameWasTyped = false;
	    /// <summary>
	    /// The wizard's shared output settings, which this panel reads and writes.
	    /// </summary>
	    OutputPanelData _outputData;

	    private System.ComponentModel.IContainer components;
	    private System.Windows.Forms.GroupBox groupBox1;
	    private System.Windows.Forms.Label label1;
	    private System.Windows.Forms.Button brawserButton;
	    private System.Windows.Forms.TextBox fileNameTextBox;
	    private System.Windows.Forms.CheckBox exportFileCheckBox;
	    private System.Windows.Forms.CheckBox autocadTableCheckBox;

	    /// <summary>
	    /// Prompt and extension strings indexed by the integer value of AdoOutput.OutputType; these
	    /// are static, so every panel instance shares them and each constructor refills them.
	    /// </summary>
	    static string[] ExportDropStr = new string[10];
		static string[] ExportExtension = new string[10];

		public ChooseOutputPanel( WizardManager wManager, string name, string previous, string next, bool finish):
			base( wManager, name, previous, next, finish )
		{
			InitializeComponent();
			// Must run before any validation, because isValidExportFileName and the default-name
			// logic read ExportExtension.
			BuildFileExtensionData();
			_outputData = wizardManager.DataExtractionManager.WizardData.OutputPanelData;
		}

        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            // Passes the scale factor on to the base class's OnScaleControl hook after the
            // standard scaling.
            this.OnScaleControl(factor);
        }

        public override bool EnableNavigateNext
        {
            get
            {
                // Reading this property recalculates the Next button state first, so the value
                // returned reflects the current check boxes and file name.
                EnableDisableControls();
                return wizardManager.WizardBase.NavigateNext.Enabled;
            }
        }


        public override bool TryNext()
        {
            //Trap errors in the inputs for this panel, first

            if (!DoDataExchange(true)) //Save data on next
            {
                return false;
            }

            if (_outputData.IsExportFile)
            {
                if (AdoOutput.OutputType.EXCEL == m_OutputType || AdoOutput.OutputType.ACCESS == m_OutputType)
                {                   
                    // For Excel or Access output, a refined table with more than 256 columns asks
                    // for confirmation; answering No keeps the user on this panel, and Yes
                    // continues anyway.
                    if (wizardManager.DataExtractionManager.WizardData.RefinePanelData.AcDbTable.Columns.Count> 256)
                    {
                        if (DialogResult.No == System.Windows.Forms.MessageBox.Show(LocalResources.GetString("ColumnNumExceedText"),
                            LocalResources.GetString("ColumnNumExceedTitle"),
                            MessageBoxButtons.YesNo, MessageBoxIcon.Stop))
                        {
                            return false;
                        }
                    }
                }
            }
            return true; //Safe to proceed to next panel
        }

        public override bool TryCancel()
        {
            //nothing to do ...user choice
            return true;
        }


        public override bool TryPrevious()
        {
            // Checks the file name before saving so that an invalid name blocks backward
            // navigation as well; both buttons are disabled and focus returns to the text box.
            if (exportFileCheckBox.Checked && !isValidExportFileName())
            {
                wizardManager.WizardBase.NavigateNext.Enabled = false;
                wizardManager.WizardBase.NavigatePrevious.Enabled = false;
                fileNameTextBox.Focus();
                return false;
            }

            // The name was just validated, so the skip condition at the top of
            // isValidExportFileName usually avoids a second round of prompts here.
            if (!DoDataExchange(true)) //Save data on next
            {
                return false;
            }

            return true; //Safe to proceed to previous panel
        }

        /// <summary>
        /// With bSave false it copies OutputPanelData into the controls; with bSave true it copies
        /// the controls back and returns false if the export file name is rejected.
        /// </summary>
        private bool DoDataExchange(bool bSave)
        {
            if (!bSave)
            {
                //Fill GUI From Internal Data 
                autocadTableCheckBox.Checked = _outputData.IsInsertTable;
                // Changing a check box state here fires its CheckedChanged handler while
                // m_strFullName still holds the previous value; the lines below then overwrite the
                // text box with the stored name.
                exportFileCheckBox.Checked = _outputData.IsExportFile;
                m_strFullName = _outputData.OutputFileName;
                // A null stored name becomes empty so the text box and later Length checks have a
                // string to work with.
                if (m_strFullName == null) m_strFullName = "";
                fileNameTextBox.Text = m_strFullName;
                m_OutputType = _outputData.OutputType;
            }
            else
            {
                //Trap errors first
                _outputData.IsInsertTable = autocadTableCheckBox.Checked;
                _outputData.IsExportFile = exportFileCheckBox.Checked;

                // When export is unchecked, the stored file name and type are left unchanged, so
                // re-checking the box later can bring them back.
                if (exportFileCheckBox.Checked)
                {
                    if (isValidExportFileName()) //For input validation
                    {
                        _outputData.OutputFileName = m_strFullName;
                        _outputData.OutputType = m_OutputType;
                    }
                    else
                    {
                        // Both navigation buttons stay disabled until the text changes and
                        // EnableDisableControls runs again.
                        wizardManager.WizardBase.NavigateNext.Enabled = false;
                        wizardManager.WizardBase.NavigatePrevious.Enabled = false;
                        fileNameTextBox.Focus();
                        return false;
                    }
                }
 
            }
            return true;
        }

        /// <summary>
        /// Fills the shared lookup tables from localized resources, one prompt and one extension
        /// (without the dot) for each supported output type.
        /// </summary>
        void BuildFileExtensionData()
        {
            ExportDropStr[(int)AdoOutput.OutputType.NONE] = LocalResources.GetString("nonePrompt");
            ExportExtension[(int)AdoOutput.OutputType.NONE] = LocalResources.GetString("noneExt");

            ExportDropStr[(int)AdoOutput.OutputType.EXCEL] = LocalResources.GetString("xlsxPrompt");
            ExportExtension[(int)AdoOutput.OutputType.EXCEL] = LocalResources.GetString("xlsxExt");

            ExportDropStr[(int)AdoOutput.OutputType.ACCESS] = LocalResources.GetString("mdbPrompt");
            ExportExtension[(int)AdoOutput.OutputType.ACCESS] = LocalResources.GetString("mdbExt");

            ExportDropStr[(int)AdoOutput.OutputType.XML] = LocalResources.GetString("xmlPrompt");
            ExportExtension[(int)AdoOutput.OutputType.XML] = LocalResources.GetString("xmlExt");

            ExportDropStr[(int)AdoOutput.OutputType.CSV_SYSTEMDEFAULT] = LocalResources.GetString("csvSystemDefaultPrompt");
            ExportExtension[(int)AdoOutput.OutputType.CSV_SYSTEMDEFAULT] = LocalResources.GetString("csvSystemDefaultExt");

            ExportDropStr[(int)AdoOutput.OutputType.TAB_SYSTEMDEFAULT] = LocalResources.GetString("tabSystemDefaultPrompt");
            ExportExtension[(int)AdoOutput.OutputType.TAB_SYSTEMDEFAULT] = LocalResources.GetString("tabSystemDefaultExt");
        }


        /// <summary>
        /// Returns true when the export name is usable, and on success saves the completed path in
        /// m_strFullName and the matching type in m_OutputType; each failure shows its own message
        /// and returns false.
        /// </summary>
        bool isValidExportFileName()
        {
            //If the filename has NOT changed since the last time the button was checked
            //Skip processing
            if (!m_forceFileNameValidate && fileNameTextBox.Text.Length > 0 && m_strFullName == fileNameTextBox.Text && m_OutputType != AdoOutput.OutputType.NONE)
            {
                // Skips all prompts and disk checks when nothing forced a recheck, the text is
                // non-empty and unchanged from the last accepted path, and the type is already
                // known.
                return true;
            }

            try
            {
                string filename = fileNameTextBox.Text;

                // Need a non-empty file name
                if (Path.GetFileNameWithoutExtension(filename).Length == 0)
                {
                    MessageBox.Show(LocalResources.GetString("NoFilename"), LocalResources.GetString("Export"));
                    return false;
                }
 

                string sExt = Path.GetExtension(fileNameTextBox.Text);

                // A name whose extension is neither the Excel one nor four characters long (a dot
                // plus three) gets the system-default CSV extension; for example, "parts" has an
                // empty extension, so the CSV extension is appended and the type becomes
                // CSV_SYSTEMDEFAULT.
                if (!sExt.Equals("." + ExportExtension[(int)AdoOutput.OutputType.EXCEL]) && sExt.Length != 4)
                {
                    // Auto append default ext
                    filename += "." + ExportExtension[(int)AdoOutput.OutputType.CSV_SYSTEMDEFAULT];
                    m_OutputType = AdoOutput.OutputType.CSV_SYSTEMDEFAULT;
                }
                else
                {
                    // Check if extension is valid - and remember which one we have
                    sExt = sExt.ToLower();
                    m_OutputType = AdoOutput.OutputType.NONE;

                    // Compares the lower-cased extension with each type's extension; if several
                    // types match, the last one in enum order wins.
                    foreach (int index in Enum.GetValues(typeof(AdoOutput.OutputType)))
                    {                       
                        if (sExt == "." + ExportExtension[index])
                        {
                            m_OutputType = (AdoOutput.OutputType)index;
                        }
                    }

                    // Unknown ext - silly
                    if (m_OutputType == AdoOutput.OutputType.NONE)
                    {
                        MessageBox.Show(LocalResources.GetString("UnknownExt"), LocalResources.GetString("Export"));
                        return false;
                    }
                }
         
                // Auto add directory too
                filename = AddDirectoryIfNeeded(filename);

                // Confirm name with user
                if (filename != fileNameTextBox.Text
                     && MessageBox.Show(String.Format(LocalResources.GetString("Confirm the name"), filename),
                                    LocalResources.GetString("Export"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
                {
                    return false;
                }

                // Validate the directory path
                if (!System.IO.Directory.Exists(Path.GetDirectoryName(filename)))
                {
                    MessageBox.Show(LocalResources.GetString("DirectoryMustExist"), LocalResources.GetString("Export"));
                    return false;
                }

                // An existing file is kept; the overwrite question appears only for typed or
                // auto-filled names.
                if (File.Exists(filename))
                {
                    // The overwrite prompt appears only for typed or auto-filled names. Browsed names skip it
                    // because the save dialog already chose the target.
                    if (m_filenameWasTyped && MessageBox.Show(string.Format(LocalResources.GetString("FileAlreadyExistsWarning"), filename), LocalResources.GetString("Export"), 
                        MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
                    {
                        return false;
                    }
                }
                else
                {
                    // Try to create the file so we can detect download protection (and other) errors now rather than later
                    FileStream fileStream = File.Create(filename);
                    fileStream.Dispose();

                    if (File.Exists(filename))
                    {
                        File.Delete(filename);
                    }
                }

                // Set it back
                m_strFullName = filename;
            }
            catch (PathTooLongException)
            {
                MessageBox.Show(LocalResources.GetString("FileTooLong"), LocalResources.GetString("Export"));
                return false;
            }
            catch (ArgumentException)
            {
                MessageBox.Show(LocalResources.GetString("InvalidChars"), LocalResources.GetString("Export"));
                return false;
            }
            catch (UnauthorizedAccessException ex)
            {
                MessageBox.Show(ex.Message, LocalResources.GetString("ExtractAlert"), MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return false;
            }
            catch (IOException ex)
            {
                MessageBox.Show(ex.Message, LocalResources.GetString("ExtractAlert"), MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return false;
            }

            // Clearing both flags lets the next call with the same text take the fast path at the
            // top.
            m_forceFileNameValidate = false;
            m_filenameWasTyped = false;
 
            // Writes the completed path back; this raises TextChanged, which updates the Next
            // button.
            fileNameTextBox.Text = m_strFullName;
            return true;
        }

        /// <summary>
        /// Next is enabled only when at least one output is chosen and, if export is chosen, the
        /// file name is non-empty; the name box and browse button follow the export check box.
        /// </summary>
        void EnableDisableControls()
        {
            // Disable forward if no output is selected
            if (!autocadTableCheckBox.Checked && !exportFileCheckBox.Checked)
            {
                wizardManager.WizardBase.NavigateNext.Enabled = false;
            }
            // Disable forward if no output file name is given
            else if (exportFileCheckBox.Checked && fileNameTextBox.Text.Length == 0)
            {
                wizardManager.WizardBase.NavigateNext.Enabled = false;
            }
            else
            {
                wizardManager.WizardBase.NavigateNext.Enabled = true;
            }

            // Enable file name
            fileNameTextBox.Enabled = brawserButton.Enabled = exportFileCheckBox.Checked;
        }

        // Add directory part if needed - default to documents user location if no path is specified

        static string AddDirectoryIfNeeded(string sFileName)
        {
            string sDir = Path.GetDirectoryName(sFileName);
            if (sDir.Length == 0)
            {
                sDir = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
                if (!sDir.EndsWith("\\", StringComparison.Ordinal))
                {
                    sDir += "\\";
                }
                return sDir + sFileName;
            }
            return sFileName;
        }

        private void fileNameTextBox_KeyDown(object sender, KeyEventArgs e)
        {
            // Any key press counts as typing, even one that does not change the text.
            m_filenameWasTyped = true; // To determine if we should prompt about the file already existing or not
            m_forceFileNameValidate = true; // To determine if we could skip name validation if name has not changed
        }

        private void fileNameTextBox_TextChanged(object sender, EventArgs e)
        {
            EnableDisableControls();
        }

        /// <summary>
        /// Routes the wizard: with table insertion on, this panel leads to the table style panel
        /// and the finish panel leads back to it; otherwise both links skip it. Panels are matched
        /// by their localized titles.
        /// </summary>
        private void autocadTableCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            EnableDisableControls();

            string chooseOutputPanelName = LocalResources.GetString("ChooseOutputPanel.Title");
            string tableStylePanelName = LocalResources.GetString("TableStylePanel.Title");
            string finishPanelName = LocalResources.GetString("FinishPanel.Title");

            // Set the next Target name besed on checkbox state

            NextTargetName = autocadTableCheckBox.Checked ? tableStylePanelName : finishPanelName;

            // Set the previous Target of the Finish panel according to checkbox state

            foreach (DesignablePanelWithNavigation dp in wizardManager.Panels)
            {
                if (dp.PanelName.Equals(finishPanelName))
                {
                    dp.PreviousTargetName = autocadTableCheckBox.Checked ? tableStylePanelName : chooseOutputPanelName;
                }
            }
        }

        /// <summary>
        /// Auto-fills a default name only when export is being switched on and no name has been
        /// loaded or accepted yet: the drawing name with the Excel extension, in Documents if it
        /// has no folder.
        /// </summary>
        private void externalFileCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            // Provide a default filename if the user checks the box and leaves it empty
            if (m_strFullName == null || m_strFullName.Length == 0)
            {
                if (exportFileCheckBox.Checked)
                {
                    string filename = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("DWGNAME") as string;
                    filename = Path.ChangeExtension(filename, ExportExtension[(int)AdoOutput.OutputType.EXCEL]);
                    filename = AddDirectoryIfNeeded(filename);
                    fileNameTextBox.Text = filename;
                    m_filenameWasTyped = true; // Auto-filled name was not chosen in a save dialog, so prompt if it exists
                }
            }

            // Update the state of other controles based on this event
            autocadTableCheckBox_CheckedChanged(sender, e);
        }

        private void BrowseButton_Click(object sender, EventArgs e)
        {
            Browse();
            EnableDisableControls();
        }

        /// <summary>
        /// Checking the export box can auto-fill a name through its handler, which the dialog then
        /// uses as its starting path; an empty box starts in the Documents folder instead.
        /// </summary>
        void Browse()
        {
            m_forceFileNameValidate = true;
            exportFileCheckBox.Checked = true;

            //Browse Default Path
            Autodesk.AutoCAD.Windows.SaveFileDialog.SaveFileDialogFlags flags = (Autodesk.AutoCAD.Windows.SaveFileDialog.SaveFileDialogFlags)641;
            string sfilename = fileNameTextBox.Text;

            if (sfilename.Length == 0)
            {
                sfilename = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
                if (!sfilename.EndsWith("\\", StringComparison.Ordinal))
                {
                    sfilename += "\\";
                }
            }
            else
            {
                sfilename = AddDirectoryIfNeeded(fileNameTextBox.Text);
            }


            Autodesk.AutoCAD.Windows.SaveFileDialog saveFileDialog = new Autodesk.AutoCAD.Windows.SaveFileDialog(
                LocalResources.GetString("Export"),                    // Title of the dialog
                sfilename,                                              // Default filename
                "xlsx;mdb;csv;txt",                                      // Default dot-extension
                "AcDxExport",                                           // unique dialog ID string
                flags);                                              // options

            DialogResult result = saveFileDialog.ShowDialog();
            // Cancelling leaves the text box and flags as they were, apart from the forced
            // revalidation.
            if (result == DialogResult.OK) 
            {
                m_filenameWasTyped = false; // Don't care about filename already existing since it was browsed from a filesystem dialog
                m_strFullName = saveFileDialog.Filename;
                fileNameTextBox.Text = m_strFullName;
            }
		}

      
		// Want to reset Panel's UI
		public override void InitPanel()
		{
            // In edit mode, table insertion is switched on and locked.
            if (wizardManager.DataExtractionManager.WizardData.IsEditMode)
            {
                autocadTableCheckBox.Checked = true;
                autocadTableCheckBox.Enabled = false;
            }

            //always update the panel contents
            if (_outputData.Dirty)
            {
                DoDataExchange(false);
                _outputData.Dirty = false;
            }
		}



		protected override void Dispose( bool disposing )
		{
			// Releases the designer's component container before the base class cleans up the
			// controls.
			if(disposing)
				if( components != null )
					components.Dispose();

			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChooseOutputPanel));
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.brawserButton = new System.Windows.Forms.Button();
            this.fileNameTextBox = new System.Windows.Forms.TextBox();
            this.exportFileCheckBox = new System.Windows.Forms.CheckBox();
            this.autocadTableCheckBox = new System.Windows.Forms.CheckBox();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.brawserButton);
            this.groupBox1.Controls.Add(this.fileNameTextBox);
            this.groupBox1.Controls.Add(this.exportFileCheckBox);
            this.groupBox1.Controls.Add(this.autocadTableCheckBox);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // brawserButton
            // 
            resources.ApplyResources(this.brawserButton, "brawserButton");
            this.brawserButton.Name = "brawserButton";
            this.brawserButton.UseVisualStyleBackColor = true;
            this.brawserButton.Click += new System.EventHandler(this.BrowseButton_Click);
            // 
            // fileNameTextBox
            // 
            resources.ApplyResources(this.fileNameTextBox, "fileNameTextBox");
            this.fileNameTextBox.Name = "fileNameTextBox";
            this.fileNameTextBox.TextChanged += new System.EventHandler(this.fileNameTextBox_TextChanged);
            this.fileNameTextBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.fileNameTextBox_KeyDown);
            // 
            // exportFileCheckBox
            // 
            resources.ApplyResources(this.exportFileCheckBox, "exportFileCheckBox");
            this.exportFileCheckBox.Name = "exportFileCheckBox";
            this.exportFileCheckBox.UseVisualStyleBackColor = true;
            this.exportFileCheckBox.CheckedChanged += new System.EventHandler(this.externalFileCheckBox_CheckedChanged);
            // 
            // autocadTableCheckBox
            // 
            resources.ApplyResources(this.autocadTableCheckBox, "autocadTableCheckBox");
            this.autocadTableCheckBox.Name = "autocadTableCheckBox";
            this.autocadTableCheckBox.UseVisualStyleBackColor = true;
            this.autocadTableCheckBox.CheckedChanged += new System.EventHandler(this.autocadTableCheckBox_CheckedChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // Panel6ChooseOutput
            // 
            this.Controls.Add(this.groupBox1);
            this.Name = "Panel6ChooseOutput";
            resources.ApplyResources(this, "$this");
            this.EnableDefaultAutoScale(AutoScaleMode.Dpi);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion

      
    }
}
