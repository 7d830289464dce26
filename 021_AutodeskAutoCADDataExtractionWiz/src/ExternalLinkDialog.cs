/*
 * Builds a modal form that turns one of the working drawing's data links into a MergeSetting for a
 * DxReport. The setting pairs a drawing column and an external column as matching keys, and lists
 * the extra external columns to bring in. On Load, Initilize lists the links and FillDialog fills
 * the key and column lists from the report's columns and the current external table.
 * ApplyCurrentSetting then restores the report's existing choice. Picking a link rebuilds
 * m_ExternalTable, and the key, column and check events keep the OK button's enabled state in
 * step. OK runs checkKey, and m_canReturn decides whether MergeSetting and its private getters may
 * be read.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Windows.Forms;

using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    public class ExternalLinkDialog : System.Windows.Forms.Form
    {
        /// <summary>
        /// Report whose columns feed the drawing-key list, whose CurrentMergeSetting is restored on
        /// Load, and whose raw data checkKey matches against.
        /// </summary>
        private Autodesk.AutoCAD.DataExtraction.DxReport m_report;
        #region merge settings

        /// <summary>
        /// Single MergeSetting instance that the MergeSetting getter overwrites and returns on
        /// every call, so every caller receives the same object.
        /// </summary>
        Autodesk.AutoCAD.DataExtraction.MergeSetting m_mergeSetting = new Autodesk.AutoCAD.DataExtraction.MergeSetting();

        /// <summary>
        /// Last index chosen in externalKeyComboBox, written by its change handler.
        /// </summary>
        int m_nOldIdx;
        /// <summary>
        /// Parallel to linkComboBox shifted by one: combo item i+1 is the link m_listDataLinks[i],
        /// because item 0 is the "none" entry.
        /// </summary>
        List<Autodesk.AutoCAD.DatabaseServices.ObjectId> m_listDataLinks = new List<Autodesk.AutoCAD.DatabaseServices.ObjectId>();
        /// <summary>
        /// Sorted external column names, bound as the data source of externalColumnListBox and
        /// replaced with a new list on each FillDialog.
        /// </summary>
        List<string> m_fulllist;
        /// <summary>
        /// Reused by AdditionalCols, which clears and refills this same list instance on each read
        /// instead of allocating one.
        /// </summary>
        List<string> m_listAdd = new List<string>();
        /// <summary>
        /// Set while externalKeyComboBox_SelectedIndexChanged assigns SelectedIndex itself, so a
        /// nested change event returns at once.
        /// </summary>
        bool m_bRecursive = false;
        /// <summary>
        /// Table read from the selected data link; it has no columns while "none" is selected.
        /// </summary>
        private System.Data.DataTable m_ExternalTable;
        /// <summary>
        /// Gate for MergeSetting and the private getters; they throw InvalidOperationException
        /// unless this is true, and only the OK path and SaveSetting set it.
        /// </summary>
        private bool m_canReturn = false;
        #endregion

        #region controls
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox selectColumn;
        private System.Windows.Forms.CheckedListBox externalColumnListBox;
        private System.Windows.Forms.CheckBox topRowCheckBox;
        private System.Windows.Forms.GroupBox dataKeying;
        private System.Windows.Forms.CheckBox trimCheckBox;
        private System.Windows.Forms.CheckBox caseSensitiveCheckBox;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button checkKeyButton;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox externalKeyComboBox;
        private System.Windows.Forms.ComboBox dwgKeyComboBox;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Button linkButton;
        private System.Windows.Forms.ComboBox linkComboBox;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Button helpButton;
        private System.Windows.Forms.Button cancelButton;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.ContextMenuStrip contextMenuForList;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemCheckall;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemUnCheckall;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemInvert;
        private Autodesk.AutoCAD.Internal.Forms.HelpProvider helpProvider;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label5;
        #endregion

        /// <summary>
        /// Registers a help key for each control under one help topic and a tooltip for the link
        /// button. It also creates an empty table so later handlers can clear it and FillDialog can
        /// enumerate its columns before any link is chosen.
        /// </summary>
        public ExternalLinkDialog(Autodesk.AutoCAD.DataExtraction.DxReport report)
        {
            InitializeComponent();

            helpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            helpProvider.HelpTopic = "ExternalDataOptionsDialog";
            helpProvider.Add(groupBox2, DEXT_HIDC_GROUPBOX2);
            helpProvider.Add(linkComboBox, DEXT_HIDC_LINK_COMBOBOX);
            helpProvider.Add(linkButton, DEXT_HIDC_LINK_BTN);
            helpProvider.Add(dataKeying, DEXT_HIDC_DATAKEYING);
            helpProvider.Add(dwgKeyComboBox, DEXT_HIDC_DWGKEY_COMBOBOX);
            helpProvider.Add(externalKeyComboBox, DEXT_HIDC_EXTERNALKEY_COMBOBOX);
            helpProvider.Add(checkKeyButton, DEXT_HIDC_CHECKKEY_BTN);
            helpProvider.Add(caseSensitiveCheckBox, DEXT_HIDC_CASESENSITIVE_CHECKBOX);
            helpProvider.Add(trimCheckBox, DEXT_HIDC_TRIM_CHECKBOX);
            helpProvider.Add(selectColumn, DEXT_HIDC_SELECT_COLUMN);
            helpProvider.Add(externalColumnListBox, DEXT_HIDC_EXTERNAL_COLUMNLISTBOX);
            helpProvider.Add(topRowCheckBox, DEXT_HIDC_TOPROW_CHECKBOX);
            helpProvider.Add(cancelButton, DEXT_HIDC_CANCEL_BTN);
            helpProvider.Add(helpButton, DEXT_HIDC_HELP_BTN);
            helpProvider.Add(okButton, DEXT_HIDC_OK_BTN);

            helpProvider.SetToolTip(linkButton, LocalResources.GetString("xlinkLaunchDlm"));
            m_report = report;
            m_ExternalTable = new DataTable();
        }

        /// <summary>
        /// Runs the base scaling first, then passes the same factor and nothing else on to
        /// OnScaleControl.
        /// </summary>
        protected override void ScaleControl(System.Drawing.SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            this.OnScaleControl(factor);
        }

        private void helpButton_Click(object sender, EventArgs e)
        {
            helpProvider.InvokeHelp();
        }

        /// <summary>
        /// Opens the data link manager and, when it returns OK, rebuilds the link list. The first
        /// name that was not in the list before is treated as the new link. If no link was
        /// selected, the combo simply moves to it; otherwise the saved setting is retargeted to it
        /// and reapplied, which keeps the key and column choices that still exist.
        /// </summary>
        private void linkButton_Click(object sender, EventArgs e)
        {
            Autodesk.AutoCAD.DatabaseServices.Database db = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase;
            if (db != null)
            {
                List<string> dataLinkNames = new List<string>();
                // Snapshot of the names before the manager runs, used below to spot links that
                // were added.
                foreach (object o in linkComboBox.Items)
                {
                    string s = o as string;
                    if (s != null) { dataLinkNames.Add(s); }
                }

                Autodesk.AutoCAD.DatabaseServices.ObjectId objId = new Autodesk.AutoCAD.DatabaseServices.ObjectId();
                if (Utils.InvokeDataLinkManagerDialog(DatabaseServices.HostApplicationServices.WorkingDatabase, 1, this, ref objId) == DialogResult.OK)
                {
                    // Must happen before Initilize, which resets every control. It returns null
                    // when "none" is selected.
                    Autodesk.AutoCAD.DataExtraction.MergeSetting ms = SaveSetting();

                    Initilize();

                    List<string> newNames = new List<string>();
                    foreach (object o in linkComboBox.Items)
                    {
                        string s = o as string;
                        if (s != null) { newNames.Add(s); }
                    }
                    foreach (string name in newNames)
                    {
                        if (!dataLinkNames.Contains(name))
                        {
                            // Minus one turns a combo position into an m_listDataLinks index. For
                            // example, old items are ["none","A"] and new items are
                            // ["none","A","B"]: B sits at position 2 and maps to link index 1.
                            int index = newNames.IndexOf(name)-1;
                            if (Autodesk.AutoCAD.Internal.DebugUtil.Verify(index >= 0 && index < m_listDataLinks.Count))
                            {
                                // With no previous setting, selecting the combo item raises
                                // linkComboBox_SelectedIndexChanged, which loads the new link's
                                // table.
                                if (ms == null)
                                {
                                    linkComboBox.SelectedIndex = index + 1;
                                    break;
                                }
                                else
                                {
                                    // Only the handle changes. ApplySetting below selects this
                                    // link and then restores the keys and columns by name where
                                    // the new table has them.
                                    ms.DataLinkHandle = m_listDataLinks[index].Handle.ToString();
                                    break;
                                }
                            }
                        }
                    }

                    if (ms != null)
                    {
                        // If no new link was found, this restores the previous link when its
                        // handle is still in the rebuilt list; otherwise ApplySetting leaves the
                        // reset dialog alone.
                        ApplySetting(ms);
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the link combo and its parallel id list, then puts the dialog into its "no
        /// link" state. It runs on Load and after the link manager closes.
        /// </summary>
        private void Initilize()
        {
            // Loads the data link module when its service is not registered yet, before
            // DataLinkManager is used below.
            if (!Autodesk.AutoCAD.Runtime.SystemObjects.ServiceDictionary.Contains("AcadDataLink"))
            {
                Autodesk.AutoCAD.Runtime.SystemObjects.DynamicLinker.LoadModule("AcDataLink.arx", false, false);
            }

            Autodesk.AutoCAD.DatabaseServices.Database db = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase;
            try
            {
                Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection ids = db.DataLinkManager.GetDataLink();
                // Both lists are cleared together so the offset-by-one pairing between them holds.
                m_listDataLinks.Clear();
                linkComboBox.Items.Clear();
                linkComboBox.Items.Add(LocalResources.GetString("ExternalLinkNone"));

                using (ReadOnlyTransaction ro = new ReadOnlyTransaction(db))
                {
                    foreach (Autodesk.AutoCAD.DatabaseServices.ObjectId id in ids)
                    {
                        using (Autodesk.AutoCAD.DatabaseServices.DataLink pDataLink = (Autodesk.AutoCAD.DatabaseServices.DataLink)ro.GetObject(id))
                        {
                            // Anonymous links are skipped in both lists, so neither the combo nor
                            // m_listDataLinks ever holds them.
                            if ((pDataLink.DataLinkOption & Autodesk.AutoCAD.DatabaseServices.DataLinkOption.Anonymous) == Autodesk.AutoCAD.DatabaseServices.DataLinkOption.Anonymous) { continue; }
                            linkComboBox.Items.Add(pDataLink.Name);
                            m_listDataLinks.Add(id);
                        }
                    }
                }
            }
            catch (System.Exception) { }
            // The items were just cleared, so this is a real change: it raises
            // linkComboBox_SelectedIndexChanged, which takes the "none" branch and empties
            // m_ExternalTable.
            linkComboBox.SelectedIndex = 0;
            // Refills the key lists from the emptied table. Its final SelectedIndex resets raise
            // the key handlers, which disable OK.
            FillDialog();
            dataKeying.Enabled = false;
            selectColumn.Enabled = false;
            checkKeyButton.Enabled = false;
            // Must come after FillDialog, whose key handlers have just disabled OK. With "none"
            // selected there is nothing to validate, so OK is allowed.
            okButton.Enabled = true;
            m_canReturn = false;
        }

        /// <summary>
        /// Initilize has to run before ApplyCurrentSetting, because ApplySetting looks the saved
        /// handle up in the m_listDataLinks that Initilize fills.
        /// </summary>
        private void ExternalLinkDialog_Load(object sender, EventArgs e)
        {
            label1.TabStop = false;
            label2.TabStop = false;
            label3.TabStop = false;
            label4.TabStop = false;
            label5.TabStop = false;
            label6.TabStop = false;

            Initilize();
            ApplyCurrentSetting();
        }

        private void dwgKeyComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index 0 in both key combos is the "select column" placeholder, so checking is
            // possible only once a real column is chosen on both sides.
            checkKeyButton.Enabled = dwgKeyComboBox.SelectedIndex != 0 && externalKeyComboBox.SelectedIndex != 0;
            if (checkKeyButton.Enabled == false)
            {
                okButton.Enabled = false;
            }
            // OK needs a checkable key pair and at least one checked extra column.
            if ((checkKeyButton.Enabled == true) && (externalColumnListBox.CheckedItems.Count > 0))
            {
                okButton.Enabled = true;
            }
            else
            {
                okButton.Enabled = false;
            }
        }

        /// <summary>
        /// Follows the same enabling rule as the drawing-key handler, but for the external key.
        /// </summary>
        private void externalKeyComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (m_bRecursive) return;
            m_nOldIdx = externalKeyComboBox.SelectedIndex;
            checkKeyButton.Enabled = (dwgKeyComboBox.SelectedIndex != 0 && m_nOldIdx != 0);
            m_bRecursive = true;
            // Reassigns the index it just read, under the m_bRecursive guard so a resulting change
            // event cannot re-enter.
            externalKeyComboBox.SelectedIndex = m_nOldIdx;
            m_bRecursive = false;
            if ((checkKeyButton.Enabled == true) && (externalColumnListBox.CheckedItems.Count > 0))
            {
                okButton.Enabled = true;
            }
            else
            {
                okButton.Enabled = false;
            }
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            // With a link selected, OK closes only if checkKey finds a match; it stays silent on
            // success and warns on failure. With "none" selected it closes at once, and
            // MergeSetting then returns null.
            if ((linkComboBox.SelectedIndex != 0) && !checkKey(false)) return;
            this.DialogResult = DialogResult.OK;
            Close();
            // Only the OK path leaves the gate open, so the caller can read MergeSetting after the
            // dialog returns OK. After Cancel, reading it throws.
            m_canReturn = true;
        }

        private void cancelButton_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// ItemCheck fires before the new state is stored, so CheckedItems.Count still counts the
        /// old state. Unchecking keeps OK enabled only if more than one item was checked. For
        /// example, with 2 checked and 1 unchecked, 1 remains and OK stays on; with 1 checked, none
        /// remain and OK turns off.
        /// </summary>
        private void externalColumnListBox_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            bool columnStaysChecked = false;
            int checkedCount = externalColumnListBox.CheckedItems.Count;

            if (e.NewValue == CheckState.Checked)
            {
                columnStaysChecked = true;
            }
            else
            {
                if (checkedCount > 1)
                {
                    columnStaysChecked = true;
                }
            }
            if (checkKeyButton.Enabled & columnStaysChecked)
            {
                okButton.Enabled = true;
            }
            else
            {
                okButton.Enabled = false;
            }
        }

        private void checkKeyButton_Click(object sender, EventArgs e)
        {
            checkKey(true);
        }

        /// <summary>
        /// Switches the external table to the selected link. It also runs again from topRowCheckBox
        /// and from ApplySetting.
        /// </summary>
        private void linkComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Rows, key and columns are emptied so the "none" branch leaves a table without
                // columns.
                m_ExternalTable.Clear();
                m_ExternalTable.PrimaryKey = null;
                m_ExternalTable.Columns.Clear();

                int index = linkComboBox.SelectedIndex;
                if (index == 0)
                {
                    dataKeying.Enabled = false;
                    selectColumn.Enabled = false;
                    okButton.Enabled = true;
                }
                else
                {
                    // Combo index minus one gives the link id, per the "none" offset.
                    Autodesk.AutoCAD.DatabaseServices.ObjectId objId = m_listDataLinks[index-1];
                    // Replaces the field with a freshly generated table. The top-row flag decides
                    // whether the first row supplies column names.
                    m_ExternalTable = MergeSetting.GenerateTable(objId, topRowCheckBox.Checked);
                    // Refills the key lists and checks every external column. Both key combos
                    // return to the placeholder, which disables check and OK.
                    FillDialog();

                    dataKeying.Enabled = true;
                    selectColumn.Enabled = true;
                    checkKeyButton.Enabled = false;
                }
            }
            catch(Exception ex)
            {
                throw ex;
            }
        }        

        private void topRowCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            // Regenerates the table with the new header choice. This resets the key choices and
            // rechecks every column, and does nothing more than clear when "none" is selected.
            linkComboBox_SelectedIndexChanged(null, null);
        }

        /// <summary>
        /// Context-menu command. Each SetItemChecked goes through externalColumnListBox_ItemCheck,
        /// so OK's state follows the changes.
        /// </summary>
        private void toolStripMenuItemCheckall_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < externalColumnListBox.Items.Count; i++)
            {
                externalColumnListBox.SetItemChecked(i, true);
            }
        }

        private void toolStripMenuItemUnCheckall_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < externalColumnListBox.Items.Count; i++)
            {
                externalColumnListBox.SetItemChecked(i, false);
            }
        }

        /// <summary>
        /// Flips each item's check state one by one.
        /// </summary>
        private void toolStripMenuItemInvert_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < externalColumnListBox.Items.Count; i++)
            {
                externalColumnListBox.SetItemChecked(i, !externalColumnListBox.GetItemChecked(i));
            }
        }

        /// <summary>
        /// Opens the gate just long enough to read MergeSetting and then closes it again. The
        /// result is null for "none", and otherwise it is the shared m_mergeSetting object.
        /// </summary>
        private Autodesk.AutoCAD.DataExtraction.MergeSetting SaveSetting()
        {
            m_canReturn = true;
            Autodesk.AutoCAD.DataExtraction.MergeSetting ret = this.MergeSetting;
            m_canReturn = false;
            return ret;
        }

        /// <summary>
        /// Restores a setting only if its DataLinkHandle matches a listed link; otherwise no
        /// control changes. The order matters: the top-row flag first, then the link, whose change
        /// regenerates the table and refills the lists, then the keys, and finally the column
        /// checks.
        /// </summary>
        private void ApplySetting(Autodesk.AutoCAD.DataExtraction.MergeSetting ms)
        {
            if (ms != null)
            {
                string targetHandle = ms.DataLinkHandle;
                int idxDataLink = -1;
                foreach (Autodesk.AutoCAD.DatabaseServices.ObjectId id in m_listDataLinks)
                {
                    // Handles are compared as strings, the same form that MergeSetting stores in
                    // DataLinkHandle.
                    if (id.Handle.ToString() == targetHandle)
                    {
                        idxDataLink = m_listDataLinks.IndexOf(id);
                    }
                }

                if (idxDataLink != -1)
                {
                    topRowCheckBox.Checked = ms.UseTopRowAsColName;
                    linkComboBox.SelectedIndex = idxDataLink + 1;

                    // ExtractedDataKey is a column's global name. It is found in the report and
                    // then shown by its display name, which is what dwgKeyComboBox lists.
                    int index = m_report.IndexOf(ms.ExtractedDataKey);
                    if (index >= 0)
                    {
                        dwgKeyComboBox.SelectedIndex = dwgKeyComboBox.Items.IndexOf(m_report[index].DisplayName);
                    }

                    index = externalKeyComboBox.Items.IndexOf(ms.ExternalDataKey);
                    // An external key missing from the regenerated table falls back to the
                    // placeholder.
                    if (-1 == index)
                    {
                        index = 0;
                    }
                    externalKeyComboBox.SelectedIndex = index;

                    // FillDialog checked everything, so all items are cleared first and only the
                    // saved extra columns that still exist are rechecked.
                    for (int i = 0; i < externalColumnListBox.Items.Count; i++)
                    {
                        externalColumnListBox.SetItemChecked(i,false);
                    }
                    foreach (string name in ms.AdditionalCols)
                    {
                        int idxMatch = externalColumnListBox.Items.IndexOf(name);
                        if (idxMatch >= 0)
                        {
                            externalColumnListBox.SetItemChecked(idxMatch, true);
                        }
                    }

                    trimCheckBox.Checked = ms.IsTrimSpace;
                    caseSensitiveCheckBox.Checked = ms.IsCaseSensitive;
                }
            }
        }

        private void ApplyCurrentSetting()
        {
            // The report's current merge setting may be null; ApplySetting ignores null.
            Autodesk.AutoCAD.DataExtraction.MergeSetting ms = m_report.CurrentMergeSetting;
            ApplySetting(ms);
        }

        /// <summary>
        /// Fills the drawing-key combo, the external-key combo and the column list, and selects the
        /// placeholder in both combos.
        /// </summary>
        private void FillDialog()
        {
            List<string> list = new List<string>();

            //the current link key is always offered
            Autodesk.AutoCAD.DataExtraction.MergeSetting ms = m_report.CurrentMergeSetting;
            string curLinkKey = "";
            if (ms != null)
            {
                curLinkKey = ms.ExtractedDataKey;
            }

            foreach (Autodesk.AutoCAD.DataExtraction.IDxColumn2 col in m_report)
            {
                // The comparison uses the global name, but the combo shows the display name. A
                // current key column therefore appears even when its flags would exclude it below.
                if (curLinkKey == col.GlobalName) { list.Add(col.DisplayName); continue; }
                if ((col.Flags & DxColumn2Flags.DataLinkColMask) != 0) { continue; }
                if ((col.Flags & DxColumn2Flags.blockNameVisClmn) != 0) { continue; }
                if (col.CombineMode == DxCombineMode.blockNameOrderAgg) { continue; }
                if ((col.Flags & DxColumn2Flags.BreakRow) != 0) { continue; }         
                list.Add(col.DisplayName);
            }
            // sort
            Comparison<string> comp = new Comparison<string>(System.String.Compare);
            list.Sort(comp);
            // The placeholder is inserted after sorting so it always stays at index 0, the index
            // the enabling rules treat as "nothing chosen".
            list.Insert(0, LocalResources.GetString("SelectColumn"));

            dwgKeyComboBox.DataSource = list;

            List<string> listEx = new List<string>();
            // Kept separate from listEx so that the column list does not get the placeholder
            // entry.
            m_fulllist = new List<string>();
            foreach (System.Data.DataColumn col in m_ExternalTable.Columns)
            {
                listEx.Add(col.ColumnName);
                m_fulllist.Add(col.ColumnName);
            }
            // sort
            listEx.Sort(comp);
            m_fulllist.Sort(comp);
            listEx.Insert(0, LocalResources.GetString("SelectColumn"));

            externalKeyComboBox.DataSource = listEx;
            externalColumnListBox.DataSource = m_fulllist;
            // Every external column starts checked.
            for (int i = 0; i < externalColumnListBox.Items.Count; i++)
            {
                externalColumnListBox.SetItemChecked(i, true);
            }

            dwgKeyComboBox.SelectedIndex = 0;
            externalKeyComboBox.SelectedIndex = 0;
        }

        /// <summary>
        /// Returns the first report column with this display name, skipping data link columns, or
        /// null when none matches, as with the placeholder text.
        /// </summary>
        private Autodesk.AutoCAD.DataExtraction.IDxColumn2 GetDxColumnByDispName(string strDispName)
        {
            foreach (Autodesk.AutoCAD.DataExtraction.IDxColumn2 col in m_report)
            {
                if ((col.Flags & DxColumn2Flags.DataLinkColMask) != 0) { continue; }
                if (col.DisplayName == strDispName)
                {
                    return col;
                }
            }
            return null;
        }

        /// <summary>
        /// Linear search by exact column name; returns null when the name is absent.
        /// </summary>
        private DataColumn GetExternalColByName(string strName)
        {
            foreach (DataColumn dCol in m_ExternalTable.Columns)
            {
                if (strName == dCol.ColumnName)
                {
                    return dCol;
                }
            }
            return null;
        }

        /// <summary>
        /// Validates the chosen key pair. The external key must be unique, and at least one
        /// external row must match a drawing row. When hintIfSucc is true, success is reported to
        /// the user.
        /// </summary>
        private bool checkKey(bool hintIfSucc)
        {
            Autodesk.AutoCAD.DataExtraction.IDxColumn2 dCol = GetDxColumnByDispName(dwgKeyComboBox.SelectedValue.ToString());

            try
            {
                DataColumn curCol = GetExternalColByName(externalKeyComboBox.SelectedValue.ToString());
                // DataTable refuses a primary key over a column with duplicate values. Any
                // exception here is reported as a non-unique key.
                m_ExternalTable.PrimaryKey = new DataColumn[] { curCol };
            }
            catch (System.Exception)
            {
                // Replace turns literal backslash-r-backslash-n sequences in the resource text
                // into real newlines.
                string strErrMsg = string.Format(LocalResources.GetString("xlinkCheckFail"), LocalResources.GetString("xlinkKeyUnunique")).Replace("\\r\\n", "\n");
                MessageBox.Show(strErrMsg, LocalResources.GetString("xlinkCheckFailTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }

            string dColStr = dCol.GlobalName;
            string dColExStr = externalKeyComboBox.SelectedValue as string;

            // This writes to the report's own data, so the choice stays there whatever button
            // later closes the dialog.
            if (caseSensitiveCheckBox.Checked)
            {
                m_report.RawReportData.CaseSensitive = true;
            }
            else
            {
                m_report.RawReportData.CaseSensitive = false;
            }

            foreach (DataRow exRow in m_ExternalTable.Rows)
            {
                bool bTrimmed = trimCheckBox.Checked;
                // Looks up drawing rows matching this external row on the two key columns. The
                // drawing column is found again by global name for the comparison.
                DataRow[] rows = DxReport.GetMatchedRows(m_report.RawReportData, dColStr, dColExStr, exRow, bTrimmed, (DxColumn2)m_report[m_report.IndexOf(dColStr)]);

                if (rows != null && rows.Length > 0)
                {
                    if (hintIfSucc)
                    {
                        MessageBox.Show(LocalResources.GetString("xlinkCheckSucc"), LocalResources.GetString("xlinkCheckSucTitle"));
                    }
                    // One matching row is enough; the remaining external rows are not examined.
                    return true;
                }
            }

            // Reached only when no external row matched any drawing row.
            string str = string.Format(LocalResources.GetString("xlinkCheckFail"), LocalResources.GetString("xlinkNoMatch")).Replace("\\r\\n", "\n");
            MessageBox.Show(str, LocalResources.GetString("xlinkCheckFailTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return false;
        }

        /// <summary>
        /// Names of the checked external columns. The list instance is shared, so each read changes
        /// what earlier readers hold.
        /// </summary>
        private List<string> AdditionalCols
        {
            get
            {
                if (!m_canReturn) throw new InvalidOperationException();

                m_listAdd.Clear();
                foreach (object o in externalColumnListBox.CheckedItems)
                {
                    m_listAdd.Add(o as string);
                }
                return m_listAdd;
            }
        }

        /// <summary>
        /// Global name of the chosen drawing column, or an empty string when its display name
        /// resolves to no column.
        /// </summary>
        private string ExtractedKey
        {
            get
            {
                if (!m_canReturn) throw new InvalidOperationException();

                Autodesk.AutoCAD.DataExtraction.IDxColumn2 dCol = GetDxColumnByDispName(dwgKeyComboBox.SelectedValue.ToString());
                if (dCol == null) { return ""; }
                return dCol.GlobalName;
            }
        }

        /// <summary>
        /// Text of the selected external column, which is the placeholder text while index 0 is
        /// selected.
        /// </summary>
        private string ExternalKey
        {
            get
            {
                if (!m_canReturn) throw new InvalidOperationException();

                return externalKeyComboBox.SelectedValue as string;
            }
        }

        private bool CaseSensitive
        {
            get
            {
                if (!m_canReturn) throw new InvalidOperationException();

                return caseSensitiveCheckBox.Checked;
            }
        }

        private bool TrimSpace
        {
            get
            {
                if (!m_canReturn) throw new InvalidOperationException();

                return trimCheckBox.Checked;
            }
        }

        /// <summary>
        /// Returns the live table rather than a copy.
        /// </summary>
        private DataTable ExternalTable
        {
            get
            {
                if (!m_canReturn) throw new InvalidOperationException();

                return m_ExternalTable;
            }
        }

        /// <summary>
        /// Valid only when a link is selected; MergeSetting returns null for index 0 before reading
        /// this.
        /// </summary>
        private Autodesk.AutoCAD.DatabaseServices.Handle ObjectHandle
        {
            get
            {
                if (!m_canReturn) throw new InvalidOperationException();

                int index = linkComboBox.SelectedIndex;
                //note: index starts at 1; 0 is the "none" item
                return m_listDataLinks[index-1].Handle;
            }
        }

        private bool TopRowAsColName
        {
            get
            {
                if (!m_canReturn) throw new InvalidOperationException();

                return topRowCheckBox.Checked;
            }
        }

        /// <summary>
        /// Returns null for "none". Otherwise it copies the current control values into the shared
        /// m_mergeSetting and returns that same object. The gate must be open, as after OK or
        /// inside SaveSetting.
        /// </summary>
        public Autodesk.AutoCAD.DataExtraction.MergeSetting MergeSetting
        {
            get
            {
                if (!m_canReturn) throw new InvalidOperationException();

                if (linkComboBox.SelectedIndex == 0) { return null; }
                m_mergeSetting.MergingTable = ExternalTable;
                m_mergeSetting.IsCaseSensitive = CaseSensitive;
                m_mergeSetting.IsTrimSpace = TrimSpace;
                m_mergeSetting.ExternalDataKey = ExternalKey;
                m_mergeSetting.ExtractedDataKey = ExtractedKey;
                m_mergeSetting.AdditionalCols = AdditionalCols;
                m_mergeSetting.UseTopRowAsColName = TopRowAsColName;
                m_mergeSetting.DataLinkHandle = ObjectHandle.ToString();
                return m_mergeSetting;
            }
        }

        /// <summary>
        /// Disposes the designer container when disposing is true, then the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout from resources. The sample items in the link and column lists are
        /// replaced at Load, when Initilize clears the link combo and FillDialog rebinds the column
        /// list.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ExternalLinkDialog));
            this.selectColumn = new System.Windows.Forms.GroupBox();
            this.label6 = new System.Windows.Forms.Label();
            this.externalColumnListBox = new System.Windows.Forms.CheckedListBox();
            this.contextMenuForList = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.toolStripMenuItemCheckall = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemUnCheckall = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemInvert = new System.Windows.Forms.ToolStripMenuItem();
            this.topRowCheckBox = new System.Windows.Forms.CheckBox();
            this.dataKeying = new System.Windows.Forms.GroupBox();
            this.label5 = new System.Windows.Forms.Label();
            this.trimCheckBox = new System.Windows.Forms.CheckBox();
            this.caseSensitiveCheckBox = new System.Windows.Forms.CheckBox();
            this.label1 = new System.Windows.Forms.Label();
            this.checkKeyButton = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.externalKeyComboBox = new System.Windows.Forms.ComboBox();
            this.dwgKeyComboBox = new System.Windows.Forms.ComboBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.linkButton = new System.Windows.Forms.Button();
            this.linkComboBox = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.helpButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.okButton = new System.Windows.Forms.Button();
            this.selectColumn.SuspendLayout();
            this.contextMenuForList.SuspendLayout();
            this.dataKeying.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // selectColumn
            // 
            resources.ApplyResources(this.selectColumn, "selectColumn");
            this.selectColumn.Controls.Add(this.label6);
            this.selectColumn.Controls.Add(this.externalColumnListBox);
            this.selectColumn.Controls.Add(this.topRowCheckBox);
            this.selectColumn.ForeColor = System.Drawing.Color.FromArgb(0, 51, 204);
            this.selectColumn.Name = "selectColumn";
            this.selectColumn.TabStop = false;
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.ForeColor = System.Drawing.Color.Black;
            this.label6.Name = "label6";
            // 
            // externalColumnListBox
            // 
            this.externalColumnListBox.ContextMenuStrip = this.contextMenuForList;
            this.externalColumnListBox.FormattingEnabled = true;
            this.externalColumnListBox.Items.AddRange(new object[] {
            resources.GetString("externalColumnListBox.Items"),
            resources.GetString("externalColumnListBox.Items1"),
            resources.GetString("externalColumnListBox.Items2"),
            resources.GetString("externalColumnListBox.Items3"),
            resources.GetString("externalColumnListBox.Items4"),
            resources.GetString("externalColumnListBox.Items5")});
            resources.ApplyResources(this.externalColumnListBox, "externalColumnListBox");
            this.externalColumnListBox.Name = "externalColumnListBox";
            this.externalColumnListBox.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.externalColumnListBox_ItemCheck);
            // 
            // contextMenuForList
            // 
            this.contextMenuForList.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripMenuItemCheckall,
            this.toolStripMenuItemUnCheckall,
            this.toolStripMenuItemInvert});
            this.contextMenuForList.Name = "contextMenuForList";
            resources.ApplyResources(this.contextMenuForList, "contextMenuForList");
            // 
            // toolStripMenuItemCheckall
            // 
            this.toolStripMenuItemCheckall.Name = "toolStripMenuItemCheckall";
            resources.ApplyResources(this.toolStripMenuItemCheckall, "toolStripMenuItemCheckall");
            this.toolStripMenuItemCheckall.Click += new System.EventHandler(this.toolStripMenuItemCheckall_Click);
            // 
            // toolStripMenuItemUnCheckall
            // 
            this.toolStripMenuItemUnCheckall.Name = "toolStripMenuItemUnCheckall";
            resources.ApplyResources(this.toolStripMenuItemUnCheckall, "toolStripMenuItemUnCheckall");
            this.toolStripMenuItemUnCheckall.Click += new System.EventHandler(this.toolStripMenuItemUnCheckall_Click);
            // 
            // toolStripMenuItemInvert
            // 
            this.toolStripMenuItemInvert.Name = "toolStripMenuItemInvert";
            resources.ApplyResources(this.toolStripMenuItemInvert, "toolStripMenuItemInvert");
            this.toolStripMenuItemInvert.Click += new System.EventHandler(this.toolStripMenuItemInvert_Click);
            // 
            // topRowCheckBox
            // 
            resources.ApplyResources(this.topRowCheckBox, "topRowCheckBox");
            this.topRowCheckBox.Checked = true;
            this.topRowCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.topRowCheckBox.ForeColor = System.Drawing.Color.Black;
            this.topRowCheckBox.Name = "topRowCheckBox";
            this.topRowCheckBox.UseVisualStyleBackColor = true;
            this.topRowCheckBox.CheckedChanged += new System.EventHandler(this.topRowCheckBox_CheckedChanged);
            // 
            // dataKeying
            // 
            resources.ApplyResources(this.dataKeying, "dataKeying");
            this.dataKeying.Controls.Add(this.label5);
            this.dataKeying.Controls.Add(this.trimCheckBox);
            this.dataKeying.Controls.Add(this.caseSensitiveCheckBox);
            this.dataKeying.Controls.Add(this.label1);
            this.dataKeying.Controls.Add(this.checkKeyButton);
            this.dataKeying.Controls.Add(this.label2);
            this.dataKeying.Controls.Add(this.label3);
            this.dataKeying.Controls.Add(this.externalKeyComboBox);
            this.dataKeying.Controls.Add(this.dwgKeyComboBox);
            this.dataKeying.ForeColor = System.Drawing.Color.FromArgb(0, 51, 204);
            this.dataKeying.Name = "dataKeying";
            this.dataKeying.TabStop = false;
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.ForeColor = System.Drawing.Color.Black;
            this.label5.Name = "label5";
            // 
            // trimCheckBox
            // 
            resources.ApplyResources(this.trimCheckBox, "trimCheckBox");
            this.trimCheckBox.ForeColor = System.Drawing.Color.Black;
            this.trimCheckBox.Name = "trimCheckBox";
            this.trimCheckBox.UseVisualStyleBackColor = true;
            // 
            // caseSensitiveCheckBox
            // 
            resources.ApplyResources(this.caseSensitiveCheckBox, "caseSensitiveCheckBox");
            this.caseSensitiveCheckBox.ForeColor = System.Drawing.Color.Black;
            this.caseSensitiveCheckBox.Name = "caseSensitiveCheckBox";
            this.caseSensitiveCheckBox.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.ForeColor = System.Drawing.SystemColors.ControlText;
            this.label1.Name = "label1";
            // 
            // checkKeyButton
            // 
            this.checkKeyButton.ForeColor = System.Drawing.Color.Black;
            resources.ApplyResources(this.checkKeyButton, "checkKeyButton");
            this.checkKeyButton.Name = "checkKeyButton";
            this.checkKeyButton.UseVisualStyleBackColor = true;
            this.checkKeyButton.Click += new System.EventHandler(this.checkKeyButton_Click);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.ForeColor = System.Drawing.Color.Black;
            this.label2.Name = "label2";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.ForeColor = System.Drawing.Color.Black;
            this.label3.Name = "label3";
            // 
            // externalKeyComboBox
            // 
            this.externalKeyComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.externalKeyComboBox.FormattingEnabled = true;
            resources.ApplyResources(this.externalKeyComboBox, "externalKeyComboBox");
            this.externalKeyComboBox.Name = "externalKeyComboBox";
            this.externalKeyComboBox.SelectedIndexChanged += new System.EventHandler(this.externalKeyComboBox_SelectedIndexChanged);
            // 
            // dwgKeyComboBox
            // 
            this.dwgKeyComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.dwgKeyComboBox.FormattingEnabled = true;
            resources.ApplyResources(this.dwgKeyComboBox, "dwgKeyComboBox");
            this.dwgKeyComboBox.Name = "dwgKeyComboBox";
            this.dwgKeyComboBox.SelectedIndexChanged += new System.EventHandler(this.dwgKeyComboBox_SelectedIndexChanged);
            // 
            // groupBox2
            // 
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Controls.Add(this.linkButton);
            this.groupBox2.Controls.Add(this.linkComboBox);
            this.groupBox2.Controls.Add(this.label4);
            this.groupBox2.ForeColor = System.Drawing.Color.FromArgb(0, 51, 204);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // linkButton
            // 
            resources.ApplyResources(this.linkButton, "linkButton");
            this.linkButton.Name = "linkButton";
            this.linkButton.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/data_link.tif"));
            this.linkButton.UseVisualStyleBackColor = true;
            this.linkButton.Click += new System.EventHandler(this.linkButton_Click);
            // 
            // linkComboBox
            // 
            this.linkComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.linkComboBox.FormattingEnabled = true;
            this.linkComboBox.Items.AddRange(new object[] {
            resources.GetString("linkComboBox.Items"),
            resources.GetString("linkComboBox.Items1"),
            resources.GetString("linkComboBox.Items2"),
            resources.GetString("linkComboBox.Items3")});
            resources.ApplyResources(this.linkComboBox, "linkComboBox");
            this.linkComboBox.Name = "linkComboBox";
            this.linkComboBox.SelectedIndexChanged += new System.EventHandler(this.linkComboBox_SelectedIndexChanged);
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.ForeColor = System.Drawing.Color.Black;
            this.label4.Name = "label4";
            // 
            // helpButton
            // 
            resources.ApplyResources(this.helpButton, "helpButton");
            this.helpButton.Name = "helpButton";
            this.helpButton.UseVisualStyleBackColor = true;
            this.helpButton.Click += new System.EventHandler(this.helpButton_Click);
            // 
            // cancelButton
            // 
            resources.ApplyResources(this.cancelButton, "cancelButton");
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
            // 
            // okButton
            // 
            resources.ApplyResources(this.okButton, "okButton");
            this.okButton.Name = "okButton";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new System.EventHandler(this.okButton_Click);
            // 
            // ExternalLinkDialog
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.selectColumn);
            this.Controls.Add(this.helpButton);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.dataKeying);
            this.Controls.Add(this.okButton);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ExternalLinkDialog";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi, true);
            this.Load += new System.EventHandler(this.ExternalLinkDialog_Load);
            this.selectColumn.ResumeLayout(false);
            this.selectColumn.PerformLayout();
            this.contextMenuForList.ResumeLayout(false);
            this.dataKeying.ResumeLayout(false);
            this.dataKeying.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.ResumeLayout(false);
        }

        #region help keys
        /// <summary>
        /// Help keys registered against their controls in the constructor.
        /// </summary>
        const string DEXT_HIDC_GROUPBOX2 = "DEXT_HIDC_GROUPBOX2";
        const string DEXT_HIDC_LINK_COMBOBOX = "DEXT_HIDC_LINK_COMBOBOX";
        const string DEXT_HIDC_LINK_BTN = "DEXT_HIDC_LINK_BTN";

        const string DEXT_HIDC_DATAKEYING = "DEXT_HIDC_DATAKEYING";
        const string DEXT_HIDC_DWGKEY_COMBOBOX = "DEXT_HIDC_DWGKEY_COMBOBOX";
        const string DEXT_HIDC_EXTERNALKEY_COMBOBOX = "DEXT_HIDC_EXTERNALKEY_COMBOBOX";
        const string DEXT_HIDC_CHECKKEY_BTN = "DEXT_HIDC_CHECKKEY_BTN";
        const string DEXT_HIDC_CASESENSITIVE_CHECKBOX = "DEXT_HIDC_CASESENSITIVE_CHECKBOX";
        const string DEXT_HIDC_TRIM_CHECKBOX = "DEXT_HIDC_TRIM_CHECKBOX";

        const string DEXT_HIDC_SELECT_COLUMN = "DEXT_HIDC_SELECT_COLUMN";
        const string DEXT_HIDC_EXTERNAL_COLUMNLISTBOX = "DEXT_HIDC_EXTERNAL_COLUMNLISTBOX";
        const string DEXT_HIDC_TOPROW_CHECKBOX = "DEXT_HIDC_TOPROW_CHECKBOX";

        const string DEXT_HIDC_CANCEL_BTN = "DEXT_HIDC_CANCEL_BTN";
        const string DEXT_HIDC_HELP_BTN = "DEXT_HIDC_HELP_BTN";
        const string DEXT_HIDC_OK_BTN = "DEXT_HIDC_OK_BTN";

        #endregion
    }
}
