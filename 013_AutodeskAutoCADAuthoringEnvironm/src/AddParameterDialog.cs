/*
 * Lets the user pick block parameter properties to add as new columns, either to a lookup table or
 * to a block properties table, depending on which constructor built the form. Each constructor
 * sets the mode, wires help and calls RefreshParameterList. That method walks every node of the
 * table's evaluation graph inside a read transaction, filters the nodes, and adds one list row per
 * candidate, with an ItemDescription in the row's Tag. When the form closes with OK, the selected
 * rows become LookupColumn objects in Columns (lookup mode) or are copied into ItemDescriptions
 * (properties-table mode), and the bounds, column widths and radio choice are saved. Load restores
 * them from the registry. Properties-table mode also installs a timer-driven column header
 * tooltip.
 */
using System;
using Autodesk.Windows;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using CommonException = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    /// <summary>
    /// This form is used to add a new parameters to a lookup table or to a block properties table.
    /// </summary>
    internal partial class AddParameterDialog : Form
    {
        #region Data

        /// <summary>
        /// Help topic IDs for the controls; the constructors pass them to mHelpProvider so F1 or
        /// the help button opens the matching topic.
        /// </summary>
        private static string HIDC_ADDPARAMDIALOG_PARAMETERLIST = "HIDC_ADDPARAMDIALOG_PARAMETERLIST";
        private static string HIDC_ADDPARAMDIALOG_ADDINPUTPROP = "HIDC_ADDPARAMDIALOG_ADDINPUTPROP";
        private static string HIDC_ADDPARAMDIALOG_ADDOUTPUTPROP = "HIDC_ADDPARAMDIALOG_ADDOUTPUTPROP";
        private static string HIDOK = "HIDOK";
        private static string HIDCANCEL = "HIDCANCEL";
        private static string HIDHELP = "HIDHELP";

        private System.ComponentModel.Container components;
        private Label label1;
        private ListView ParameterList;
        private Button CancelBtn;
        private Button HelpBtn;
        private Button OkBtn;
        private GroupBox groupBox1;
        private RadioButton AddInputPropBtn;
        private ColumnHeader ParameterName;
        private ColumnHeader PropertyName;
        /// <summary>
        /// Created in each constructor after InitializeComponent; HelpBtn_Click and KeyDownForHelp
        /// both go through it.
        /// </summary>
        private Autodesk.AutoCAD.Internal.Forms.HelpProvider mHelpProvider;
        /// <summary>
        /// Serves both as the last segment of the registry key in SaveSettings/RestoreSettings and
        /// as the form's Name in InitializeComponent.
        /// </summary>
        private const string msRegistryKeyName = "AddParameterDialog";
        private RadioButton AddOutputPropBtn;
        /// <summary>
        /// Created on the first column header click and then reused, so repeated clicks on one
        /// column toggle ascending and descending order.
        /// </summary>
        private ListViewItemComparer mListViewItemSorter;
        /// <summary>
        /// Static, so the choice is shared by every instance for the life of the process:
        /// SaveSettings stores 1 when the output radio is checked and 0 otherwise, and both
        /// constructors read it to preselect that radio.
        /// </summary>
        private static int mnLastSel = 0;

        /// <summary>
        /// this member variable is a container of the columns that are going to be added.
        /// </summary>
        private LookupColumnCollection mColumns;

        /// <summary>
        /// Filled only when the form closes with OK in properties-table mode; it stays null after
        /// Cancel and in lookup mode.
        /// </summary>
        private ItemDescription[] mItems = null;

        /// <summary>
        /// this member variable is the lookup table
        /// </summary>
        private LookupTable mLookupTable;

        /// <summary>
        /// this member variable holds the block properties table
        /// </summary>
        private BlockPropertiesTable mBlockTable = null;

        /// <summary>
        /// Fixed by the constructor; it picks the refresh routine and the branch the Closing
        /// handler uses to build its result.
        /// </summary>
        readonly bool mForLookupTable = false;

        #endregion

        #region Construction

        /// <summary>
        /// Constructor. This form is used to add a new parameters to a lookup table.
        /// </summary>
        /// <param name="lookupTable">The lookup table.</param>
        public AddParameterDialog(LookupTable lookupTable)
        {
            // Lookup mode: the lookup action id in this table leads to the graph whose nodes are
            // listed.
            mLookupTable = lookupTable;
            mForLookupTable = true;

            // Must run first, because the controls that the help provider, radios and list calls
            // below touch are created here.
            InitializeComponent();

            // Setup context-sensitive help
            mHelpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            mHelpProvider.HelpTopic = "AddParameterPropertiesDialog";
            mHelpProvider.Add(ParameterList, HIDC_ADDPARAMDIALOG_PARAMETERLIST);
            mHelpProvider.Add(AddInputPropBtn, HIDC_ADDPARAMDIALOG_ADDINPUTPROP);
            mHelpProvider.Add(AddOutputPropBtn, HIDC_ADDPARAMDIALOG_ADDOUTPUTPROP);
            mHelpProvider.Add(OkBtn, HIDOK);
            mHelpProvider.Add(CancelBtn, HIDCANCEL);
            mHelpProvider.Add(HelpBtn, HIDHELP);

            // Setting Checked raises the radios' CheckedChanged handlers, which refresh the list.
            // The explicit refresh below still fills the list when mnLastSel is 0 and no event
            // fires.
            if (mnLastSel != 0)
                AddOutputPropBtn.Checked = true;

            RefreshParameterList();
            OkBtn.Enabled = (ParameterList.SelectedItems.Count > 0);
        }

        /// <summary>
        /// Constructor. This form is used to add a new parameters to a block properties table.
        /// </summary>
        /// <param name="blockTable">The block properties table.</param>
        public AddParameterDialog(BlockPropertiesTable blockTable)
        {
            // Properties-table mode: the table's own OwnerId gives the graph, and the input/output
            // choice does not apply.
            mBlockTable = blockTable;
            mForLookupTable = false;

            InitializeComponent();

            // Setup context-sensitive help
            mHelpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            mHelpProvider.HelpTopic = "AddParameterPropertiesDialog";
            mHelpProvider.Add(ParameterList, HIDC_ADDPARAMDIALOG_PARAMETERLIST);
            mHelpProvider.Add(OkBtn, HIDOK);
            mHelpProvider.Add(CancelBtn, HIDCANCEL);
            mHelpProvider.Add(HelpBtn, HIDHELP);

            // Only this mode gets the header tooltip; the helper also creates the components
            // container that Dispose cleans up.
            InitializeColumnHeaderToolTip();

            // Hiding the unnecessary radio buttons
            if (mnLastSel != 0)
                AddOutputPropBtn.Checked = true; 

            // Hides the radio group and stretches the list down to the group's former bottom. For
            // example, a list bottom of 220 and a group bottom of 300 add 80 pixels of height.
            groupBox1.Visible = false;
            AddInputPropBtn.Visible = false;
            AddOutputPropBtn.Visible = false;
            ParameterList.Height += groupBox1.Bottom - ParameterList.Bottom;

            RefreshParameterList();
            OkBtn.Enabled = (ParameterList.SelectedItems.Count > 0);
        }

        /// <summary>
        /// Clean up any resources being used
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components is only non-null once InitializeColumnHeaderToolTip has created it;
            // disposing it also disposes the tooltip timer registered with it.
            if (disposing && components != null)
                components.Dispose();

            base.Dispose(disposing);
        }

        private void RefreshParameterList()
        {
            // Single entry point used by the constructors and both radio handlers; the mode flag
            // picks the graph walk.
            if (mForLookupTable)
                RefreshParameterListForLookupTable();
            else
                RefreshParameterListForPropertiesTable();
        }

        /// <summary>
        /// populates the list of parameters
        /// </summary>
        private void RefreshParameterListForLookupTable()
        {
            // Clearing first makes each refresh a full rebuild, so toggling the radios never
            // leaves stale or duplicate rows.
            ParameterList.Items.Clear();

            // True when the AddOutputPropBtn radio is checked. In that state only nodes whose
            // exact type is BlockLookupParameter are listed. Otherwise only other input parameter
            // types are listed, and the nested check below applies.
            bool bForInputParams = AddOutputPropBtn.Checked;

            Type inputParamType = typeof(BlockLookupParameter);

            // populate the list view with the block graph parameters
            BlockLookupAction thisAction = null;
            // Started outside the try and disposed in finally, so the transaction ends even if a
            // cast or GetNode call below throws.
            Transaction trans = mLookupTable.LookupActionId.Database.TransactionManager.StartTransaction();
            try
            {
                // Current action
                thisAction = (BlockLookupAction)trans.GetObject(mLookupTable.LookupActionId, OpenMode.ForRead);
                // The lookup action belongs to an evaluation graph, and every parameter that could
                // feed a column is a node of that graph.
                EvalGraph graph = (EvalGraph)trans.GetObject(thisAction.OwnerId, OpenMode.ForRead);

                // Get the graph's node list as we need to check if a parameter is using another to avoid duplicate tables
                System.Array nodes = graph.GetAllNodes();

                // Graph nodes are addressed by uint node IDs; each ID is also stored in the row's
                // ItemDescription and later used to build the LookupColumn.
                foreach (uint nodeId in nodes)
                {
                    // Get the parameter
                    using (DBObject dbObj = graph.GetNode(nodeId, OpenMode.ForRead, trans))
                    {
                        BlockParameter parameter = dbObj as BlockParameter;
                        if (parameter == null)
                            continue;

                        // Check that it is an input parameter
                        bool bInput = (AcAeNetServices.GetBlockParameterType(parameter) & AcAeNetServices.BlockParameterType.Input) == AcAeNetServices.BlockParameterType.Input;
                        if (!bInput)
                            continue;

                        // Skip the params of the wrong type
                        if ((bForInputParams && dbObj.GetType() != inputParamType) ||
                            (!bForInputParams && dbObj.GetType() == inputParamType))
                            continue;

                        // keep a list of parameter actions that can still be added to the lookup table
                        if (bForInputParams)
                        {
                            // Initialise the flag
                            bool bParamHasActions = false;

                            // Check among all the existing ones if one is using it (then do not add the param)
                            foreach (uint nodeId2 in nodes)
                            {
                                // A node is never compared with itself.
                                if (nodeId == nodeId2)
                                    continue;

                                using (DBObject dbObj2 = graph.GetNode(nodeId2, OpenMode.ForRead, trans))
                                {
                                    // Skip those that don't have actions input params (i.e. not lookup tables)
                                    if ((dbObj2.Id == mLookupTable.LookupActionId) || ((dbObj2 as BlockLookupAction) == null) ||
                                        (dbObj2.Id == mLookupTable.LookupActionId))
                                        continue;

                                    // Get the lookup table
                                    BlockLookupAction action = ((BlockLookupAction)dbObj2);

                                    Array nodeIndices = null;
                                    LookupColumnDescriptorCollection duplicates = null;
                                    // GetLookupTable fills both ref arguments; only the column
                                    // descriptor collection is used, and it is matched on
                                    // ConnectableId.
                                    action.GetLookupTable(ref nodeIndices, ref duplicates);

                                    // Check the parameter for a match
                                    foreach (LookupColumnDescriptor col in duplicates)
                                    {
                                        if (col.ConnectableId != nodeId)
                                            continue;

                                        // One matching column in any other lookup action is
                                        // enough; the inner break and the outer check at the next
                                        // step stop both loops.
                                        bParamHasActions = true;
                                        break;
                                    }
                                }

                                // Leaves the scan of other nodes as soon as a match is found, and
                                // the parameter is then skipped.
                                if (bParamHasActions)
                                    break;
                            }

                            // A param with an action was found so don't add the param to the list
                            if (bParamHasActions)
                                continue;
                        }

                        // Add a list item for each param property description
                        foreach (BlockParameterPropertyDescriptor desc in parameter.PropertyDescription)
                        {
                            // The connection name identifies the property for ContainsColumn. An
                            // empty name means the property cannot be connected, and it is
                            // skipped.
                            string sName = parameter.GetPropertyConnectionName(desc.PropertyName);

                            // Skip properties already in the lookup or without a connection name
                            if (mLookupTable.ContainsColumn(nodeId, sName) || sName == "")
                                continue;

                            // Initialise the param name
                            string ParamName;

                            // Output parameter, so may not be able to use it
                            if (!bForInputParams)
                            {
                                // Initialise the flag
                                bool bInputCompatible = false;

                                // Check among all the nodes
                                foreach (uint nodeId2 in nodes)
                                {
                                    if (nodeId == nodeId2)
                                        continue;

                                    // Check the existing ones
                                    using (DBObject dbObj2 = graph.GetNode(nodeId2, OpenMode.ForRead, trans))
                                    {
                                        BlockPropertiesTable propTable = dbObj2 as BlockPropertiesTable;
                                        if (propTable == null)
                                            continue;

                                        // Matching here uses desc.PropertyName and the object id,
                                        // while the lookup check above uses the node id and the
                                        // connection name.
                                        if (propTable.Columns.ContainsColumn(dbObj.Id, desc.PropertyName))
                                            bInputCompatible = true;
                                    }

                                    // This param is already in use, so check the next param's propert descriptors
                                    if (bInputCompatible)
                                        break;
                                }

                                // This param is already in use, so check the next param's propert descriptors
                                if (bInputCompatible)
                                    continue;
                            }

                            // Only 16-bit integer, 32-bit integer, real and text properties can
                            // become columns; any other DWG data type is skipped.
                            DwgDataType propType = (DwgDataType)desc.PropertyType;
                            if (propType != DwgDataType.DwgInt16 &&
                                propType != DwgDataType.DwgInt32 &&
                                propType != DwgDataType.DwgReal &&
                                propType != DwgDataType.DwgText)
                                continue;

                            // Unnamed parameters get a visible placeholder so their row's second
                            // column is never blank.
                            ParamName = parameter.Name;
                            if (ParamName == "")
                                ParamName = "<ParamName>";

                            // Create
                            ListViewItem item = new ListViewItem(desc.PropertyName != "" ? desc.PropertyName : sName);
                            item.SubItems.Add(ParamName);

                            // Items info.
                            ItemDescription itemDesc = new ItemDescription();
                            itemDesc.mNodeId = nodeId;
                            itemDesc.msParamName = ParamName;
                            itemDesc.mPropDesc = desc;
                            itemDesc.mObjId = dbObj.Id;
                            item.Tag = itemDesc;
                            ParameterList.Items.Add(item);
                        }
                    }
                }

                // Only reads happened, so the commit just ends the transaction normally before it
                // is disposed.
                trans.Commit();
            }
            finally
            {
                if (trans != null)
                    trans.Dispose();
            }

            // Select the first item and set the focus to the list
            if (ParameterList.Items.Count > 0)
            {
                // Preselecting the first row enables OK at once whenever at least one candidate
                // exists.
                ParameterList.Items[0].Selected = true;
                ParameterList.Focus();
            }

            // With an empty list nothing is selected, so OK stays disabled.
            OkBtn.Enabled = (ParameterList.SelectedItems.Count > 0);
        }

        /// <summary>
        /// populates the list with the block graph's input parameters that the properties table
        /// has no column of yet and that no lookup table sets
        /// </summary>
        private void RefreshParameterListForPropertiesTable()
        {
            // Rebuilt from scratch on each call, as in lookup mode.
            ParameterList.Items.Clear();

            // The using block disposes the transaction even when a node read throws.
            using (Transaction trans = mBlockTable.Database.TransactionManager.StartTransaction())
            {
                // The properties table is itself a graph node, so its OwnerId is the graph to
                // walk.
                EvalGraph graph = (EvalGraph)trans.GetObject(mBlockTable.OwnerId, OpenMode.ForRead);
                System.Array nodes = graph.GetAllNodes();
                foreach (uint nodeId in nodes)
                {
                    using (DBObject dbObj = graph.GetNode(nodeId, OpenMode.ForRead, trans))
                    {
                        BlockParameter parameter = dbObj as BlockParameter;
                        // Only the first property descriptor is used below, so parameters with
                        // none are skipped before indexing [0].
                        if (parameter == null || parameter.PropertyDescription.Length == 0)
                            continue;
                        // Same Input bit test as the lookup walk: the parameter is kept only if
                        // its type includes Input.
                        if ((AcAeNetServices.GetBlockParameterType(parameter) & AcAeNetServices.BlockParameterType.Input) != AcAeNetServices.BlockParameterType.Input)
                            continue;
                        // Skip parameters already in the table and those set by a lookup table
                        BlockParameterPropertyDescriptor desc = parameter.PropertyDescription[0];
                        // A parameter is left out if the table already has a column for its first
                        // property, or if another lookup table with outputs references its node.
                        if (mBlockTable.Columns.ContainsColumn(dbObj.Id, desc.PropertyName) || IsUsedInAnyLookupTable(graph, nodes, nodeId, trans))
                            continue;

                        // Here the first column shows the parameter name and the second its
                        // localized type name from GetBlockParameterTypeName.
                        ListViewItem item = new ListViewItem(parameter.Name);
                        item.SubItems.Add(GetBlockParameterTypeName(parameter));
                        ItemDescription itemDesc = new ItemDescription();
                        itemDesc.mNodeId = nodeId;
                        itemDesc.msParamName = parameter.Name;
                        itemDesc.mPropDesc = desc;
                        itemDesc.mObjId = dbObj.Id;
                        item.Tag = itemDesc;
                        ParameterList.Items.Add(item);
                    }
                }
                // Read-only work; the commit only closes the transaction cleanly.
                trans.Commit();
            }

            if (ParameterList.Items.Count > 0)
            {
                ParameterList.Items[0].Selected = true;
                ParameterList.Focus();
            }
            OkBtn.Enabled = (ParameterList.SelectedItems.Count > 0);
        }

        /// <summary>
        /// Returns the block parameter type name (from the parameter or user)
        /// </summary>
        string GetBlockParameterTypeName(BlockParameter parameter)
        {
            // Initialise the result
            string sParamName = null;

            // Get the full param name
            AcAeNetServices.BlockParameterType iParamType = AcAeNetServices.GetBlockParameterType(parameter);
            // Visibility-flagged parameters take their label from a resource keyed by
            // "BlockParameterType." plus the enum value's ToString text.
            if ((iParamType & AcAeNetServices.BlockParameterType.Visibility) != 0)
            {
                // Get the block parameter name
                sParamName = LocalResources.GetString("BlockParameterType." + iParamType.ToString());
            }
            else
            {
                // Check for custom parameter
                AcAeNetServices.UserParameterType iUserType = AcAeNetServices.GetUserParameterType(parameter);
                // Custom user parameters have no resource label, so they fall through to the
                // parameter's own name.
                if (iUserType != AcAeNetServices.UserParameterType.Custom)
                {
                    // Get the user parameter name
                    sParamName = LocalResources.GetString("UserParameterType." + iUserType.ToString());
                }
            }

            // No param name found
            if (string.IsNullOrEmpty(sParamName))
                return parameter.Name;

            // Return the param name 
            return sParamName;
        }

        /// <summary>
        /// Checks if the property is display as an input in other lookups tables
        /// </summary>
        static bool IsUsedInAnyLookupTable(EvalGraph graph, Array nodes, uint nodeId, Transaction trans)
        {
            // Check all the nodes
            foreach (uint nodeId2 in nodes)
            {
                // Skip previous selected ones
                if (nodeId == nodeId2)
                    continue;

                // Check the existing ones
                using (DBObject dbObj = graph.GetNode(nodeId2, OpenMode.ForRead, trans))
                {
                    // Only lookup action nodes can reference the parameter; all other nodes are
                    // ignored.
                    BlockLookupAction lookupAction = dbObj as BlockLookupAction;
                    if (lookupAction == null)
                        continue;

                    // Get the lookup data
                    Array nodeIndices = null;
                    LookupColumnDescriptorCollection outputColumns = null;
                    // GetLookupTable fills both ref arguments; the descriptor collection is
                    // scanned twice, once for outputs and once for references.
                    lookupAction.GetLookupTable(ref nodeIndices, ref outputColumns);

                    // Roll on if there are no outputs
                    bool bHasOutput = false;
                    // A lookup action with no output column does not count as using the parameter,
                    // so it is skipped.
                    foreach (LookupColumnDescriptor col in outputColumns)
                    {
                        if (col.IsOutputColumn)
                        {
                            bHasOutput = true;
                            break;
                        }
                    }
                    // With at least one output column, the next loop matches every column of that
                    // action against nodeId, not only the output ones.
                    if (!bHasOutput)
                        continue;

                    // Check for a match
                    foreach (LookupColumnDescriptor col in outputColumns)
                    {
                        // ConnectableId is compared with the graph node id of the parameter being
                        // tested.
                        if (col.ConnectableId != nodeId)
                            continue;

                        return true;
                    }
                }
            }

            // No other lookup action with outputs references the node.
            return false;
        }
        #endregion

        #region Settings

        /// <summary>
        /// Save the form's settings (position)
        /// </summary>
        private void SaveSettings()
        {
            // Only SecurityException is caught, and it is rethrown unchanged; any other failure
            // also reaches the caller, here the Closing handler.
            try
            {
                // Builds "<profile key>\<Dialogs>\AddParameterDialog" under HKEY_CURRENT_USER;
                // RestoreSettings builds the same path.
                string sRegKey = Util.GetProfileKey();
                sRegKey += "\\";
                sRegKey += RegistryKeys.Dialogs;
                sRegKey += "\\";
                sRegKey += msRegistryKeyName;

                // CreateSubKey opens the key, creating it on the first save.
                RegistryKey key = Registry.CurrentUser.CreateSubKey(sRegKey);

                // Stored as "Left,Top,Width,Height", for example "100,200,420,310";
                // RestoreSettings expects exactly four comma-separated integers.
                string sRect = String.Format("{0},{1},{2},{3}",
                    DesktopBounds.Left, DesktopBounds.Top, DesktopBounds.Width, DesktopBounds.Height);

                // Save Position
                key.SetValue(RegistryKeys.DialogRectangle, sRect);

                // Save the column widths for the list (as this may have changed when this dialog was shown)
                key.SetValue(RegistryKeys.ColumnWidths, GetColumnWidths());

                // Stored only here, so the radio choice is remembered only after an OK close.
                mnLastSel = AddOutputPropBtn.Checked ? 1 : 0;
            }
            catch (System.Security.SecurityException)
            {
                throw;
            }
        }
        /// <summary>
        /// Restores the form's bounds.
        /// </summary>
        private void RestoreSettings()
        {
            // As in SaveSettings, only SecurityException is caught and rethrown; parse errors also
            // propagate.
            try
            {
                string sRegKey = Util.GetProfileKey();
                sRegKey += "\\";
                sRegKey += RegistryKeys.Dialogs;
                sRegKey += "\\";
                sRegKey += msRegistryKeyName;

                // OpenSubKey returns null when nothing has been saved yet, and the designer layout
                // is then kept.
                RegistryKey key = Registry.CurrentUser.OpenSubKey(sRegKey);

                if (key == null)
                    return;

                // Restore the position of the dialog
                string sRectangle = (string)key.GetValue(RegistryKeys.DialogRectangle, "");
                // Any part count other than four is ignored. A non-numeric part makes
                // Convert.ToInt32 throw a FormatException out of this method.
                if (sRectangle != null && sRectangle != "")
                {
                    String[] rectValues = sRectangle.Split(',');
                    if (rectValues.Length == 4)
                        DesktopBounds = new Rectangle(Convert.ToInt32(rectValues[0]), Convert.ToInt32(rectValues[1]), Convert.ToInt32(rectValues[2]), Convert.ToInt32(rectValues[3]));
                }

                // Restore the column widths
                string sWidths = (string)key.GetValue(RegistryKeys.ColumnWidths, "");
                // The "" default covers a missing value, so SetColumnWidths is only called when
                // widths were saved.
                if (sWidths.Length > 0)
                    SetColumnWidths(sWidths);
            }
            catch (System.Security.SecurityException)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the column widths in a comma delimited string.
        /// The width for column 0 is first, and so on - 0.-, 1.-, 2.- etc.
        /// Note that this method assumes that the ListView control has already been created
        /// </summary>
        public string GetColumnWidths()
        {
            // Check for no headers
            if (ParameterList.Columns.Count < 1)
                return "";

            // Loop through the columns and append each width to the final string
            string sWidths = "";
            // Widths are written in Columns order, PropertyName then ParameterName; widths 120 and
            // 80 give "120,80".
            foreach (ColumnHeader ch in ParameterList.Columns)
            {
                // Add a delimiter on all but the first column width
                if (sWidths.Length > 0)
                    sWidths += ",";
                sWidths += ch.Width.ToString();
            }
            return sWidths;
        }

        /// <summary>
        /// Sets the column widths from a comma delimited string
        /// </summary>
        public void SetColumnWidths(string sWidths)
        {
            // No columns or an empty string leaves all widths unchanged.
            if (ParameterList.Columns.Count < 1 || sWidths.Length < 1)
                return;

            // Get an array of width strings
            string[] aWidths = sWidths.Split(',');

            // Set the widths for each individual column
            int idx = 0;
            // Entries are applied by position. Fewer entries than columns stop early, an empty
            // entry such as the second one in "150," keeps that column's width, and extra entries
            // are ignored.
            foreach (ColumnHeader ch in ParameterList.Columns)
            {
                if (idx >= aWidths.Length)
                    return;
                string sWidth = aWidths[idx++];
                if (sWidth.Length < 1)
                    continue;
                ch.Width = Convert.ToInt32(sWidth);
            }
        }
        #endregion

        #region EventHandler

        /// <summary>
        /// Runs after the constructor, so saved bounds and widths override the designer values.
        /// </summary>
        private void AddParameterDialog_Load(object sender, EventArgs e)
        {
            RestoreSettings();
        }

        /// <summary>
        /// Switching radios changes Checked on both buttons, so the list can be rebuilt once by
        /// each handler.
        /// </summary>
        private void AddInputPropBtn_CheckedChanged(object sender, EventArgs e)
        {
            RefreshParameterList();
        }

        private void AddOutputPropBtn_CheckedChanged(object sender, EventArgs e)
        {
            RefreshParameterList();
        }

        #endregion

        #region Properties
        /// <summary>
        /// get the new columns
        /// </summary>
        public LookupColumnCollection Columns
        {
            // Null until the form closes with OK in lookup mode; callers should read it only after
            // such a close.
            get
            {
                return mColumns;
            }
        }

        public ItemDescription[] ItemDescriptions
        {
            get
            {
                // Set only by the properties-table branch of the Closing handler.
                return mItems;
            }
        }

        #endregion

        #region UI event handler

        private void ParameterList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Keeps OK usable only while at least one row is selected.
            OkBtn.Enabled = (ParameterList.SelectedItems.Count > 0);
        }

        private void HelpBtn_Click(object sender, EventArgs e)
        {
            // Opens the AddParameterPropertiesDialog topic, or the control-specific topic
            // registered in the constructor.
            mHelpProvider.InvokeHelp();
        }

        private void ParameterList_DoubleClick(object sender, EventArgs e)
        {
            // Double-clicking a row acts like OK: Close raises Closing, which builds the result
            // from the current selection.
            if (ParameterList.SelectedItems.Count > 0)
            {
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        /// <summary>
        /// Handle column sorting.
        /// </summary>
        private void ParameterList_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // Create the item comparer object (for the first time only)
            if (mListViewItemSorter == null)
                mListViewItemSorter = new ListViewItemComparer();

            // Determine if clicked column is already the column that is being sorted
            if (mListViewItemSorter.ColumnIndex == e.Column
                && mListViewItemSorter.SortOrder == SortOrder.Ascending)
                mListViewItemSorter.SortOrder = SortOrder.Descending;
            else
                mListViewItemSorter.SortOrder = SortOrder.Ascending;

            // Set the column number that is to be sorted
            mListViewItemSorter.ColumnIndex = e.Column;

            // Assign the new sorter to the ListView
            if (ParameterList.ListViewItemSorter == null)
                ParameterList.ListViewItemSorter = mListViewItemSorter;
            else
                ParameterList.Sort();
        }

        /// <summary>
        /// OkBtn has DialogResult OK and is the AcceptButton, so both it and Enter reach this
        /// branch, as does a double-click.
        /// </summary>
        private void AddParameterDialog_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (DialogResult == DialogResult.OK)
            {
                // Ensure that a node has been selected
                if (ParameterList.SelectedItems.Count < 1)
                    return;

                // In lookup mode each selected row becomes a LookupColumn. The radio state tells
                // the LookupColumn constructor which kind of column it is.
                if (mForLookupTable)
                {
                    bool bForInputParams = AddOutputPropBtn.Checked;
                    // A new collection on each OK close, so Columns holds only this dialog
                    // session's choices.
                    mColumns = new LookupColumnCollection();

                    // Construct the new descriptors from the items selected
                    foreach (object obj in ParameterList.SelectedItems)
                    {
                        ListViewItem item = (ListViewItem)obj;

                        // Every row's Tag was set to an ItemDescription during the refresh, so the
                        // cast holds for all list items.
                        ItemDescription itemData = (ItemDescription)item.Tag;
                        LookupColumn descriptor =
                            new LookupColumn(itemData.mNodeId, itemData.mPropDesc, bForInputParams, mLookupTable.LookupActionId);

                        // Add to the new columns
                        mColumns.Add(descriptor);
                    }
                }
                else
                {
                    // SelectedIndices and SelectedItems have the same count; the structs are
                    // copied into a new array in selection order.
                    mItems = new ItemDescription[ParameterList.SelectedIndices.Count];
                    for (int idx = 0; idx < mItems.Length; idx++)
                        mItems[idx] = (ItemDescription)(ParameterList.SelectedItems[idx].Tag);
                }

                // Save the state of the dialog
                SaveSettings();
            }
        }

        #endregion

        #region Generated Code

        /// <summary>
        /// Builds the controls from the form's resources. It sets the column order (PropertyName
        /// before ParameterName), checks the input radio by default and gives OK and Cancel their
        /// DialogResult values. It also attaches F1 handling to the list, the buttons and the
        /// radios, along with the Load and Closing handlers.
        /// </summary>
        private void InitializeComponent()
        {
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AddParameterDialog));
            this.label1 = new System.Windows.Forms.Label();
            this.ParameterList = new System.Windows.Forms.ListView();
            this.ParameterName = new System.Windows.Forms.ColumnHeader();
            this.PropertyName = new System.Windows.Forms.ColumnHeader();
            this.OkBtn = new System.Windows.Forms.Button();
            this.CancelBtn = new System.Windows.Forms.Button();
            this.HelpBtn = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.AddOutputPropBtn = new System.Windows.Forms.RadioButton();
            this.AddInputPropBtn = new System.Windows.Forms.RadioButton();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AccessibleDescription = resources.GetString("label1.AccessibleDescription");
            this.label1.AccessibleName = resources.GetString("label1.AccessibleName");
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label1.Anchor")));
            this.label1.AutoSize = ((bool)(resources.GetObject("label1.AutoSize")));
            this.label1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label1.Dock")));
            this.label1.Enabled = ((bool)(resources.GetObject("label1.Enabled")));
            this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label1.Font = ((System.Drawing.Font)(resources.GetObject("label1.Font")));
            this.label1.Image = ((System.Drawing.Image)(resources.GetObject("label1.Image")));
            this.label1.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.ImageAlign")));
            this.label1.ImageIndex = ((int)(resources.GetObject("label1.ImageIndex")));
            this.label1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label1.ImeMode")));
            this.label1.Location = ((System.Drawing.Point)(resources.GetObject("label1.Location")));
            this.label1.Name = "label1";
            this.label1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label1.RightToLeft")));
            this.label1.Size = ((System.Drawing.Size)(resources.GetObject("label1.Size")));
            this.label1.TabIndex = ((int)(resources.GetObject("label1.TabIndex")));
            this.label1.Text = resources.GetString("label1.Text");
            this.label1.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.TextAlign")));
            this.label1.Visible = ((bool)(resources.GetObject("label1.Visible")));
            // 
            // ParameterList
            // 
            this.ParameterList.AccessibleDescription = resources.GetString("ParameterList.AccessibleDescription");
            this.ParameterList.AccessibleName = resources.GetString("ParameterList.AccessibleName");
            this.ParameterList.Alignment = ((System.Windows.Forms.ListViewAlignment)(resources.GetObject("ParameterList.Alignment")));
            this.ParameterList.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("ParameterList.Anchor")));
            this.ParameterList.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("ParameterList.BackgroundImage")));
            this.ParameterList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.PropertyName,
            this.ParameterName});
            this.ParameterList.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("ParameterList.Dock")));
            this.ParameterList.Enabled = ((bool)(resources.GetObject("ParameterList.Enabled")));
            this.ParameterList.Font = ((System.Drawing.Font)(resources.GetObject("ParameterList.Font")));
            this.ParameterList.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("ParameterList.ImeMode")));
            this.ParameterList.LabelWrap = ((bool)(resources.GetObject("ParameterList.LabelWrap")));
            this.ParameterList.Location = ((System.Drawing.Point)(resources.GetObject("ParameterList.Location")));
            this.ParameterList.Name = "ParameterList";
            this.ParameterList.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("ParameterList.RightToLeft")));
            this.ParameterList.Size = ((System.Drawing.Size)(resources.GetObject("ParameterList.Size")));
            this.ParameterList.TabIndex = ((int)(resources.GetObject("ParameterList.TabIndex")));
            this.ParameterList.Text = resources.GetString("ParameterList.Text");
            this.ParameterList.View = System.Windows.Forms.View.Details;
            this.ParameterList.Visible = ((bool)(resources.GetObject("ParameterList.Visible")));
            this.ParameterList.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
            this.ParameterList.DoubleClick += new System.EventHandler(this.ParameterList_DoubleClick);
            this.ParameterList.SelectedIndexChanged += new System.EventHandler(this.ParameterList_SelectedIndexChanged);
            this.ParameterList.FullRowSelect = ((bool)(resources.GetObject("ParameterList.FullRowSelect")));
            this.ParameterList.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.ParameterList_ColumnClick);
            // 
            // ParameterName
            // 
            this.ParameterName.Text = resources.GetString("ParameterName.Text");
            this.ParameterName.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("ParameterName.TextAlign")));
            this.ParameterName.Width = ((int)(resources.GetObject("ParameterName.Width")));
            // 
            // PropertyName
            // 
            this.PropertyName.Text = resources.GetString("PropertyName.Text");
            this.PropertyName.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("PropertyName.TextAlign")));
            this.PropertyName.Width = ((int)(resources.GetObject("PropertyName.Width")));
            // 
            // OkBtn
            // 
            this.OkBtn.AccessibleDescription = resources.GetString("OkBtn.AccessibleDescription");
            this.OkBtn.AccessibleName = resources.GetString("OkBtn.AccessibleName");
            this.OkBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("OkBtn.Anchor")));
            this.OkBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("OkBtn.BackgroundImage")));
            this.OkBtn.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.OkBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("OkBtn.Dock")));
            this.OkBtn.Enabled = ((bool)(resources.GetObject("OkBtn.Enabled")));
            this.OkBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("OkBtn.FlatStyle")));
            this.OkBtn.Font = ((System.Drawing.Font)(resources.GetObject("OkBtn.Font")));
            this.OkBtn.Image = ((System.Drawing.Image)(resources.GetObject("OkBtn.Image")));
            this.OkBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("OkBtn.ImageAlign")));
            this.OkBtn.ImageIndex = ((int)(resources.GetObject("OkBtn.ImageIndex")));
            this.OkBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("OkBtn.ImeMode")));
            this.OkBtn.Location = ((System.Drawing.Point)(resources.GetObject("OkBtn.Location")));
            this.OkBtn.Name = "OkBtn";
            this.OkBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("OkBtn.RightToLeft")));
            this.OkBtn.Size = ((System.Drawing.Size)(resources.GetObject("OkBtn.Size")));
            this.OkBtn.TabIndex = ((int)(resources.GetObject("OkBtn.TabIndex")));
            this.OkBtn.Text = resources.GetString("OkBtn.Text");
            this.OkBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("OkBtn.TextAlign")));
            this.OkBtn.Visible = ((bool)(resources.GetObject("OkBtn.Visible")));
            this.OkBtn.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
            // 
            // CancelBtn
            // 
            this.CancelBtn.AccessibleDescription = resources.GetString("CancelBtn.AccessibleDescription");
            this.CancelBtn.AccessibleName = resources.GetString("CancelBtn.AccessibleName");
            this.CancelBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("CancelBtn.Anchor")));
            this.CancelBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("CancelBtn.BackgroundImage")));
            this.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.CancelBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("CancelBtn.Dock")));
            this.CancelBtn.Enabled = ((bool)(resources.GetObject("CancelBtn.Enabled")));
            this.CancelBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("CancelBtn.FlatStyle")));
            this.CancelBtn.Font = ((System.Drawing.Font)(resources.GetObject("CancelBtn.Font")));
            this.CancelBtn.Image = ((System.Drawing.Image)(resources.GetObject("CancelBtn.Image")));
            this.CancelBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("CancelBtn.ImageAlign")));
            this.CancelBtn.ImageIndex = ((int)(resources.GetObject("CancelBtn.ImageIndex")));
            this.CancelBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("CancelBtn.ImeMode")));
            this.CancelBtn.Location = ((System.Drawing.Point)(resources.GetObject("CancelBtn.Location")));
            this.CancelBtn.Name = "CancelBtn";
            this.CancelBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("CancelBtn.RightToLeft")));
            this.CancelBtn.Size = ((System.Drawing.Size)(resources.GetObject("CancelBtn.Size")));
            this.CancelBtn.TabIndex = ((int)(resources.GetObject("CancelBtn.TabIndex")));
            this.CancelBtn.Text = resources.GetString("CancelBtn.Text");
            this.CancelBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("CancelBtn.TextAlign")));
            this.CancelBtn.Visible = ((bool)(resources.GetObject("CancelBtn.Visible")));
            this.CancelBtn.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
            // 
            // HelpBtn
            // 
            this.HelpBtn.AccessibleDescription = resources.GetString("HelpBtn.AccessibleDescription");
            this.HelpBtn.AccessibleName = resources.GetString("HelpBtn.AccessibleName");
            this.HelpBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("HelpBtn.Anchor")));
            this.HelpBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("HelpBtn.BackgroundImage")));
            this.HelpBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("HelpBtn.Dock")));
            this.HelpBtn.Enabled = ((bool)(resources.GetObject("HelpBtn.Enabled")));
            this.HelpBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("HelpBtn.FlatStyle")));
            this.HelpBtn.Font = ((System.Drawing.Font)(resources.GetObject("HelpBtn.Font")));
            this.HelpBtn.Image = ((System.Drawing.Image)(resources.GetObject("HelpBtn.Image")));
            this.HelpBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("HelpBtn.ImageAlign")));
            this.HelpBtn.ImageIndex = ((int)(resources.GetObject("HelpBtn.ImageIndex")));
            this.HelpBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("HelpBtn.ImeMode")));
            this.HelpBtn.Location = ((System.Drawing.Point)(resources.GetObject("HelpBtn.Location")));
            this.HelpBtn.Name = "HelpBtn";
            this.HelpBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("HelpBtn.RightToLeft")));
            this.HelpBtn.Size = ((System.Drawing.Size)(resources.GetObject("HelpBtn.Size")));
            this.HelpBtn.TabIndex = ((int)(resources.GetObject("HelpBtn.TabIndex")));
            this.HelpBtn.Text = resources.GetString("HelpBtn.Text");
            this.HelpBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("HelpBtn.TextAlign")));
            this.HelpBtn.Visible = ((bool)(resources.GetObject("HelpBtn.Visible")));
            this.HelpBtn.Click += new System.EventHandler(this.HelpBtn_Click);
            this.HelpBtn.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
            // 
            // groupBox1
            // 
            this.groupBox1.AccessibleDescription = resources.GetString("groupBox1.AccessibleDescription");
            this.groupBox1.AccessibleName = resources.GetString("groupBox1.AccessibleName");
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("groupBox1.Anchor")));
            this.groupBox1.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("groupBox1.BackgroundImage")));
            this.groupBox1.Controls.Add(this.AddOutputPropBtn);
            this.groupBox1.Controls.Add(this.AddInputPropBtn);
            this.groupBox1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("groupBox1.Dock")));
            this.groupBox1.Enabled = ((bool)(resources.GetObject("groupBox1.Enabled")));
            this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBox1.Font = ((System.Drawing.Font)(resources.GetObject("groupBox1.Font")));
            this.groupBox1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("groupBox1.ImeMode")));
            this.groupBox1.Location = ((System.Drawing.Point)(resources.GetObject("groupBox1.Location")));
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("groupBox1.RightToLeft")));
            this.groupBox1.Size = ((System.Drawing.Size)(resources.GetObject("groupBox1.Size")));
            this.groupBox1.TabIndex = ((int)(resources.GetObject("groupBox1.TabIndex")));
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = resources.GetString("groupBox1.Text");
            this.groupBox1.Visible = ((bool)(resources.GetObject("groupBox1.Visible")));
            // 
            // AddOutputPropBtn
            // 
            this.AddOutputPropBtn.AccessibleDescription = resources.GetString("AddOutputPropBtn.AccessibleDescription");
            this.AddOutputPropBtn.AccessibleName = resources.GetString("AddOutputPropBtn.AccessibleName");
            this.AddOutputPropBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("AddOutputPropBtn.Anchor")));
            this.AddOutputPropBtn.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("AddOutputPropBtn.Appearance")));
            this.AddOutputPropBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("AddOutputPropBtn.BackgroundImage")));
            this.AddOutputPropBtn.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("AddOutputPropBtn.CheckAlign")));
            this.AddOutputPropBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("AddOutputPropBtn.Dock")));
            this.AddOutputPropBtn.Enabled = ((bool)(resources.GetObject("AddOutputPropBtn.Enabled")));
            this.AddOutputPropBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("AddOutputPropBtn.FlatStyle")));
            this.AddOutputPropBtn.Font = ((System.Drawing.Font)(resources.GetObject("AddOutputPropBtn.Font")));
            this.AddOutputPropBtn.Image = ((System.Drawing.Image)(resources.GetObject("AddOutputPropBtn.Image")));
            this.AddOutputPropBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("AddOutputPropBtn.ImageAlign")));
            this.AddOutputPropBtn.ImageIndex = ((int)(resources.GetObject("AddOutputPropBtn.ImageIndex")));
            this.AddOutputPropBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("AddOutputPropBtn.ImeMode")));
            this.AddOutputPropBtn.Location = ((System.Drawing.Point)(resources.GetObject("AddOutputPropBtn.Location")));
            this.AddOutputPropBtn.Name = "AddOutputPropBtn";
            this.AddOutputPropBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("AddOutputPropBtn.RightToLeft")));
            this.AddOutputPropBtn.Size = ((System.Drawing.Size)(resources.GetObject("AddOutputPropBtn.Size")));
            this.AddOutputPropBtn.TabIndex = ((int)(resources.GetObject("AddOutputPropBtn.TabIndex")));
            this.AddOutputPropBtn.Text = resources.GetString("AddOutputPropBtn.Text");
            this.AddOutputPropBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("AddOutputPropBtn.TextAlign")));
            this.AddOutputPropBtn.Visible = ((bool)(resources.GetObject("AddOutputPropBtn.Visible")));
            this.AddOutputPropBtn.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
            this.AddOutputPropBtn.CheckedChanged += new System.EventHandler(this.AddOutputPropBtn_CheckedChanged);
            // 
            // AddInputPropBtn
            // 
            this.AddInputPropBtn.AccessibleDescription = resources.GetString("AddInputPropBtn.AccessibleDescription");
            this.AddInputPropBtn.AccessibleName = resources.GetString("AddInputPropBtn.AccessibleName");
            this.AddInputPropBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("AddInputPropBtn.Anchor")));
            this.AddInputPropBtn.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("AddInputPropBtn.Appearance")));
            this.AddInputPropBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("AddInputPropBtn.BackgroundImage")));
            this.AddInputPropBtn.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("AddInputPropBtn.CheckAlign")));
            this.AddInputPropBtn.Checked = true;
            this.AddInputPropBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("AddInputPropBtn.Dock")));
            this.AddInputPropBtn.Enabled = ((bool)(resources.GetObject("AddInputPropBtn.Enabled")));
            this.AddInputPropBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("AddInputPropBtn.FlatStyle")));
            this.AddInputPropBtn.Font = ((System.Drawing.Font)(resources.GetObject("AddInputPropBtn.Font")));
            this.AddInputPropBtn.Image = ((System.Drawing.Image)(resources.GetObject("AddInputPropBtn.Image")));
            this.AddInputPropBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("AddInputPropBtn.ImageAlign")));
            this.AddInputPropBtn.ImageIndex = ((int)(resources.GetObject("AddInputPropBtn.ImageIndex")));
            this.AddInputPropBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("AddInputPropBtn.ImeMode")));
            this.AddInputPropBtn.Location = ((System.Drawing.Point)(resources.GetObject("AddInputPropBtn.Location")));
            this.AddInputPropBtn.Name = "AddInputPropBtn";
            this.AddInputPropBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("AddInputPropBtn.RightToLeft")));
            this.AddInputPropBtn.Size = ((System.Drawing.Size)(resources.GetObject("AddInputPropBtn.Size")));
            this.AddInputPropBtn.TabIndex = ((int)(resources.GetObject("AddInputPropBtn.TabIndex")));
            this.AddInputPropBtn.TabStop = true;
            this.AddInputPropBtn.Text = resources.GetString("AddInputPropBtn.Text");
            this.AddInputPropBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("AddInputPropBtn.TextAlign")));
            this.AddInputPropBtn.Visible = ((bool)(resources.GetObject("AddInputPropBtn.Visible")));
            this.AddInputPropBtn.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
            this.AddInputPropBtn.CheckedChanged += new System.EventHandler(this.AddInputPropBtn_CheckedChanged);
            // 
            // AddParameterDialog
            // 
            this.AcceptButton = this.OkBtn;
            this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            this.AccessibleName = resources.GetString("$this.AccessibleName");
            this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
            this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
            this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
            this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
            this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
            this.CancelButton = this.CancelBtn;
            this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
            this.Controls.Add(this.OkBtn);
            this.Controls.Add(this.CancelBtn);
            this.Controls.Add(this.HelpBtn);
            this.Controls.Add(this.ParameterList);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.groupBox1);
            this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
            this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
            this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
            this.MaximizeBox = false;
            this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
            this.MinimizeBox = false;
            this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
            this.Name = msRegistryKeyName;
            this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
            this.ShowInTaskbar = false;
            this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
            this.Text = resources.GetString("$this.Text");
            this.Closing += new System.ComponentModel.CancelEventHandler(this.AddParameterDialog_Closing);
            this.Load += new System.EventHandler(this.AddParameterDialog_Load);
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        /// <summary>
        /// Row payload stored in each list item's Tag and handed out through ItemDescriptions; as a
        /// struct it is copied on every read.
        /// </summary>
        internal struct ItemDescription
        {
            /// <summary>
            /// The graph node ID used by ContainsColumn and by the LookupColumn constructor; mObjId
            /// below is the same parameter's database object id.
            /// </summary>
            public uint mNodeId;
            public string msParamName;
            public BlockParameterPropertyDescriptor mPropDesc;
            public ObjectId mObjId;
        }

        // Keydown event handlers
        private void KeyDownForHelp(object sender, KeyEventArgs e)
        {
            // Only plain F1 opens help; Handled stops the key from being processed further by the
            // control.
            if (e.KeyCode == Keys.F1 && e.Modifiers == Keys.None)
            {
                HelpBtn_Click(sender, e);
                e.Handled = true;
            }
        }

        // Tooltip stuff...
        #region ToolTips

        /// <summary>
        /// Initializes the help tooltip for the column header.
        /// </summary>
        private void InitializeColumnHeaderToolTip()
        {
            // The timer below is registered with this container, so Dispose also disposes it.
            if (components == null)
                components = new System.ComponentModel.Container();

            // Polls the cursor every 500 ms while it is over the header, rather than relying on
            // mouse events inside the header.
            mToolTipTimer = new System.Windows.Forms.Timer(components);
            mToolTipTimer.Tick += new EventHandler(mToolTipTimer_Tick);
            mToolTipTimer.Interval = 500;

            // Leaving the form, the list or the label starts polling if the cursor is then inside
            // the header strip. Entering any of them stops polling if the header had the cursor.
            EventHandler leaveHandler = delegate { if (ColumnHeaderOwnsCursor) ColumnHeaderEnter(); };
            EventHandler enterHandler = delegate { if (mbColumnHeaderOwns) ColumnHeaderLeave(); };
            MouseLeave += leaveHandler;
            MouseEnter += enterHandler;
            ParameterList.MouseLeave += leaveHandler;
            ParameterList.MouseEnter += enterHandler;
            label1.MouseLeave += leaveHandler;
            label1.MouseEnter += enterHandler;
            // Owner drawing is turned on only so that the first header paint calls
            // ParameterList_DrawColumnHeader, which measures and then switches it off.
            ParameterList.OwnerDraw = true;
            ParameterList.DrawColumnHeader += new DrawListViewColumnHeaderEventHandler(this.ParameterList_DrawColumnHeader);
        }

        /// <summary>
        /// When this method is only used to gather the size of the list's border on the first
        /// time that the header is painted.
        /// </summary>
        private void ParameterList_DrawColumnHeader(Object sender, DrawListViewColumnHeaderEventArgs e)
        {
            // Bounds minus ClientSize is the total border on both sides. For bounds 300x200 and
            // client 296x196, each border is 2 pixels.
            Size total = ParameterList.Bounds.Size;
            total -= ParameterList.ClientSize;

            mnListViewBorderX = total.Width / 2;
            mnListViewBorderY = total.Height / 2;

            // The header height comes from the first draw event's bounds; until then it is 0, and
            // the hit area is only the border strip.
            mnColumnHeaderHeight = e.Bounds.Height;
            // Restores default drawing and unsubscribes; a new delegate for the same target and
            // method compares equal, so the removal works.
            ParameterList.OwnerDraw = false;
            ParameterList.DrawColumnHeader -= new DrawListViewColumnHeaderEventHandler(this.ParameterList_DrawColumnHeader);
        }

        private bool ColumnHeaderOwnsCursor
        {
            get
            {
                // List bounds are in the form's client coordinates, so the cursor is converted to
                // the same space before the test.
                Point pt = PointToClient(Cursor.Position);
                Rectangle area = ParameterList.Bounds;
                // The hit area is the top strip of the list. For example, a header height of 20
                // plus a border of 2 covers the top 22 pixels.
                area.Height = mnColumnHeaderHeight + mnListViewBorderX;
                return area.Contains(pt);
            }
        }


        /// <summary>
        /// Marks the header as owning the cursor; each timer tick then checks which column is under
        /// it.
        /// </summary>
        private void ColumnHeaderEnter()
        {
            mbColumnHeaderOwns = true;
            mToolTipTimer.Start();
        }


        /// <summary>
        /// Resetting mCurToolTipSource makes the next header entry show a tooltip even for the same
        /// column.
        /// </summary>
        private void ColumnHeaderLeave()
        {
            mbColumnHeaderOwns = false;
            mCurToolTipSource = null;
            mToolTipTimer.Stop();

            // mTooltip is created lazily on the first hit, so it may still be null here.
            if (mTooltip != null)
                mTooltip.Close();
        }

        /// <summary>
        /// If the cursor has left the header strip, polling stops and any tooltip closes.
        /// </summary>
        private void mToolTipTimer_Tick(object sender, EventArgs e)
        {
            if (!ColumnHeaderOwnsCursor)
            {
                ColumnHeaderLeave();
                return;
            }

            // Converts to list coordinates and removes the left border so X is measured from the
            // first column's edge.
            Point pt = ParameterList.PointToClient(Cursor.Position);
            pt.X -= mnListViewBorderX;

            ColumnHeader hitHdr = null;
            // Hit test by running widths: with widths 120 and 80, X=50 hits PropertyName, X=150
            // hits ParameterName (150-120=30<80), and X=210 hits neither.
            if (pt.X < PropertyName.Width)
                hitHdr = PropertyName;
            else if (pt.X - PropertyName.Width < ParameterName.Width)
                hitHdr = ParameterName;

            // Past the last column the tooltip closes, but polling continues.
            if (hitHdr == null)
            {
                if (mTooltip != null)
                    mTooltip.Close();
            }
            else if (hitHdr != mCurToolTipSource)
            {
                // One tooltip instance is created on demand and reused for both columns.
                if (mTooltip == null)
                    mTooltip = new Autodesk.Internal.Windows.ToolTip();
                // The text comes from per-column resources. It is shown only when the column under
                // the cursor changes, not on every tick.
                mTooltip.Content = LocalResources.GetString((hitHdr == PropertyName) ? "PropertyName.ToolTip" : "ParameterName.ToolTip");
                mTooltip.Show();
            }

            // Remembered so that later ticks over the same column do not show the tooltip again.
            mCurToolTipSource = hitHdr;
        }

        /// <summary>
        /// This member variable is a helper timer used to show and keep track of 
        /// the tooltip for the column header.
        /// </summary>
        private System.Windows.Forms.Timer mToolTipTimer;

        /// <summary>
        /// This member variable represents the width of the listview border in the X dimension.
        /// </summary>
        private int mnListViewBorderX;

        /// <summary>
        /// This member variable represents the width of the listview border in the Y dimension.
        /// </summary>
        private int mnListViewBorderY;

        /// <summary>
        /// This member variable represents the height of the column header in pixels.
        /// </summary>
        private int mnColumnHeaderHeight;

        /// <summary>
        /// This member variable determines if the column header currently
        /// owns the mouse cursor
        /// </summary>
        private bool mbColumnHeaderOwns;

        /// <summary>
        /// Manages the tooltip that is displayed when the user hovers over a column header
        /// </summary>
        private Autodesk.Internal.Windows.ToolTip mTooltip;

        /// <summary>
        /// Indicates the column to which the current tooltip belongs.
        /// </summary>
        private ColumnHeader mCurToolTipSource;
        #endregion
    }
}
