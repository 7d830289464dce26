using Autodesk.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// The second panel of the wizard which contains the property grid.
    /// </summary>
    public class SelectPropertyPanel : WizardPanelWithNavigation
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="wManager"></param>
        /// <param name="name"></param>
        /// <param name="previous"></param>
        /// <param name="next"></param>
        /// <param name="finish"></param>
        public SelectPropertyPanel(WizardManager wManager, string name, string previous, string next, bool finish)
            : base(wManager, name, previous, next, finish)
        {
            InitializeComponent();

            InitializeView();

            // customize DataGridView
            dataGridView.EnableAutoScaleColumnWidth(this);

            // Create the ToolTip.
            toolTip = new System.Windows.Forms.ToolTip();

            toolTip.AutoPopDelay = 1000; // 1 seconds
            toolTip.InitialDelay = 300; //.30 seconds
            toolTip.ReshowDelay = 100;  //.10 seconds
        }

        /// <summary>
        /// Bind the grid to the property table and create its columns.
        /// </summary>
        private void InitializeView()
        {
            _propertyData = wizardManager.DataExtractionManager.WizardData.PropertyPanelData;

            bindingSource = new System.Windows.Forms.BindingSource();
            dataGridView.DataSource = bindingSource;
            dataGridView.AutoGenerateColumns = false;

            System.Data.DataView view = _propertyData.PropertyTable.DefaultView;
            view.Sort = "Property ASC";
            bindingSource.DataSource = view;

            // Check box column
            System.Windows.Forms.DataGridViewCheckBoxColumn columnCheckBox = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            columnCheckBox.Name = "CheckBox";
            columnCheckBox.DataPropertyName = "CheckBox";
            columnCheckBox.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            columnCheckBox.HeaderText = "";
            columnCheckBox.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridView.Columns.Add(columnCheckBox);

            // Hidden global name column
            System.Windows.Forms.DataGridViewTextBoxColumn columnGlobalName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            columnGlobalName.Name = "GlobalName";
            columnGlobalName.DataPropertyName = "GlobalName";
            dataGridView.Columns.Add(columnGlobalName);
            columnGlobalName.Visible = false;

            // Property column
            System.Windows.Forms.DataGridViewTextBoxColumn columnProperty = new System.Windows.Forms.DataGridViewTextBoxColumn();
            columnProperty.DataPropertyName = "Property";
            columnProperty.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            columnProperty.HeaderText = LocalResources.GetString("Property");
            columnProperty.ReadOnly = true;
            columnProperty.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            dataGridView.Columns.Add(columnProperty);

            // Display name column
            System.Windows.Forms.DataGridViewTextBoxColumn columnDisplayName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            columnDisplayName.DataPropertyName = "DisplayName";
            columnDisplayName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            columnDisplayName.HeaderText = LocalResources.GetString("DisplayName");
            columnDisplayName.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            dataGridView.Columns.Add(columnDisplayName);

            // Category column
            System.Windows.Forms.DataGridViewTextBoxColumn columnCategory = new System.Windows.Forms.DataGridViewTextBoxColumn();
            columnCategory.DataPropertyName = "Category";
            columnCategory.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            columnCategory.HeaderText = LocalResources.GetString("Category");
            columnCategory.ReadOnly = true;
            columnCategory.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridView.Columns.Add(columnCategory);
        }

        /// <summary>
        /// Overrides Control.Dispose
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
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
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SelectPropertyPanel));
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.propertyGroupBox = new System.Windows.Forms.GroupBox();
            this.dataGridView = new Autodesk.AutoCAD.Windows.AutomationDataGridView();
            this.contextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.checkAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.uncheckAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.invertSelectionToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.editDisplayNameToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.categoryListBox = new System.Windows.Forms.CheckedListBox();
            this.categoryContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.categoryCheckAllMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.categoryUncheckAllMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.invertSelectionToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.label3 = new System.Windows.Forms.Label();
            this.propertyGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).BeginInit();
            this.contextMenuStrip.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.categoryContextMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // propertyGroupBox
            // 
            resources.ApplyResources(this.propertyGroupBox, "propertyGroupBox");
            this.propertyGroupBox.Controls.Add(this.dataGridView);
            this.propertyGroupBox.Name = "propertyGroupBox";
            this.propertyGroupBox.TabStop = false;
            // 
            // dataGridView
            // 
            this.dataGridView.AllowUserToAddRows = false;
            this.dataGridView.AllowUserToDeleteRows = false;
            this.dataGridView.AllowUserToResizeRows = false;
            resources.ApplyResources(this.dataGridView, "dataGridView");
            this.dataGridView.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable;
            this.dataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView.ContextMenuStrip = this.contextMenuStrip;
            this.dataGridView.Name = "dataGridView";
            this.dataGridView.RowHeadersVisible = false;
            this.dataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridView.StandardTab = true;
            this.dataGridView.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_CellMouseDown);
            this.dataGridView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dataGridView_KeyDown);
            this.dataGridView.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView_CellClick);
            this.dataGridView.CellContentDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView_CellContentDoubleClick);
            this.dataGridView.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_CellMouseUp);
            this.dataGridView.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dataGridView_CellValidating);
            this.dataGridView.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dataGridView_EditingControlShowing);
            this.dataGridView.KeyUp += new System.Windows.Forms.KeyEventHandler(this.dataGridView_KeyUp);
            this.dataGridView.MouseUp += new System.Windows.Forms.MouseEventHandler(this.dataGridView_MouseUp);
            this.dataGridView.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView_CellContentClick);
            // 
            // contextMenuStrip
            // 
            this.contextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.checkAllToolStripMenuItem,
            this.uncheckAllToolStripMenuItem,
            this.toolStripSeparator1,
            this.invertSelectionToolStripMenuItem,
            this.editDisplayNameToolStripMenuItem});
            this.contextMenuStrip.Name = "contextMenuStrip";
            resources.ApplyResources(this.contextMenuStrip, "contextMenuStrip");
            this.contextMenuStrip.Opening += new System.ComponentModel.CancelEventHandler(this.contextMenuStrip_Opening);
            // 
            // checkAllToolStripMenuItem
            // 
            this.checkAllToolStripMenuItem.Name = "checkAllToolStripMenuItem";
            resources.ApplyResources(this.checkAllToolStripMenuItem, "checkAllToolStripMenuItem");
            this.checkAllToolStripMenuItem.Click += new System.EventHandler(this.checkAllToolStripMenuItem_Click);
            // 
            // uncheckAllToolStripMenuItem
            // 
            this.uncheckAllToolStripMenuItem.Name = "uncheckAllToolStripMenuItem";
            resources.ApplyResources(this.uncheckAllToolStripMenuItem, "uncheckAllToolStripMenuItem");
            this.uncheckAllToolStripMenuItem.Click += new System.EventHandler(this.unCheckAllToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // invertSelectionToolStripMenuItem
            // 
            this.invertSelectionToolStripMenuItem.Name = "invertSelectionToolStripMenuItem";
            resources.ApplyResources(this.invertSelectionToolStripMenuItem, "invertSelectionToolStripMenuItem");
            this.invertSelectionToolStripMenuItem.Click += new System.EventHandler(this.invertSelectionToolStripMenuItem_Click);
            // 
            // editDisplayNameToolStripMenuItem
            // 
            this.editDisplayNameToolStripMenuItem.Name = "editDisplayNameToolStripMenuItem";
            resources.ApplyResources(this.editDisplayNameToolStripMenuItem, "editDisplayNameToolStripMenuItem");
            this.editDisplayNameToolStripMenuItem.Click += new System.EventHandler(this.displayToolStripMenuItem_Click);
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.categoryListBox);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // categoryListBox
            // 
            resources.ApplyResources(this.categoryListBox, "categoryListBox");
            this.categoryListBox.CheckOnClick = true;
            this.categoryListBox.ContextMenuStrip = this.categoryContextMenu;
            this.categoryListBox.FormattingEnabled = true;
            this.categoryListBox.Name = "categoryListBox";
            this.categoryListBox.Sorted = true;
            this.categoryListBox.ThreeDCheckBoxes = true;
            this.categoryListBox.Enter += new System.EventHandler(this.categoryListBox_Enter);
            this.categoryListBox.SelectedIndexChanged += new System.EventHandler(this.categoryListBox_SelectedIndexChanged);
            this.categoryListBox.MouseMove += new System.Windows.Forms.MouseEventHandler(this.categoryListBox_MouseMove);
            this.categoryListBox.Click += new System.EventHandler(this.categoryListBox_Click);
            // 
            // categoryContextMenu
            // 
            this.categoryContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.categoryCheckAllMenuItem,
            this.categoryUncheckAllMenuItem,
            this.toolStripSeparator2,
            this.invertSelectionToolStripMenuItem1});
            this.categoryContextMenu.Name = "categoryContextMenu";
            resources.ApplyResources(this.categoryContextMenu, "categoryContextMenu");
            // 
            // categoryCheckAllMenuItem
            // 
            this.categoryCheckAllMenuItem.Name = "categoryCheckAllMenuItem";
            resources.ApplyResources(this.categoryCheckAllMenuItem, "categoryCheckAllMenuItem");
            this.categoryCheckAllMenuItem.Click += new System.EventHandler(this.categoryCheckAllMenuItem_Click);
            // 
            // categoryUncheckAllMenuItem
            // 
            this.categoryUncheckAllMenuItem.Name = "categoryUncheckAllMenuItem";
            resources.ApplyResources(this.categoryUncheckAllMenuItem, "categoryUncheckAllMenuItem");
            this.categoryUncheckAllMenuItem.Click += new System.EventHandler(this.categoryUncheckAllMenuItem_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            resources.ApplyResources(this.toolStripSeparator2, "toolStripSeparator2");
            // 
            // invertSelectionToolStripMenuItem1
            // 
            this.invertSelectionToolStripMenuItem1.Name = "invertSelectionToolStripMenuItem1";
            resources.ApplyResources(this.invertSelectionToolStripMenuItem1, "invertSelectionToolStripMenuItem1");
            this.invertSelectionToolStripMenuItem1.Click += new System.EventHandler(this.invertSelectionToolStripMenuItem1_Click);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // SelectPropertyPanel
            // 
            this.Controls.Add(this.label3);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.propertyGroupBox);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Name = "SelectPropertyPanel";
            resources.ApplyResources(this, "$this");
            this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi);
            this.propertyGroupBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).EndInit();
            this.contextMenuStrip.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.categoryContextMenu.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        /// <summary>
        /// Customized size dialog based on font size.
        /// </summary>
        /// <param name="factor"></param>
        /// <param name="specified"></param>
        protected override void ScaleControl(System.Drawing.SizeF factor, System.Windows.Forms.BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            // Adjust properties of controls for scale factor caused by DPI settings change.
            this.OnScaleControl(factor);
        }

        /// <summary>
        /// This event will only be fired when clicking on non-empty cell.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridView_CellMouseDown(object sender, System.Windows.Forms.DataGridViewCellMouseEventArgs e)
        {
            // Shouldn't update when click on the editable cell in the grid.
            if (dataGridView.IsCurrentCellInEditMode)
                return;

            dataGridView.Capture = true;

            rowIndexWhenMouseDown = e.RowIndex;

            // Left click
            if (e.RowIndex >=0 && (int)System.Windows.Forms.MouseButtons.Left == (int)e.Button )
            {
                System.Windows.Forms.DataGridViewRow selectedRow = dataGridView.Rows[e.RowIndex];
                if (selectedRows.Contains(selectedRow))
                {
                    return;
                }
                // If it is not one of current selected row, then start an new selection.
                bUpdateSelectRows = true;
                return;
            }

            // To prevent exception when press TAB, right click row header or
            // people use mouse to double click (The second click may not be
            // in the grid view and the view considers the whole row is selected).
            if (e.RowIndex >= 0 && (int)System.Windows.Forms.MouseButtons.Right == (int)e.Button)
            {
                try
                {
                    dataGridView.CurrentCell = dataGridView[e.ColumnIndex, e.RowIndex];
                }
                catch (System.InvalidOperationException)
                {
                    // Don't do any thing when operation fails
                }
                return;
            }
        }
        
        /// <summary>
        /// Update the data grid based on if we need to re-set selection
        /// </summary>
        private void UpdateSelection()
        {
            if (!bUpdateSelectRows)
            {
                foreach (System.Windows.Forms.DataGridViewRow row in selectedRows)
                {
                    row.Selected = true;
                }
                return;
            }

            // Clean up selected rows from last selection
            selectedRows.Clear();
            foreach (System.Windows.Forms.DataGridViewRow row in dataGridView.SelectedRows)
            {
                selectedRows.Add(row);
                // Highlight rows to visually correct wrong selections.
                row.Selected = true;
            }            
        }

        /// <summary>
        /// This event is to ensure capture is true and resource is release
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridView_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            UpdateSelection();
            dataGridView.Capture = false;
        }

        /// <summary>
        /// This event is to update current cell when an empty place is clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridView_CellClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0)
                return;

            // To prevent other column from getting focus
            dataGridView.CurrentCell = dataGridView[e.ColumnIndex, e.RowIndex];

            System.Windows.Forms.DataGridViewCheckBoxColumn columnCheckBox = dataGridView.Columns["CheckBox"] as System.Windows.Forms.DataGridViewCheckBoxColumn;

            // Click and there are more than one row has been selected.
            if (selectedRows.Count > 1 && e.ColumnIndex == columnCheckBox.Index)
            {
                System.Windows.Forms.DataGridViewRow rowClicked = dataGridView.Rows[e.RowIndex];

                // only do something when user clicks on one of selected rows.
                if (selectedRows.Contains(rowClicked))
                {
                    bool wasChecked = (bool)rowClicked.Cells[columnCheckBox.Index].Value;

                    // Invert value
                    rowClicked.Cells[columnCheckBox.Index].Value = !wasChecked;

                    // Other select rows are also effected.
                    foreach (System.Windows.Forms.DataGridViewRow selectedRow in selectedRows)
                    {
                        (selectedRow.Cells[columnCheckBox.Index] as System.Windows.Forms.DataGridViewCheckBoxCell).Value = (bool)(rowClicked.Cells[columnCheckBox.Index].Value);
                    }
                    // Do not rebuild the selection collection. 
                    bUpdateSelectRows = false;
                }
                else
                    bUpdateSelectRows = true;   // If click with mouse.

                // Update enable of next button
                EnableDisableNextButton();

                return;
            }           
            
            bUpdateSelectRows = true;
        }

        /// <summary>
        /// Enable the edit display name item only when a row was clicked.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void contextMenuStrip_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            System.Windows.Forms.ToolStripItem editItem = contextMenuStrip.Items[editDisplayNameToolStripMenuItem.Name];
            if (rowIndexWhenMouseDown < 0)
            {
                editItem.Enabled = false;
                return;
            }
            editItem.Enabled = true;
        }

        /// <summary>
        /// Check all of the properties in the grid.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void checkAllToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            using (RestoreScrollPosForDataGridView restore = new RestoreScrollPosForDataGridView(this.dataGridView))
            {
                // remove data source
                dataGridView.DataSource = null;

                foreach (System.Data.DataRow i in _propertyData.PropertyTable.Rows)
                {
                    i[checkboxId] = true;
                }

                // re-bind control to data source
                dataGridView.DataSource = bindingSource;

                if (dataGridView.Rows.Count > 0)
                {
                    // Enable the next button.
                    wizardManager.WizardBase.NavigateNext.Enabled = true;
                    return;
                }

                // Disable the next button.
                wizardManager.WizardBase.NavigateNext.Enabled = false;
            }
        }

        /// <summary>
        /// Uncheck all of the properties in the grid.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void unCheckAllToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            using (RestoreScrollPosForDataGridView restore = new RestoreScrollPosForDataGridView(this.dataGridView))
            {
                dataGridView.CurrentCell = null;

                // remove data source
                dataGridView.DataSource = null;

                foreach (System.Data.DataRow i in _propertyData.PropertyTable.Rows)
                {
                    i[checkboxId] = false;
                }

                // re-bind control to data source
                dataGridView.DataSource = bindingSource;

                // Nothing is checked, disable the next button.
                wizardManager.WizardBase.NavigateNext.Enabled = false;
            }
        }

        /// <summary>
        /// Start editing the display name of the row that was clicked.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void displayToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            dataGridView.CurrentCell = dataGridView[displayId, rowIndexWhenMouseDown];
            dataGridView.BeginEdit(true);
        }

        /// <summary>
        /// This function will be call once user clicks on a cell's content.
        /// </summary>
        /// <param name="ColumnIndex"></param>
        /// <param name="RowIndex"></param>
        private void CheckBoxCellContentChanged(int ColumnIndex, int RowIndex)
        {
            System.Windows.Forms.DataGridViewCheckBoxColumn columnCheckBox = dataGridView.Columns[checkboxId] as System.Windows.Forms.DataGridViewCheckBoxColumn;

            if (ColumnIndex != columnCheckBox.Index)
            {
                return;
            }

            // This list will contain all rows that are checked (1 or more will be added).
            System.Collections.Generic.List<int> cellsThatChecked = new System.Collections.Generic.List<int>();

            foreach (System.Windows.Forms.DataGridViewRow row in dataGridView.Rows)
            {
                if ((bool)(row.Cells[columnCheckBox.Index] as System.Windows.Forms.DataGridViewCheckBoxCell).Value)
                {
                    cellsThatChecked.Add(row.Index);
                }
            }

            bool bNextEnable;
            if (cellsThatChecked.Count > 1)
            {
                // If there are more than 1 items has been checked, just enable next button.
                bNextEnable = true;
            }
            else if (cellsThatChecked.Count == 1)
            {
                // If there is only one item checked, we need to make sure it is the current one.
                if (RowIndex != cellsThatChecked[0])
                {
                    bNextEnable = true;
                }
                else
                {
                    bNextEnable = (bool)dataGridView.Rows[RowIndex].Cells[columnCheckBox.Index].EditedFormattedValue;
                }
            }
            else
            {
                // No items have been checked, must be the current one.
                bNextEnable = (bool)dataGridView.Rows[RowIndex].Cells[columnCheckBox.Index].EditedFormattedValue;
            }

            // Set enable or disable based on our user has checked any items.
            wizardManager.WizardBase.NavigateNext.Enabled = bNextEnable;
        }

        /// <summary>
        /// This event is only fired when content change or you click on it.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridView_CellContentClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
        {
            CheckBoxCellContentChanged(e.ColumnIndex, e.RowIndex);
        }

        /// <summary>
        /// This event is only fired when cell double clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridView_CellContentDoubleClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
        {
            CheckBoxCellContentChanged(e.ColumnIndex, e.RowIndex);
        }

        /// <summary>
        /// Check all of the items in the category box. Filter the item in the data grid based on the new selection.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void categoryCheckAllMenuItem_Click(object sender, System.EventArgs e)
        {
            categoryListBox.BeginUpdate();
            for (int i = 0; i < categoryListBox.Items.Count; i++)
            {
                categoryListBox.SetItemChecked(i, true);
            }
            categoryListBox.EndUpdate();
            categoryListBox.Update();

            FilterByCategory();
        }

        /// <summary>
        /// Uncheck all of the item in the category box. Filter the items in the data grid based on the new selection.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void categoryUncheckAllMenuItem_Click(object sender, System.EventArgs e)
        {
            categoryListBox.BeginUpdate();
            for (int i = 0; i < categoryListBox.Items.Count; i++)
            {
                categoryListBox.SetItemChecked(i, false);
            }
            categoryListBox.EndUpdate();
            categoryListBox.Update();

            FilterByCategory();
        }

        /// <summary>
        /// Gets fired when someone changes any property of display name column.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridView_CellValidating(object sender, System.Windows.Forms.DataGridViewCellValidatingEventArgs e)
        {
            if (e.ColumnIndex != 3)
                return;

            string newDisplayName = e.FormattedValue.ToString();

            // Check empty name
            if (newDisplayName == null || string.Empty == newDisplayName)
            {
                Autodesk.AutoCAD.Internal.AcadTaskDialogs.ShowInvalidNameEmptyNameTD(LocalResources.GetString("InvalidDisplayTDName"), LocalResources.GetString("InvalidTDName"), Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle);
                e.Cancel = true;
                return;
            }

            // Check invalid character
            char[] invalidChar = Autodesk.AutoCAD.DataExtraction.DxReport.GetInvalidCharsForDispName();
            if (newDisplayName.IndexOfAny(invalidChar) != -1)
            {
                Autodesk.AutoCAD.Internal.AcadTaskDialogs.ShowInvalidNameUnsupportedCharactersTD(LocalResources.GetString("InvalidDisplayTDName"), LocalResources.GetString("InvalidTDName"), Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle);
                e.Cancel = true;
                return;
            }

            // Check duplicate name
            foreach (System.Windows.Forms.DataGridViewRow row in dataGridView.Rows)
            {
                if (row.Index != e.RowIndex && string.Compare((row.Cells[displayId]).Value as string, newDisplayName, System.StringComparison.Ordinal) == 0)
                {
                    Autodesk.AutoCAD.Internal.AcadTaskDialogs.ShowDuplicateNameErrorTD(LocalResources.GetString("InvalidDisplayTDName"), newDisplayName, Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle);
                    e.Cancel = true;
                    return;
                }
            }

            return;
        }

        /// <summary>
        /// If bSave is true, save the view state to the underlying data.
        /// </summary>
        /// <param name="bSave"></param>
        private void DoDataExchange(bool bSave)
        {
            if (bSave)
            {
                _propertyData.SelectedProperties.Clear();

                foreach (System.Windows.Forms.DataGridViewRow row in dataGridView.Rows)
                {
                    if ((bool)(row.Cells[checkboxId]).Value)
                    {
                        _propertyData.SelectedProperties.Add((row.Cells[globalnameId]).Value as string);
                    }
                }

                _propertyData.UnSelectedCategories.Clear();
                foreach (string str in categoryListBox.Items)
                {
                    _propertyData.UnSelectedCategories.Add(str);
                }
                foreach (string str in categoryListBox.CheckedItems)
                {
                    _propertyData.UnSelectedCategories.Remove(str);
                }

                _propertyData.SaveCommittedSelection();
            }
        }

        /// <summary>
        /// If the next button is pressed make sure the data is checked and valid.
        /// </summary>
        /// <returns></returns>
        public override bool TryNext()
        {
            DoDataExchange(true);

            return wizardManager.DataExtractionManager.PopulateReportTable(false);
        }

        /// <summary>
        /// If the Previous button is pressed save the data to wizardData.
        /// </summary>
        /// <returns></returns>
        public override bool TryPrevious()
        {
            DoDataExchange(true);

            return true;
        }

        /// <summary>
        /// Adjust column width of last column. 
        /// </summary>
        private void AdjustLastColumnWidth()
        {
            dataGridView.Columns[categoryId].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridView.Columns[categoryId].MinimumWidth = dataGridView.Columns[categoryId].Width;

            dataGridView.Columns[categoryId].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            dataGridView.Columns[categoryId].Resizable = System.Windows.Forms.DataGridViewTriState.True;
        }

        /// <summary>
        /// This function go over all the rows. If there is at least one row has been 
        /// checked, enable next button. Otherwise, disable the next button. 
        /// </summary>
        private void EnableDisableNextButton()
        {
            // Remove focus on the category control.
            dataGridView.CurrentCell = null;

            // Go over all rows to see if one of it has been checked.
            foreach (System.Windows.Forms.DataGridViewRow row in dataGridView.Rows)
            {
                if ((bool)row.Cells[checkboxId].Value)
                {
                    // Enable the next button.
                    wizardManager.WizardBase.NavigateNext.Enabled = true;
                    return;
                }
            }

            // Disable the next button.
            wizardManager.WizardBase.NavigateNext.Enabled = false;
        }

        /// <summary>
        /// called to initialize the panel. 
        /// </summary>
        public override void InitPanel()
        {
            if (_propertyData.SelectAllProperty)
            {
                // remove data source
                dataGridView.DataSource = null;

                _propertyData.SelectAll();

                // re-bind control to data source
                dataGridView.DataSource = bindingSource;    

                _propertyData.SelectAllProperty = false;
            }
            else
            {
                // remove data source
                dataGridView.DataSource = null;

                _propertyData.Merge();

                // re-bind control to data source
                dataGridView.DataSource = bindingSource;
            }

            // Programtically adjust width of the last column
            AdjustLastColumnWidth();

            PopulateCategoryListBox();

            // Select first cell to avoid exception when press CTRL-E.
            if (dataGridView.Rows.Count > 0 && dataGridView.Columns.Count > 0)
                dataGridView.CurrentCell = dataGridView[0, 0];

            DoDataExchange(false);  // Update the view
            _propertyData.Dirty = false;

            EnableDisableNextButton();
        }

        /// <summary>
        /// Put unique category name to the check list box and select item based on user's previous selection.
        /// </summary>
        private void PopulateCategoryListBox()
        {
            System.Collections.Generic.List<string> categoryList = new System.Collections.Generic.List<string>();
            foreach (System.Data.DataRow row in _propertyData.PropertyTable.Rows)
            {
                string category = row[categoryId] as string;
                if (!categoryList.Contains(category))
                    categoryList.Add(category);
            }

            // Sort the item so search from previous selection can be faster.
            categoryList.Sort();

            // Fill list to ListBox
            categoryListBox.Items.Clear();
            foreach (string category in categoryList)
            {
                categoryListBox.Items.Add(category);
            }

            // Merge checked state of list box
            MergeCategoryList();

            // Invoke filter by category function
            FilterByCategory();
        }

        /// <summary>
        /// Merge previous selected categories.
        /// </summary>
        private void MergeCategoryList()
        {
            categoryListBox.BeginUpdate();
            for (int i = 0; i < categoryListBox.Items.Count; i++)
            {
                if (!_propertyData.UnSelectedCategories.Contains(categoryListBox.Items[i] as string))
                {
                    categoryListBox.SetItemChecked(i, true);
                }
            }
            categoryListBox.EndUpdate();
        }

        /// <summary>
        /// Filter the grid again when the selection in the category list changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void categoryListBox_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            FilterByCategory();
        }

        /// <summary>
        /// This function make sure the table is filtered based on check item inside the check list box.
        /// </summary>
        private void FilterByCategory()
        {
            System.Text.StringBuilder filterString = new System.Text.StringBuilder();
            for (int i = 0; i < categoryListBox.CheckedItems.Count; i++)
            {
                filterString.Append("'");
                filterString.Append((categoryListBox.CheckedItems[i] as string ?? string.Empty).Replace("'", "''"));
                filterString.Append("', ");
            }

            System.Data.DataView view = bindingSource.DataSource as System.Data.DataView;

            if (categoryListBox.CheckedItems.Count > 0)
            {
                view.RowFilter = string.Format("Category in ({0})", filterString.ToString());
            }
            else
            {
                view.RowFilter = "Category = ''";
            }

            EnableDisableNextButton();
        }

        private void categoryListBox_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            int idx = categoryListBox.IndexFromPoint(e.X, e.Y);

            if (idx < 0)
                return;

            string displayName = categoryListBox.Items[idx].ToString();

            if (string.Compare(toolTip.GetToolTip(categoryListBox), displayName, System.StringComparison.Ordinal) != 0)
            {
                toolTip.SetToolTip(categoryListBox, displayName);
            }
        }

        private void invertSelectionToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            using (RestoreScrollPosForDataGridView restore = new RestoreScrollPosForDataGridView(this.dataGridView))
            {
                // remove data source
                dataGridView.DataSource = null;

                foreach (System.Data.DataRow i in _propertyData.PropertyTable.Rows)
                {
                    i[checkboxId] = !(bool)i[checkboxId];
                }
                
                // re-bind control to data source
                dataGridView.DataSource = bindingSource;

                if (dataGridView.Rows.Count > 0)
                {
                    // Enable the next button.
                    wizardManager.WizardBase.NavigateNext.Enabled = true;
                    return;
                }

                // Disable the next button.
                wizardManager.WizardBase.NavigateNext.Enabled = false;
            }
        }

        private void invertSelectionToolStripMenuItem1_Click(object sender, System.EventArgs e)
        {
            categoryListBox.BeginUpdate();
            for (int i = 0; i < categoryListBox.Items.Count; i++)
            {
                categoryListBox.SetItemChecked(i,!categoryListBox.GetItemChecked(i));
            }
            categoryListBox.EndUpdate();
            categoryListBox.Update();

            FilterByCategory();
        }

        /// <summary>
        /// This function is to deal with when people hit escape in the middle of editing.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridView_EditingControlShowing(object sender, System.Windows.Forms.DataGridViewEditingControlShowingEventArgs e)
        {
            if (dataGridView.EditingControl != null)
                dataGridView.EditingControl.PreviewKeyDown += EditingControl_PreviewKeyDown;
        }

        /// <summary>
        /// Cancels editing when ESC is pressed in the editing control.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void EditingControl_PreviewKeyDown(object sender, System.Windows.Forms.PreviewKeyDownEventArgs e)
        {
 	        if (e.KeyData == System.Windows.Forms.Keys.Escape)
            {
                // Remove OnPreviewKeyDown first
                System.Windows.Forms.Control Editor = sender as System.Windows.Forms.Control;
                if (Editor != null)
                    Editor.PreviewKeyDown -= EditingControl_PreviewKeyDown;

                // Cancel editing when current preview KeyDown is ESC
                dataGridView.CancelEdit();
                dataGridView.EndEdit();
            }
        }

        private void categoryListBox_Click(object sender, System.EventArgs e)
        {
            // Get the current mouse coordinates and convert to client coordinates.
            System.Drawing.Point p = categoryListBox.PointToClient(new System.Drawing.Point(System.Windows.Forms.Control.MousePosition.X, System.Windows.Forms.Control.MousePosition.Y));

            bool bClear = true;
            // Empty space where there is no item are listed, or mouse is located after the last item.
            for (int i = 0; i < categoryListBox.Items.Count; i++)
            {
                if (categoryListBox.GetItemRectangle(i).Contains(p))
                {
                    bClear = false;
                    break;
                }
            }

            if (bClear)
            {
                for (int i=0; i<categoryListBox.Items.Count; i++)
                {
                    categoryListBox.SetSelected(i, false);
                }
            }
        }

        private void categoryListBox_Enter(object sender, System.EventArgs e)
        {
            if (categoryListBox.SelectedIndex == -1 && categoryListBox.Items.Count > 0)
            {
                // Must get enter the categoryListBox, set the first item as current and selected.
                categoryListBox.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Post-handle left button MouseUp event to enable cell click features of
        /// dataGridView.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridView_CellMouseUp(object sender, System.Windows.Forms.DataGridViewCellMouseEventArgs e)
        {
            if (e.RowIndex >= 0)
            {
                System.Windows.Forms.DataGridViewRow row = dataGridView.Rows[e.RowIndex];

                // Rebuild the selection when the row is not one of the selected rows.
                if (!selectedRows.Contains(row))
                {
                    bUpdateSelectRows = true;
                }
            }
        }

        /// <summary>
        /// Post-handle space key and enter key KeyUp event to enable cell click features of
        /// dataGridView.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridView_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.Space)
            {
                // Only do stuff when there is more than two rows have been selected.
                if (dataGridView.SelectedRows.Count > 1)
                {
                    System.Windows.Forms.DataGridViewRow rowHighlighted = dataGridView.SelectedRows[0];

                    System.Windows.Forms.DataGridViewCheckBoxColumn columnCheckBox = dataGridView.Columns["CheckBox"] as System.Windows.Forms.DataGridViewCheckBoxColumn;

                    bool wasChecked = (bool)rowHighlighted.Cells[columnCheckBox.Index].Value;

                    // Invert value
                    rowHighlighted.Cells[columnCheckBox.Index].Value = !wasChecked;

                    // Other select rows are also effected.
                    foreach (System.Windows.Forms.DataGridViewRow row in dataGridView.SelectedRows)
                    {
                        System.Windows.Forms.DataGridViewCheckBoxCell cell = row.Cells[columnCheckBox.Index] as System.Windows.Forms.DataGridViewCheckBoxCell;

                        if (Autodesk.AutoCAD.Internal.DebugUtil.Verify(cell != null))
                        {
                            cell.Value = (bool)(rowHighlighted.Cells[columnCheckBox.Index].Value);
                        }
                    }

                    // Update enable of next button
                    EnableDisableNextButton();

                    // Do not rebuild the selection collection. 
                    bUpdateSelectRows = false;

                    UpdateSelection();
                }
            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Enter ||
                     e.KeyCode == System.Windows.Forms.Keys.Down ||
                     e.KeyCode == System.Windows.Forms.Keys.Up )
            {
                // re-build the selection collection
                bUpdateSelectRows = true;

                UpdateSelection();
            }
            return;
        }

        private void dataGridView_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if ((GetKeyState(VK_SHIFT) < 0) && e.KeyCode == System.Windows.Forms.Keys.Home)
            {
                int nSelRowMinIdx = 0;
                foreach (System.Windows.Forms.DataGridViewRow row in dataGridView.SelectedRows)
                {
                    if (row.Index > nSelRowMinIdx)
                        nSelRowMinIdx = row.Index;
                }
                for (int i = 0; i < (int)nSelRowMinIdx; i++)
                {
                    dataGridView.Rows[i].Selected = true;
                }
                bUpdateSelectRows = true;
                UpdateSelection();
                return;
            }

            if ((GetKeyState(VK_SHIFT) < 0) && e.KeyCode == System.Windows.Forms.Keys.End)
            {
                int nMinIdx = dataGridView.Rows.Count - 1;
                foreach (System.Windows.Forms.DataGridViewRow row in dataGridView.SelectedRows)
                {
                    if (row.Index < (int)nMinIdx)
                        nMinIdx = row.Index;
                }
                for (int i = (int)nMinIdx; i< dataGridView.Rows.Count; i++)
                {
                    dataGridView.Rows[i].Selected = true;
                }
                bUpdateSelectRows = true;
                UpdateSelection();
                return;
            }
        }

        /// <summary>
        /// GetKeyState is used so that we can do multiple-select by Shift+Home/End.
        /// </summary>
        /// <param name="nVirtKey"></param>
        /// <returns></returns>
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern System.Int16 GetKeyState(int nVirtKey);

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.GroupBox propertyGroupBox;
        private Autodesk.AutoCAD.Windows.AutomationDataGridView dataGridView;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem checkAllToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem uncheckAllToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem editDisplayNameToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.CheckedListBox categoryListBox;
        private System.Windows.Forms.ContextMenuStrip categoryContextMenu;
        private System.Windows.Forms.ToolStripMenuItem categoryCheckAllMenuItem;
        private System.Windows.Forms.ToolStripMenuItem categoryUncheckAllMenuItem;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ToolTip toolTip;
        private System.Windows.Forms.ToolStripMenuItem invertSelectionToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem invertSelectionToolStripMenuItem1;
        #endregion

        // The effected rows
        System.Collections.Generic.List<System.Windows.Forms.DataGridViewRow> selectedRows = new System.Collections.Generic.List<System.Windows.Forms.DataGridViewRow>();

        // Rebuild the selection collection only if this value is true.
        bool bUpdateSelectRows = true;

        private System.Windows.Forms.BindingSource bindingSource;
        PropertyPanelData _propertyData;    // Panel's UI Status
        int rowIndexWhenMouseDown;          

        private const int checkboxId = 0;
        private const int globalnameId = 1;
        private const int propertyId = 2;
        private const int displayId = 3;
        private const int categoryId = 4;
        private const int VK_SHIFT = 0x10;  // Shift key
    }
}
