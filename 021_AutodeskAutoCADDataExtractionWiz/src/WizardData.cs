using System;
using System.Collections.Generic;
using System.Data;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DataExtraction;
using System.IO;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    //==============================
    // Class: WizardData
    // Description: This class is used as the data model across pages in the wizard.
    //==============================
    public class WizardData
    {
        //Data of each panel in the wizard
        //System use these internally
        //The caller can have their own data to pass into the wizard
        private BeginPanelData m_beginPanel;//not public
        private SourcePanelData m_sourcePanel;
        private ObjectPanelData m_objectPanel; 
        private PropertyPanelData m_propertyPanel;
        private RefinePanelData m_refinePanel;
        private OutputPanelData m_outputPanel;
        private TStylePanelData m_tstylePanel;

        private bool m_isUsingTemplate;
        private bool m_isCreateDxeFile;
        private bool m_isEditMode;
 
        /// <summary>
        /// Each panel object is created once here. The properties expose no setters, so callers
        /// always see these same instances, and Reset clears them in place.
        /// </summary>
        public WizardData()
        {
            m_beginPanel = new BeginPanelData();
            m_sourcePanel = new SourcePanelData();
            m_objectPanel = new ObjectPanelData();
            m_propertyPanel = new PropertyPanelData();
            m_refinePanel = new RefinePanelData();
            m_outputPanel = new OutputPanelData();
            m_tstylePanel = new TStylePanelData();

            m_isUsingTemplate = false;
            m_isCreateDxeFile = false;
            m_isEditMode = false;
        }

        public BeginPanelData BeginPanelData
        {
            get { return m_beginPanel; }
        }

        public SourcePanelData SourcePanelData
        {
            get { return m_sourcePanel; }
        }
        public ObjectPanelData ObjectPanelData
        {
            get { return m_objectPanel; }
        }
        public PropertyPanelData PropertyPanelData
        {
            get { return m_propertyPanel; }
        }

        public RefinePanelData RefinePanelData
        {
            get { return m_refinePanel; }
        }
        public OutputPanelData OutputPanelData
        {
            get { return m_outputPanel; }
        }
        public TStylePanelData TStylePanelData
        {
            get { return m_tstylePanel; }
        }
        //if no template is enabled, private data source wizard will not enable source panel
        //otherwise, source panel is enabled
        public bool IsUsingTemplate
        {
            get { return m_isUsingTemplate; }
            set { m_isUsingTemplate = value; }
        }

        //if use default template is enabled, this will be true, otherwise this is false;
        public bool IsCreateDxeFile
        {
            get { return m_isCreateDxeFile; }
            set{ m_isCreateDxeFile = value; }
        }

        public bool IsEditMode
        {
            get { return m_isEditMode; }
            set { m_isEditMode = value; }
        }

        //=========================================================================================
        // Code below this line is used as internal data model for panel sharing through out panels
        //Thus, not exposed back to caller
        //
        //NOTE: Currently, most the data can be accessed in the panel, except the following data
        // m_sourcePanel.QueryDrawingList
        // m_sourcePanel.SelectedObjects
        // m_objectPanel.ObjectTable
        // m_propertyPanel.PropertyTable
        // m_refinePanel.TableLook.RawReportData
        // m_refinePanel.AcDbTable
        //
        // We should not use a wizard non-specific type to do data interchange between the class
        // and the caller, this is not flexible enough; we should have interface for doing this
        // thing so that the wizard is general enough for other clients
        //=========================================================================================
         
        public IDxFileList QueryDrawingList
        {
            get { return m_sourcePanel.QueryDrawingList; }
        }

        public List<Handle> SelectedObjects
        {
            get { return m_sourcePanel.SelectedObjects; }
        }

        public System.Data.DataTable ObjectTable
        {
            get { return m_objectPanel.ObjectTable; }
        }
         
        public System.Data.DataTable PropertyTable
        {
            get { return m_propertyPanel.PropertyTable; }
        }

        public System.Data.DataTable ReportTable
        {
            get { return m_refinePanel.TableLook.RawReportData; }
        }
		
        //the datatable from drawing
        public System.Data.DataTable AcDbTable
        {
            get { return m_refinePanel.AcDbTable; }
            set{ m_refinePanel.AcDbTable = value; }
        }

        public void Reset()
        {
            m_beginPanel.Reset();
            m_sourcePanel.Reset();
            m_objectPanel.Reset();
            m_propertyPanel.Reset();
            m_refinePanel.Reset();
            m_outputPanel.Reset();
            m_tstylePanel.Reset();
        }

        /// <summary>
        ///  load the wizard data
        ///  We load from the data caller used to invoke this class
        ///  When template is has begin panel enabled, this method is not needed
        /// </summary>
        /// <param name="es"></param>
        public void Load(IDxExtractionSettings es)
        {
            // DebugUtil.Verify is false for a null settings object; Load then returns without
            // resetting, so the current wizard state stays as it was.
            if (!DebugUtil.Verify(es != null))
                return;

            // Clear every panel first so nothing from an earlier run mixes with the loaded
            // settings. When IsUsingTemplate is false, this reset is all that Load does.
            Reset();

            if (IsUsingTemplate)
            {
                //If selectedObject is empty, the query manger and report is based on document, we start with drawings
                if (es.DrawingDataExtractor.Settings.SelectedObjects.Count == 0)
                {
                    SourcePanelData.DataSource = SourcePanelData.DataSourceEnum.Drawings;
                }
                else
                {
                    SourcePanelData.DataSource = SourcePanelData.DataSourceEnum.Objects;
                }

                //
                //This piece of code is for handling the upgraded case, which is existing dxe files before v1.4
                //In previous version we don't include the current opened drawing in the list by default
                //If after opening an existing drawing without including current drawing, 
                //the option of "DisplayOptions.IncludingCurrentDrawing" should be not be checked.
                //
                {
                    // This only ever sets the option to true. When the flag is absent, the value
                    // is the default true left by Reset above, not false.
                    if ((es.WizardSettings.DisplayOptions & DisplayOptions.IncludingCurrentDrawing)
                        == DisplayOptions.IncludingCurrentDrawing)
                    {
                        SourcePanelData.IncludingCurrentDrawing = true;
                    }
                }

                SourcePanelData.QueryDrawingList = es.DrawingDataExtractor.Settings.DrawingList;
                // This assumes the stored drawing list is a DxFileList, because the check below
                // reads CurrentFile from the result of this cast.
                DxFileList qlist = es.DrawingDataExtractor.Settings.DrawingList as DxFileList;

                //if dynamic file is stored in dxe, we need to resolve
                string currFilename = DxUtil.GetDatabaseFilename(HostApplicationServices.WorkingDatabase);

                // Handles only mean something inside one database. The saved selection is restored
                // only when the stored current file resolves to the drawing now open; otherwise
                // SelectedObjects stays the empty list from Reset.
                if (qlist.CurrentFile != null && qlist.CurrentFile.ToString() != ""
                    && CoreUtils.AreFilesSame(qlist.CurrentFile.Resolve(currFilename), currFilename))
                {
                    SourcePanelData.SelectedObjects = es.DrawingDataExtractor.Settings.SelectedObjects;
                }

                SourcePanelData.ExtractFlags = es.DrawingDataExtractor.Settings.ExtractFlags;

                WizardData data = this;

                // Flags to mode: BlockOnly and NonBlockOnly together give All, BlockOnly alone
                // gives BlockOnly, and no BlockOnly gives NonBlockOnly, whether or not
                // NonBlockOnly is set.
                if ((es.WizardSettings.DisplayOptions & DisplayOptions.BlockOnly) == DisplayOptions.BlockOnly)
                {
                    if ((es.WizardSettings.DisplayOptions & DisplayOptions.NonBlockOnly) == DisplayOptions.NonBlockOnly)
                    {
                        data.ObjectPanelData.DisplayMode = ObjectPanelData.DisplayModeEnum.All;
                    }
                    else
                    {
                        data.ObjectPanelData.DisplayMode = ObjectPanelData.DisplayModeEnum.BlockOnly;
                    }
                }
                else
                {
                    data.ObjectPanelData.DisplayMode = ObjectPanelData.DisplayModeEnum.NonBlockOnly;
                }

                data.ObjectPanelData.ExcludeBlock =
                    (es.WizardSettings.DisplayOptions & DisplayOptions.ExcludeBlock) == DisplayOptions.ExcludeBlock;
                data.ObjectPanelData.DisplayUsedTypeOnly =
                    (es.WizardSettings.DisplayOptions & DisplayOptions.DisplayUsedTypeOnly) ==
                    DisplayOptions.DisplayUsedTypeOnly;
                // The panel setters store whatever objects the settings return, so edits made in
                // the wizard act on those same lists and dictionaries.
                data.ObjectPanelData.SelectedTypes = es.WizardSettings.SelectedTypeNames;
                data.ObjectPanelData.ObjectDisplayNamePair = es.WizardSettings.TypeNameAlias;

                data.PropertyPanelData.UnSelectedCategories = es.WizardSettings.UnselectedCategories;
                data.PropertyPanelData.SelectedProperties = es.WizardSettings.SelectedPropertyNames;
                data.PropertyPanelData.PropertyDisplayPair = es.WizardSettings.PropertyNameAlias;

                // This is null when the stored report is not a DxReport.
                data.RefinePanelData.TableLook = es.Report as DxReport;

                data.OutputPanelData.IsInsertTable = ((es.OutputSettings.OuputFlags & DxOuputFlags.InsertTable)
                                                     == DxOuputFlags.InsertTable);
                data.OutputPanelData.IsExportFile = ((es.OutputSettings.OuputFlags & DxOuputFlags.ExportFile)
                                                     == DxOuputFlags.ExportFile);
                data.OutputPanelData.OutputFileName = es.OutputSettings.FileName;
                data.OutputPanelData.OutputType = es.OutputSettings.FileOutputType;

                // The style panel keeps the settings' own output object. Save assigns it back and
                // then writes the output flags and file name onto it.
                data.TStylePanelData.OutputSettings = es.OutputSettings;
            }
        }

        /// <summary>
        ///  save the wizard data
        /// </summary>
        /// <param name="es"></param>
        public void Save(IDxExtractionSettings es)
        {
            if (!DebugUtil.Verify(es != null))
                return;
            DxFileList qlist = (es.DrawingDataExtractor.Settings.DrawingList as DxFileList);
            string currFilename = DxUtil.GetDatabaseFilename(HostApplicationServices.WorkingDatabase);
            // Stamp the list with the working drawing's name. The next Load compares against this
            // name to decide whether the saved handles belong to the open drawing.
            qlist.CurrentFile.Set(currFilename, currFilename);

            // This is the reverse of the mode mapping in Load: All is written as both BlockOnly
            // and NonBlockOnly.
            es.WizardSettings.DisplayOptions &= ~(DisplayOptions.BlockOnly | DisplayOptions.NonBlockOnly);
            if (ObjectPanelData.DisplayMode == Autodesk.AutoCAD.DataExtractionWizard.ObjectPanelData.DisplayModeEnum.BlockOnly)
            {
                es.WizardSettings.DisplayOptions |= DisplayOptions.BlockOnly;
            }
            else if (ObjectPanelData.DisplayMode == Autodesk.AutoCAD.DataExtractionWizard.ObjectPanelData.DisplayModeEnum.NonBlockOnly)
            {
                es.WizardSettings.DisplayOptions |= DisplayOptions.NonBlockOnly;
            }
            else
            {
                es.WizardSettings.DisplayOptions |= DisplayOptions.BlockOnly
                                           | DisplayOptions.NonBlockOnly;
            }

            // The flag is set or cleared each time, so it always follows the panel value whatever
            // the settings held before.
            if (ObjectPanelData.ExcludeBlock)
            {
                es.WizardSettings.DisplayOptions |= DisplayOptions.ExcludeBlock;
            }
            else
            {
                es.WizardSettings.DisplayOptions &= (~DisplayOptions.ExcludeBlock);
            }

            if (ObjectPanelData.DisplayUsedTypeOnly)
            {
                es.WizardSettings.DisplayOptions |= DisplayOptions.DisplayUsedTypeOnly;
            }
            else
            {
                es.WizardSettings.DisplayOptions &= (~DisplayOptions.DisplayUsedTypeOnly);
            }


            es.WizardSettings.SelectedTypeNames = ObjectPanelData.SelectedTypes;
            es.WizardSettings.TypeNameAlias = ObjectPanelData.ObjectDisplayNamePair;

            es.WizardSettings.UnselectedCategories = PropertyPanelData.UnSelectedCategories;
            es.WizardSettings.SelectedPropertyNames = PropertyPanelData.SelectedProperties;
            es.WizardSettings.PropertyNameAlias = PropertyPanelData.PropertyDisplayPair;

            es.Report = RefinePanelData.TableLook;
            // The output settings object is replaced before the flags and file name below are
            // applied. Moving this line after them would overwrite those values with the style
            // panel's copy.
            es.OutputSettings = TStylePanelData.OutputSettings;

            if (OutputPanelData.IsExportFile)
            {
                es.OutputSettings.OuputFlags |= DxOuputFlags.ExportFile;
            }
            else
            {
                es.OutputSettings.OuputFlags &= (~DxOuputFlags.ExportFile);
            }

            if (OutputPanelData.IsInsertTable)
            {
                es.OutputSettings.OuputFlags |= DxOuputFlags.InsertTable;
            }
            else
            {
                es.OutputSettings.OuputFlags &= (~DxOuputFlags.InsertTable);
            }

            es.OutputSettings.FileName = OutputPanelData.OutputFileName;
            es.OutputSettings.FileOutputType = OutputPanelData.OutputType;
            // The drawing list saved here is the one whose CurrentFile was stamped above only when
            // it is the same object.
            es.DrawingDataExtractor.Settings.DrawingList = SourcePanelData.QueryDrawingList;
            es.DrawingDataExtractor.Settings.SelectedObjects = SourcePanelData.SelectedObjects;
            es.DrawingDataExtractor.Settings.ExtractFlags = SourcePanelData.ExtractFlags;
        }

        /// <summary>
        /// Returns the folder of the extraction file, or the process's current directory when no
        /// file name is set or it has no directory. For example, C:\work\a.dxe gives C:\work.
        /// </summary>
        public String GetRootDirectory()
        {
            string dxpath = BeginPanelData.DxFileName;
            if (dxpath != null && dxpath.Length > 0)
            {
                FileInfo fileInfo = new FileInfo(dxpath);

                if (fileInfo.Directory == null)
                    dxpath = "";
                else
                    dxpath = fileInfo.Directory.FullName;
            }
            if (dxpath == null || dxpath.Length == 0)
            {
                dxpath = Environment.CurrentDirectory;
            }

            return dxpath;
            
        }

        /// <summary>
        /// Create a new DxFileReference for a given file name, with the wizard's root directory.
        /// </summary>
        /// <param name="filename"></param>
        /// <returns>the IDxFileReference object created</returns>
        public IDxFileReference NewFileReference(String filename)
        {
            // File references are made relative to the same root directory that
            // IsCurrentDrawingInDrawingList uses when it resolves them.
            return new DxFileReference(GetRootDirectory(), filename);
        }


    }
}
