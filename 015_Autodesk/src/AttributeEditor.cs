/*
 * Shows the properties of a connection point on a drawing block reference in a two-column
 * name/value grid, lets the user edit them, and writes them back when OK is pressed. The
 * constructor wraps the block reference in ConnectionPointReferenceUtil and fills the grid. Pipe
 * size, pipe units and end type get combo cells bound to lists; the other properties get text
 * cells. Each name cell's Tag holds the stored property key, so Save can map display names back to
 * keys. The recorded unit and size row indexes let a change in the unit combo rebind the size
 * list.
 */
using Autodesk.Interop.ConnectionPoint;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DatabaseService = Autodesk.AutoCAD.DatabaseServices;

public partial class  AttributeEditor : Form
{
    public  AttributeEditor(DatabaseService.BlockReference br, bool isFromXRef)
    {
        // InitializeComponent must run first because the grid, labels and layout it creates are
        // used below; _isFromXRef must also be set before the grid is filled, because filling
        // reads it.
        InitializeComponent();
        _cp = new ConnectionPointReferenceUtil(br);
        _isFromXRef = isFromXRef;
        InitializeDataGridContents();
    }

    private void InitializeDataGridContents()
    {
        // When there is no block reference, a message is shown but the grid is still built.
        if (_cp.BlockReference == null)
        {
            MessageBox.Show(LocalResources.IDS_ABC_BLOCK_NULL);
        }

        InitializeConnectorData();
    }

    /// <summary>
    /// Gets the combobox data source according to the key
    /// </summary>
    /// <param name="key"></param>
    /// <returns></returns>
    private List<BindingObject> GetBindingSource(string key)
    {
        // Pipe size lists depend on the current unit: a unit equal to the imperial resource string
        // loads English sizes, and any other value, including a null unit when no "Pipe Units"
        // property exists, loads metric sizes. Unrecognized keys get null, meaning no list.
        switch (key)
        {
            case PIPE_SIZE:
                return ConnectorUtils.LoadNominalSizes(_unit == LocalResources.IDS_ABC_IMPERIAL
                    ? DatabaseService.Unit.English
                    : DatabaseService.Unit.Metric);
            case PIPE_UNIT:
                return ConnectorUtils.LoadUints();
            case END_TYPE:
                return ConnectorUtils.LoadEndTypes();
            default:
                return null;
        }
    }

    /// <summary>
    /// Initializes connector properties in the data grid
    /// </summary>
    private void InitializeConnectorData()
    {
        // Set ReadOnly property of the DataGridView to true if the block is from an external reference (XRef), as data cannot be modified in this case
        if (_isFromXRef)
        {
            // Only reached when _isFromXRef is true, so this makes the whole grid read-only and
            // greys its background.
            _myDataGridView.ReadOnly = _isFromXRef;
            _myDataGridView.BackgroundColor = System.Drawing.SystemColors.Control;
        }

        DataGridViewColumn dgCol1 = new DataGridViewColumn(new DataGridViewTextBoxCell());
        dgCol1.HeaderText = LocalResources.IDS_ABC_GRID_COL_NAME;
        dgCol1.ReadOnly = true;
        dgCol1.DefaultCellStyle.Font = new System.Drawing.Font(new System.Drawing.FontFamily("Microsoft Sans Serif"), 8, System.Drawing.FontStyle.Bold);

        DataGridViewColumn dgCol2 = new DataGridViewColumn(new DataGridViewTextBoxCell());
        dgCol2.HeaderText = LocalResources.IDS_ABC_GRID_COL_VALUE;

        _myDataGridView.Columns.Add(dgCol1);
        _myDataGridView.Columns.Add(dgCol2);

        // Doubles whatever header height the grid already has.
        _myDataGridView.ColumnHeadersHeight = _myDataGridView.ColumnHeadersHeight * 2;
        _myDataGridView.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised;

        Dictionary<string, string> dic = _cp.GetProperties();
        // _unit is read before the loop, so the pipe size list is bound with the right unit
        // whatever order the dictionary returns the keys in.
        if (dic.ContainsKey(PIPE_UNIT))
        {
            _unit = dic[PIPE_UNIT];
        }

        var hiddenProperties = ConnectorUtils.GetHiddenProperties();
        foreach (KeyValuePair<string, string> kvp in dic)
        {
            if (hiddenProperties.Contains(kvp.Key))
            {
                continue;
            }

            // These three keys get combo cells. The key is kept in Style.Tag because the editing
            // and validating handlers receive the cell style, not the row.
            if (kvp.Key == PIPE_SIZE || kvp.Key == PIPE_UNIT || kvp.Key == END_TYPE)
            {
                DataGridViewTextBoxCell nameCell = new DataGridViewTextBoxCell();
                nameCell.Value = ConnectorUtils.GetPropertyNameDisplayName(kvp.Key);
                nameCell.Tag = kvp.Key;

                DataGridViewComboBoxCell valueCell = new DataGridViewComboBoxCell();
                valueCell.DataSource = GetBindingSource(kvp.Key);
                valueCell.ValueMember = "ValueMember";
                valueCell.DisplayMember = "DisplayMember";
                valueCell.Style.Tag = kvp.Key;

                // The stored value is assigned only when a list was bound.
                if (valueCell.DataSource != null)
                {
                    valueCell.Value = kvp.Value;
                }

                DataGridViewRow row = new DataGridViewRow();
                row.Cells.Add(nameCell);
                row.Cells.Add(valueCell);

                // The row indexes stay at -1 when the property is absent, and the unit and size
                // handlers check for that.
                var rowIndex = _myDataGridView.Rows.Add(row);
                if (kvp.Key == PIPE_UNIT)
                {
                    _pipeUnitRowIndex = rowIndex;
                }
                else if (kvp.Key == PIPE_SIZE)
                {
                    _pipeSizeRowIndex = rowIndex;
                }
            }
            else
            {
                // Plain properties become text rows; the key in the name cell's Tag lets Save
                // write the value back under its stored name rather than its display name.
                var rowIndex = _myDataGridView.Rows.Add(ConnectorUtils.GetPropertyNameDisplayName(kvp.Key), kvp.Value);
                _myDataGridView.Rows[rowIndex].Cells[0].Tag = kvp.Key;
                if (kvp.Key == DOMAIN)
                {
                    // The Domain row is shown greyed and cannot be edited.
                    _myDataGridView.Rows[rowIndex].ReadOnly = true;
                    _myDataGridView.Rows[rowIndex].DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
                }
            }
        }

        // The advanced panel shows the connection point's name, GUID and the handle it is attached
        // to.
        RegAppNameLable.Text = _cp.Name;
        GUIDLable.Text = _cp.Guid.ToString();
        DWGHandleLable.Text = _cp.AttachedTo.ToString();
    }

    /// <summary>
    /// Triggered when the mouse is up
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void Grid_MouseUp(object sender, MouseEventArgs e)
    {
        var hit_test_info = ((DataGridView)sender).HitTest(e.X, e.Y);
        // Debug
        Console.WriteLine(hit_test_info);
        Console.WriteLine(hit_test_info.Type);
        Console.WriteLine(hit_test_info.RowIndex);
        Console.WriteLine(hit_test_info.ColumnIndex);
    }

    private void buttonCancel_Click(object sender, EventArgs e)
    {
        Close();
    }

    private void buttonOK_Click(object sender, EventArgs e)
    {
        Save();
        Close();
    }

    private void AdvancedBtn_Click(object sender, EventArgs e)
    {
        // The last layout row holds the advanced panel. A height of 0 hides it; the button
        // switches it to 100 and shows the up chevron, and the next click collapses it again.
        var rowStyle = LayerOut.RowStyles[LayerOut.RowCount - 1];
        if (rowStyle.Height == 0f)
        {
            AdvancedBtn.BackgroundImage = LocalResources.ChovrenUp;
            rowStyle.Height = 100;
        }
        else
        {
            AdvancedBtn.BackgroundImage = LocalResources.ChovrenDown;
            rowStyle.Height = 0;
        }
    }

    public void Save()
    {
        try
        {
            if (_cp.BlockReference == null)
            {
                return;
            }

            // Properties are reloaded first, so keys with no grid row, such as hidden ones, keep
            // their stored values while each grid row overwrites or adds its own key.
            var dic = _cp.GetProperties();
            foreach (DataGridViewRow row in _myDataGridView.Rows)
            {
                if (row.IsNewRow)
                {
                    continue;
                }

                // The name cell shows the display name; a stored property keeps its key in the Tag,
                // and a row the user added is saved under the name typed.
                var name = row.Cells[0].Tag as string ?? row.Cells[0].Value as string;
                if (!string.IsNullOrEmpty(name))
                {
                    // A cell with no value is saved as an empty string.
                    dic[name] = row.Cells[1].Value?.ToString() ?? "";
                }
            }

            _cp.SetProperties(dic);
        }
        catch (Exception ex)
        {
            // Errors are only reported, so OK still closes the form after a failed save.
            MessageBox.Show(ex.Message);
        }
    }

    private void DataGridView_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
    {
        _cb = e.Control as ComboBox;
        // The handler is removed before it is added so it is attached once even when the grid
        // reuses the same combo control. It is attached only when the pipe unit row is being
        // edited.
        if (_cb != null && _pipeUnitRowIndex == _myDataGridView.CurrentCell.RowIndex)
        {
            _cb.SelectedIndexChanged -= new EventHandler(cb_SelectedIndexChanged);
            _cb.SelectedIndexChanged += new EventHandler(cb_SelectedIndexChanged);
        }

        if (_cb != null)
        {
            if (e.CellStyle.Tag != null && (e.CellStyle.Tag.ToString() == PIPE_SIZE || e.CellStyle.Tag.ToString() == END_TYPE))
            {
                // Size and end type combos use the list-only style; other combos keep their
                // default style.
                _cb.DropDownStyle = ComboBoxStyle.DropDownList;
            }
        }
    }

    private void cb_SelectedIndexChanged(object sender, EventArgs e)
    {
        ComboBox cb = sender as ComboBox;
        // rebind pipe size
        _unit = ((BindingObject)cb.SelectedItem).ValueMember.ToString();
        var dataSource = GetBindingSource(PIPE_SIZE);
        // Without a Pipe Size row (index -1) there is no size cell to rebind.
        DataGridViewComboBoxCell sizeCell = _pipeSizeRowIndex < 0 ? null : _myDataGridView.Rows[_pipeSizeRowIndex].Cells[1] as DataGridViewComboBoxCell;
        if (sizeCell != null && dataSource != null)
        {
            sizeCell.DataSource = dataSource;
            sizeCell.ValueMember = "ValueMember";
            sizeCell.DisplayMember = "DisplayMember";
            sizeCell.Value = dataSource.First().ValueMember;
        }
    }

    private void _myDataGridView_CellEndEdit(object sender, DataGridViewCellEventArgs e)
    {
        if (_cb != null)
        {
            // Detaching here stops later edits in other combo cells from rebinding the size list.
            _cb.SelectedIndexChanged -= new EventHandler(cb_SelectedIndexChanged);
        }

        if (e.RowIndex != _myDataGridView.NewRowIndex)
        {
            // Once an edit ends, the name cell of that row is locked, so a row the user just added
            // keeps the name that was typed.
            _myDataGridView.Rows[e.RowIndex].Cells[0].ReadOnly = true;
        }
    }
    

    private void _myDataGridView_CellClick(object sender, DataGridViewCellEventArgs e)
    {
        // Header clicks have a row index of -1 and are ignored.
        if (e.RowIndex < 0)
        {
            return;
        }

        // Name cells are editable only on the new row, where the user types the new property's
        // name.
        if (e.ColumnIndex == 0)
        {
            if (_myDataGridView.NewRowIndex == e.RowIndex)
            {
                _myDataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly = false;
            }
            else
            {
                return;
            }
        }

        // Starting the edit raises EditingControlShowing, which sets _cb to the combo or to null,
        // so the drop-down opens only for combo cells.
        _myDataGridView.BeginEdit(true);
        if (_cb != null)
        {
            _cb.DroppedDown = true;
        }
    }

    private void _myDataGridView_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
    {
        var cell = _myDataGridView[e.ColumnIndex, e.RowIndex] as DataGridViewComboBoxCell;
        if (cell != null && cell.Style.Tag != null)
        {
            try
            {
                var newValue = e.FormattedValue.ToString();
                var dataSource = cell.DataSource as List<BindingObject>;
                if (cell.Style.Tag.ToString() == PIPE_SIZE)
                {
                    // The size suffix is stripped and the rest must parse as a number; otherwise a
                    // message is shown and the value is left unchanged.
                    newValue = newValue.Replace(ConnectorUtils.SubFix, "").Trim();
                    if (double.TryParse(newValue, out double result) == false)
                    {
                        MessageBox.Show(LocalResources.IDS_ABC_ERR_INPUT_ND);
                        return;
                    }

                    BindingObject bo = new BindingObject { 
                        ValueMember = newValue,
                        DisplayMember = BindingObject.GetNDFormatValue(newValue)
                    };
                    // A value already in the list is just selected. A new one is appended and the
                    // list rebound so the combo accepts it.
                    if (dataSource.Contains(bo))
                    {
                        cell.Value = newValue;
                        return;
                    }

                    dataSource.Add(bo);
                    cell.DataSource = dataSource;
                }
                else if (cell.Style.Tag.ToString() == END_TYPE)
                {
                    BindingObject bo = new BindingObject { ValueMember = newValue, DisplayMember = newValue };
                    if (dataSource.Contains(bo))
                    {
                        cell.Value = newValue;
                        return;
                    }

                    dataSource.Add(bo);
                    cell.DataSource = dataSource;
                }

                // Pipe unit cells match neither branch and take the typed value directly.
                cell.Value = newValue;
            }
            catch
            {
                // Any exception cancels validation and keeps the user in the cell.
                e.Cancel = true;
            }
        }
    }  
    private void _myDataGridView_DataError(object sender, DataGridViewDataErrorEventArgs e)
    {
        // Handling the event stops the grid from showing its default error dialog.
        e.Cancel = false;
    }

    private void buttonHelp_Click(object sender, EventArgs e)
    {
        // Opens the host application's help for the connection point topic.
        Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, "AutodeskConnectionPoint");
    }
}
