using System;
using System.Collections.Generic;
using System.Data;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using System.IO;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// This is the base class for data exchange btw panels.
    /// </summary>
    public class PanelData
    {
        /// <summary>
        /// Nothing in these classes sets or reads this flag; it is left for the panels that use the
        /// data.
        /// </summary>
        private bool m_dirty;
 
        public bool Dirty
        {
            get { return m_dirty; }
            set { m_dirty = value; }
        }
    }

    /// <summary>
    /// This class holds data on the beginning panel of the wizard
    /// </summary>
    public class BeginPanelData : PanelData
    {
        private bool m_IsCreate;
        private bool m_IsUsingTemplate;
        private String m_createTemplateFileName;
        private String m_editTemplateFileName;
        private String m_dxFileName;   // the desired path to place the dxe

        /// <summary>
        /// The constructor defers to Reset so the default values are defined in one place.
        /// </summary>
        public BeginPanelData()
        {
            Reset();
        }

        public void Reset()
        {
            m_IsCreate = true;
            m_IsUsingTemplate = false;
            m_createTemplateFileName = "";
            m_editTemplateFileName = "";
            // The default is null rather than empty; GetRootDirectory treats null and empty the
            // same way.
            m_dxFileName = null;
        }

        public bool IsCreate
        {
            get { return m_IsCreate; }
            set { m_IsCreate = value; }
        }

        public bool IsUsingTemplate
        {
            get { return m_IsUsingTemplate; }
            set { m_IsUsingTemplate = value; }
        }

        public String CreateTemplateFileName
        {
            get { return m_createTemplateFileName; }
            set { m_createTemplateFileName = value; }
        }

        public String EditTemplateFileName
        {
            get { return m_editTemplateFileName; }
            set { m_editTemplateFileName = value; }
        }

        public String DxFileName
        {
            get { return m_dxFileName; }
            set { m_dxFileName = value; }
        }
    }

    /// <summary>
    /// This class holds data on the first panel of the wizard
    /// </summary>
    public class SourcePanelData : PanelData
    {
        public enum DataSourceEnum
        {
            Objects,
            Drawings
        }

        /// <summary>
        /// These initial values are set again in Reset, so both places must be kept in step.
        /// </summary>
        DataSourceEnum m_dataSource = DataSourceEnum.Drawings;
        bool m_includingCurrentDrawing = true;  // Includes the current drawing in the drawing list (true by default)
        ExtractFlags m_extractFlags;
        IDxFileList m_queryDwgList;   // The name is just for backward compatibility. It happens to be a list of drawings if the wizard scope is ModelSpace or Drawings, or a list of objects if scope is SelectionObject.
        List<Handle> m_selectedObjects;  // The original objects selected when invoking the wizard. Should be used only to check if active dwg is in the m_dwgList.

        public SourcePanelData()
        {
            Reset();
        }

        public void Reset()
        {
            m_dataSource = DataSourceEnum.Drawings;
            this.m_includingCurrentDrawing = true;
            m_extractFlags = ExtractFlags.IncludeReferences | ExtractFlags.RecurseIntoReferences
                | ExtractFlags.IncludeObjects;
            // The file list is replaced with a new object, so a list the caller still holds is not
            // changed by this line.
            m_queryDwgList = new DxFileList();
            // The handle list is cleared in place. If Load assigned it from the extraction
            // settings, that settings list is emptied too.
            if (m_selectedObjects == null)
            {
                m_selectedObjects = new List<Handle>();
            }
            else
            {
                m_selectedObjects.Clear();
            }
        }

        public DataSourceEnum DataSource
        {
            get { return m_dataSource; }
            set { m_dataSource = value; }
        }

        public bool IncludingCurrentDrawing
        {
            get { return m_includingCurrentDrawing; }
            set { m_includingCurrentDrawing = value; }
        }

        public ExtractFlags ExtractFlags
        {
            get { return m_extractFlags; }
            set { m_extractFlags = value; }
        }

        public List<Handle> SelectedObjects
        {
            get { return m_selectedObjects; }
            set { m_selectedObjects = value; }
        }

        public IDxFileList QueryDrawingList
        {
            get { return m_queryDwgList; }
            set { m_queryDwgList = value; }
        }

        /// <summary>
        /// Checks if the current (active) drawing is in the drawing list.
        /// This check is done upon invocation of the wizard, and the result
        /// is cached in WizardManager.
        /// </summary>
        public bool IsCurrentDrawingInDrawingList()
        {
            // Returns false when the current drawing does not exist on disk. Otherwise each list
            // entry is resolved against the wizard's root directory and compared with the
            // drawing's full path.
            string currentDwg = WizardManager.CurrentDwgFileName;
            FileInfo fiCurrent = new FileInfo(currentDwg);
            
            if( !fiCurrent.Exists )
                return false;
            
            currentDwg = fiCurrent.FullName;
            string RootDir = WizardManager.Instance.DataExtractionManager.WizardData.GetRootDirectory();

            foreach (IDxFileReference dxRef in this.QueryDrawingList.Files)
            {
                if (CoreUtils.AreFilesSame(dxRef.Resolve(RootDir), currentDwg))
                    return true;
            }
            return false;
        }
    }

    /// <summary>
    /// the class the holds data from Entity data panel
    /// </summary>
    public class ObjectPanelData : PanelData
    {
        //column id for data table
        private const int checkboxId = 0;
        private const int globalnameId = 1;
        private const int objectId = 2;
        private const int typeId = 3;
        private const int displayId = 4;
        private const int blockId = 5;
        private const int useId = 6;

        public enum DisplayModeEnum
        {
            All,
            BlockOnly,
            NonBlockOnly
        }

        private DisplayModeEnum m_displayOption;
        private bool m_excludeBlockWithoutAttr; // Exclude Block without Attribute
        private bool m_displayUsedTypeOnly; // Display Used Object type (i.e. exclude those not used) only 
        private DataTable m_objectTable;
        private Dictionary<string, string> m_objectDisplayPair; // globalName - userDefinedDisplayName pair
        private List<string> m_selectedTypes; // List of the entity types which needs data extraction. 
        // Note: We need to update the settings for this list if our user selects to exclude blocks without attributes.

        private bool m_selectAllType;

        public ObjectPanelData()
        {
            this.m_displayOption = DisplayModeEnum.All;
            this.m_excludeBlockWithoutAttr = false;
            this.m_objectTable = new System.Data.DataTable();
            this.m_objectDisplayPair = new Dictionary<string, string>();
            this.m_selectedTypes = new List<string>();
            // Used-types-only starts as true here and in Reset, while ExcludeBlock starts as
            // false.
            m_displayUsedTypeOnly = true;

            m_objectTable.Columns.Add("CheckBox", typeof(bool));
            m_objectTable.Columns.Add("GlobalName", typeof(string));
            m_objectTable.Columns.Add("Object", typeof(string));
            m_objectTable.Columns.Add("Type", typeof(string));
            m_objectTable.Columns.Add("DisplayName", typeof(string));
            m_objectTable.Columns.Add("IsExcludableBlock", typeof(Boolean));
            m_objectTable.Columns.Add("IsInUse", typeof(Boolean));
        }

        public DisplayModeEnum DisplayMode
        {
            get { return m_displayOption; }
            set { m_displayOption = value; }
        }

        public bool ExcludeBlock
        {
            get { return m_excludeBlockWithoutAttr; }
            set { m_excludeBlockWithoutAttr = value; }
        }

        public bool DisplayUsedTypeOnly
        {
            get { return m_displayUsedTypeOnly; }
            set { m_displayUsedTypeOnly = value; }
        }

        public DataTable ObjectTable
        {
            get { return m_objectTable; }
        }

        public Dictionary<string, string> ObjectDisplayNamePair
        {
            get { return m_objectDisplayPair; }
            set { m_objectDisplayPair = value; }
        }

        public List<string> SelectedTypes
        {
            get { return m_selectedTypes; }
            set { m_selectedTypes = value; }
        }

        public bool SelectAllType
        {
            get { return m_selectAllType; }
            set { m_selectAllType = value; }
        }

        public void Reset()
        {
            this.m_displayOption = DisplayModeEnum.All;
            this.m_excludeBlockWithoutAttr = false;
            // DataTable.Clear removes the rows only; the column layout built in the constructor
            // stays.
            this.m_objectTable.Clear();
            this.m_objectDisplayPair.Clear();
            this.m_selectedTypes.Clear();
            m_displayUsedTypeOnly = true;
        }

        /// <summary>
        ///Save the changed display name  
        /// </summary>
        public void SaveChangedDisplayName()
        {

            // Only renamed types are recorded, keyed by GlobalName. For example, a row with Object
            // "Line" and DisplayName "Pipe" adds the entry GlobalName -> "Pipe"; an unchanged row
            // adds nothing.
            this.m_objectDisplayPair.Clear();

            foreach (DataRow row in this.m_objectTable.Rows)
            {
                string strGlobalname = row[globalnameId] as string;
                string strTypeDisplayName = row[displayId] as string;

                string strObjectDisplayName = row[objectId] as string;

                if (strObjectDisplayName != strTypeDisplayName)
                {
                    this.m_objectDisplayPair[strGlobalname] = strTypeDisplayName;
                }
            }

        }

        /// <summary>
        /// Use the saved name mapping 
        /// to set the display name for each object type 
        /// </summary>
        public void LoadChangedDisplayName()
        {

            foreach (DataRow row in this.m_objectTable.Rows)
            {
                string strObject = row[globalnameId] as string;
                // The lookup key here is the GlobalName column. A row whose GlobalName cell is not a
                // string gives a null key, and Dictionary.ContainsKey throws an exception on that.
                if (this.m_objectDisplayPair.ContainsKey(strObject))
                {
                    row[displayId] = this.m_objectDisplayPair[strObject];
                }

            }

        }

        /// <summary>
        /// Exclude block without any attribute
        /// Uncheck the rows of blocks that can be excluded.  
        /// </summary>
        public void ExcludeBlockWithoutAttribute()
        {
            foreach (DataRow row in this.m_objectTable.Rows)
            {
                // The casts need real bool values in both columns; a DBNull cell throws an invalid
                // cast exception.
                if ((Boolean)row[blockId] && (Boolean)row[checkboxId])
                {
                    row[checkboxId] = false;
                }
            }
        }


        /// <summary>
        /// Use data table to save the obejct selection setting
        /// to property SelectedTypes.
        /// </summary>
        private void SaveSelectedObject()
        {
            // This rebuilds the list of type global names from the checked rows; the list is empty
            // when no row is checked.
            m_selectedTypes.Clear();

            foreach (DataRow row in m_objectTable.Rows)
            {
                if ((Boolean)row[ObjectPanelData.checkboxId])
                {
                    m_selectedTypes.Add((string)row[ObjectPanelData.globalnameId]);
                }
            }

        }

        /// <summary>
        /// Use current saving setting to intialize selection in data table,
        /// This matches settings kept in the m_selectedTypes
        /// to update check box to the proper state 
        /// </summary>
        private void LoadSelectedObject()
        {

            foreach (DataRow row in m_objectTable.Rows)
            {
                // Rows whose global name is not in the saved list are unchecked, so the table
                // matches the list exactly.
                if (m_selectedTypes.Contains((string)row[ObjectPanelData.globalnameId]))
                {
                    row[ObjectPanelData.checkboxId] = true;
                }
                else
                {
                    row[ObjectPanelData.checkboxId] = false;
                }
            }
        }

        /// <summary>
        ///Save the committed changes from the panel      
        /// </summary>
        public void SaveCommittedSelection()
        {
            // Only display names are committed here; the type selection is kept in SelectedTypes
            // as it is.
            SaveChangedDisplayName();
        }


        /// <summary>
        ///Load the committed changes to the panel      
        /// </summary>
        public void LoadCommittedSelection()
        {
            // Display names are applied before the check boxes. Both steps only touch rows that
            // are already in the table.
            LoadChangedDisplayName();
            LoadSelectedObject();
        }
    }

    /// <summary>
    /// the class that holds data from property data panel
    /// </summary> 
    public class PropertyPanelData : PanelData
    {
        //column id for data table
        private const int checkboxId = 0;
        private const int globalnameId = 1;
        private const int propertyId = 2;
        private const int displayId = 3;
        private const int categoryId = 4;

        //property
        private DataTable m_propertyTable;
        private Dictionary<string, string> m_propertyDisplayPair;
        private List<string> m_selectedProperties;
        private List<string> m_unSelectedCategories;
        private bool m_selectAllProperty;

        public PropertyPanelData()
        {
            m_propertyTable = new System.Data.DataTable();

            m_propertyDisplayPair = new Dictionary<string, string>();
            m_selectedProperties = new List<string>();
            m_unSelectedCategories = new List<string>();

            m_propertyTable.Columns.Add("CheckBox", typeof(Boolean));
            m_propertyTable.Columns.Add("GlobalName", typeof(string));
            m_propertyTable.Columns.Add("Property", typeof(string));
            m_propertyTable.Columns.Add("DisplayName", typeof(string));
            m_propertyTable.Columns.Add("Category", typeof(string));
            m_propertyTable.Columns.Add("PropType", typeof(string));
        }

        public DataTable PropertyTable
        {
            get { return m_propertyTable; }
        }

        public Dictionary<string, string> PropertyDisplayPair
        {
            get { return m_propertyDisplayPair; }
            set { m_propertyDisplayPair = value; }
        }

        public List<string> SelectedProperties
        {
            get { return m_selectedProperties; }
            set { m_selectedProperties = value; }
        }
        public List<string> UnSelectedCategories
        {
            get { return m_unSelectedCategories; }
            set { m_unSelectedCategories = value; }
        }
        public bool SelectAllProperty
        {
            get { return m_selectAllProperty; }
            set { m_selectAllProperty = value; }
        }

        public void Reset()
        {
            this.m_propertyTable.Clear();
            this.m_propertyDisplayPair.Clear();
            this.m_selectedProperties.Clear();
            this.m_unSelectedCategories.Clear();
        }

        /// <summary>
        ///Select all properties in property table      
        /// </summary>
        public void SelectAll()
        {
            foreach (DataRow row in m_propertyTable.Rows)
            {
                // This sets the check box on every row, including rows that are currently filtered
                // out.
                row[checkboxId] = true;
            }
        }

        /// <summary>
        ///Save the changed display name
        /// </summary>
        public void SaveChangedDisplayName()
        {

            this.m_propertyDisplayPair.Clear();

            foreach (DataRow row in this.m_propertyTable.Rows)
            {
                string strPropertyId = row[globalnameId] as string;
                string strPropName = row[propertyId] as string;
                string strPropDisplayName = row[displayId] as string;

                // Only properties whose display name differs from the property name are stored,
                // keyed by GlobalName.
                if (strPropName != strPropDisplayName)
                {
                    this.m_propertyDisplayPair[strPropertyId] = strPropDisplayName;
                }
            }

        }

        /// <summary>
        ///Load the saved changed display name to the table
        /// </summary>
        public void LoadChangedDisplayName()
        {
            foreach (DataRow row in m_propertyTable.Rows)
            {
                // The lookup key here is the GlobalName column, and a null key throws an exception
                // just as in the object panel.
                string strPropertyId = row[globalnameId] as string;
                if (m_propertyDisplayPair.ContainsKey(strPropertyId))
                {
                    row[displayId] = m_propertyDisplayPair[strPropertyId];
                }

            }
        }

        /// <summary>
        /// Save current selection to SelectedProperties
        /// </summary>
        private void SaveSelectedObject()
        {
            this.m_selectedProperties.Clear();
            foreach (DataRow row in m_propertyTable.Rows)
            {
                if ((Boolean)row[checkboxId])
                {
                    m_selectedProperties.Add(row[globalnameId] as string);
                }
            }
        }

        /// <summary>
        ///Load the saved selected object to teh table
        /// </summary>
        private void LoadSelectedObject()
        {
            foreach (DataRow row in m_propertyTable.Rows)
            {
                if (this.m_selectedProperties.Contains(row[globalnameId] as string))
                {
                    row[checkboxId] = true;
                }
                else
                {
                    row[checkboxId] = false;
                }
                // Marking each row unchanged keeps the restored selection from showing up as
                // pending user edits.
                row.AcceptChanges();
            }
        }

        /// <summary>
        ///Save the committed changes from the tab        
        /// </summary>
        public void SaveCommittedSelection()
        {
            SaveChangedDisplayName();
        }

        /// <summary>
        /// Load the committed changes to the table         
        /// </summary>
        public void LoadCommittedSelection()
        {
            LoadChangedDisplayName();
            LoadSelectedObject();
        }

        /// <summary>
        ///Merge data in the current selection into the table        
        /// </summary>
        public void Merge()
        {
            // Loading mode suspends notifications and constraint checks while many cells change;
            // EndLoadData turns them back on.
            this.m_propertyTable.BeginLoadData();

            foreach (DataRow row in this.m_propertyTable.Rows)
            {
                string strPropertyId = row[globalnameId] as string;

                // Merge only adds checks and names. A row whose property is not selected keeps its
                // current check state.
                if (this.m_selectedProperties.Contains(strPropertyId))
                {
                    row[checkboxId] = true;
                }
                if (this.m_propertyDisplayPair.ContainsKey(strPropertyId))
                {
                    row[displayId] = this.m_propertyDisplayPair[strPropertyId];
                }
            }

            this.m_propertyTable.EndLoadData();
        }
    }

    /// <summary>
    /// the class for refine table style
    /// </summary>
    public class RefinePanelData : PanelData
    {
        private DataTable m_acdbTable;
        private DxReport m_report;

        public RefinePanelData()
        {
        }

        public void Reset()
        {
            m_acdbTable = null;
            m_report = null;
        }

        /// <summary>
        /// The database table 
        /// </summary>
        public DataTable AcDbTable
        {
            get { return m_acdbTable; }
            set { m_acdbTable = value; }
        }

        /// <summary>
        /// Object containing data for current view
        /// </summary>
        public DxReport TableLook
        {
            get { return m_report;}
            set { m_report = value; }
        }

        public void InitDxReport(DataTable dt, List<IDxTypeDescriptor> selectedTypesAndProperties)
        {
            // A null argument is replaced with an empty table or list, so the report is still
            // created.
            if (!DebugUtil.Verify(dt != null))
            {
                dt = new DataTable();
            }

            if (!DebugUtil.Verify(selectedTypesAndProperties != null))
            {
                selectedTypesAndProperties = new List<IDxTypeDescriptor>();
            }

            // The existing report is rebuilt in place rather than replaced, so holders of
            // TableLook keep a valid object.
            if (m_report == null)
            {
                m_report = new DxReport(dt, selectedTypesAndProperties);
            }
            else
            {
                m_report.CreateReport(dt, selectedTypesAndProperties);
            }
        }
    }
       
    /// <summary>
    /// the class for output data panel data
    /// </summary>
    public class OutputPanelData : PanelData
    {

        private bool m_IsExportFile;
        private bool m_IsInsertTable;   //should be false, when file cannot be written   
        private string m_strOutputFileName;
        private AdoOutput.OutputType m_outputType;
         
        public OutputPanelData()
        {
            Reset();
        }

        public void Reset()
        {
            m_IsExportFile = false;
            m_IsInsertTable = false;
            m_strOutputFileName = "";
            // Access is the default output type after every reset.
            m_outputType = AdoOutput.OutputType.Msaccess;
        }

        public bool IsExportFile
        {
            get { return m_IsExportFile; }
            set { m_IsExportFile = value; }
        }

        public bool IsInsertTable
        {
            get { return m_IsInsertTable; }
            set { m_IsInsertTable = value; }
        }

        public string OutputFileName
        {
            get { return m_strOutputFileName; }
            set { m_strOutputFileName = value; }
        }

        public AdoOutput.OutputType OutputType
        {
            get { return m_outputType; }
            set { m_outputType = value; }
        }
    }

    public class AdditionalSettings
    {
        /// Order of deeper to shallower detail to extract
        public enum ExtractSetting
        {
            /// <summary>
            /// The nonzero values are distinct bits, so they can be combined.
            /// </summary>
            None = 0, //Invalid, same as not checking
            Block = 1,
            Xref = 2,
            XrefInBlock = 4
        }

        public enum ExtractScope
        {
            None = 0, //Invalid, same as not checking
            ModelSpace = 1,
            Drawing = 2
        }

        public ExtractSetting m_Setting;

        public ExtractScope m_Scope;

    }
 
    /// <summary>
    /// the class for additional settings button panel data
    /// </summary>
    public class TStylePanelData : PanelData
    {

         private IDxOutputSettings m_outputSettings;
 
        public TStylePanelData()
        {
            // The constructor creates the only default object; after that, Reset edits whatever
            // object OutputSettings currently holds.
            m_outputSettings = new DxOutputSettings();
        }

        public IDxOutputSettings OutputSettings
        {
            get { return m_outputSettings; }
            set { m_outputSettings = value; }
        }

        /// <summary>
        /// This resets the style fields on the current object. When that object came from
        /// extraction settings through Load, those settings change too; the flags and file name are
        /// left as they are.
        /// </summary>
        public void Reset()
        {
            m_outputSettings.DataCellStyle = "";
            m_outputSettings.HeaderCellStyle = "";
            m_outputSettings.ManuallySetupTable = false;
            m_outputSettings.TableStyleName = "";
            m_outputSettings.TableTitle = "";
            m_outputSettings.TitleCellStyle = "";
            m_outputSettings.UsePropertyNameAsColumnHeader = false;
        }
    }
}
