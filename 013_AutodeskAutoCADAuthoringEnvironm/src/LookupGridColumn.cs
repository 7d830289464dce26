using System;
using System.Collections;
using System.Data;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    /// <summary>
    /// Text column whose cells can be edited through a drop-down laid over the grid's text editor
    /// when the row is invertible or the column has a constraint list.
    /// </summary>
    class LookupGridColumn : DataGridViewTextBoxColumn
    {
        public LookupColumn LookupColumn
        {
            get
            {
                return mLookupColumn;
            }
        }


        public LookupGridColumn()
        {
            SelectedOnHeader = false;
        }


        public LookupGridColumn(LookupColumn lc)
        {
            mLookupColumn = lc;
            SelectedOnHeader = false;
            Width = 100;

            //setup the combobox for the invertible 
            mInvertibleConstraints = new ArrayList();
            // Order sets the list order: invertible first, not invertible second.
            mInvertibleConstraints.Add(new ConstraintValue(true, LocalResources.GetString("OutputInvertible")));
            mInvertibleConstraints.Add(new ConstraintValue(false, LocalResources.GetString("OutputNotInvertible")));
        }

        public bool SelectedOnHeader
        {
            get;
            set;
        }

        public void Reset()
        {
            SelectedOnHeader = false;
        }

        public bool IsComboBoxCell(LookupGrid ownerGrid)
        {
            if (mbInvertibleCell)
            {
                return true;
            }

            // Constraint lists are offered only when the grid is not in output mode.
            if (!ownerGrid.Output)
            {
                // The lookup column has constraints and is a constraint list type we should
                // treat this as a combo box.
                if (mLookupColumn.HasConstraint && mLookupColumn.Constraint.HasList)
                {
                    return true;
                }
            }

            return false;
        }

        // when getting the combobox cell value for committing, we need to check
        // whether the combobox has been changed. If it is changed, we need to remap
        // the value according to the constraint. Otherwise, the original display text
        // will be set
        public object GetComboBoxValue(Object rawValue)
        {
            // Null when no drop-down edit is active, for example after the editor has been torn
            // down.
            if (comboboxInfo == null)
            {
                return null;
            }

            // Once the user has picked a value the raw cell value is used; otherwise the text
            // captured when editing started is returned unchanged.
            if (comboboxInfo.IsTextChanged)
            {
                return rawValue;
            }

            return comboboxInfo.OriginalDisplayText;
        }

        // we will use a regular text box cell to editing the combo box cell
        public void ShowComboBoxForEditing(int rowIndex, int columnIndex, DataRow rowData, LookupGrid ownerGrid,
            CurrencyManager source, Control editingControl)
        {
            // Must be set before IsComboBoxCell, which returns true for any cell of an invertible
            // row regardless of grid mode.
            mbInvertibleCell = LookupTable.IsInvertibleRow(rowData);
            if (!IsComboBoxCell(ownerGrid))
            {
                // If this is not combo box cell, don't take actions
                return;
            }

            TextBox cellEditingTextBox = editingControl as TextBox;

            // we need to disable the default textbox since combo box cell
            // consists of a text box and a ComboBox control
            cellEditingTextBox.Enabled = false;

            ComboBox comboBoxEditor = new ComboBox();
            cellEditingTextBox.Parent.Controls.Add(comboBoxEditor);

            // if the text box is going invisible, we need to remove the combobox control
            cellEditingTextBox.VisibleChanged += CellEditingTextBox_VisibleChanged;

            comboBoxEditor.Left = 0;
            comboBoxEditor.Top = 0;
            comboBoxEditor.Dock = DockStyle.Fill;

            ArrayList comboBoxContents;

            if (mbInvertibleCell)
            {
                comboBoxContents = mInvertibleConstraints;
            }
            else
            {
                // fill the contents with the UI values
                comboBoxContents = mLookupColumn.Constraint.List;
            }

            foreach (ConstraintValue cv in comboBoxContents)
            {
                comboBoxEditor.Items.Add(cv);
            }

            // DropDownList limits input to the listed values, so an unmatched old text leaves
            // nothing selected.
            comboBoxEditor.DropDownStyle = ComboBoxStyle.DropDownList;

            // display the old value inside the combo box
            if (cellEditingTextBox.Text.Length > 0)
            {
                comboBoxEditor.Text = cellEditingTextBox.Text;
            }
            else
            {
                // if the cell is empty, set it back to null (the selected index is
                // set to -1)
                comboBoxEditor.SelectedItem = null;
            }

            // The text box is kept in Tag so change handlers can copy the selection back into it.
            comboBoxEditor.Tag = cellEditingTextBox;
            comboBoxEditor.BringToFront();
            comboBoxEditor.Focus();

            // don't care about old values
            comboBoxEditor.TextChanged += CellEditingComboBox_TextChanged;
            comboBoxEditor.SelectedIndexChanged += ComboBox_SelectedIndexChanged;

            // Created last, so the handlers never see a stale record from an earlier edit.
            comboboxInfo = new ComboBoxEditingInfo
            {
                ComboBox = comboBoxEditor,
                OriginalDisplayText = cellEditingTextBox.Text,
                IsTextChanged = false
            };
        }

        /// <summary>
        /// sync the old text box's text with the combo box's text
        /// </summary>
        /// <param name="comboObj"></param>
        private void ComboBoxTextChanged(Object comboObj)
        {
            ComboBox curComboBox = comboObj as ComboBox;
            TextBox oldTextBox = curComboBox.Tag as TextBox;

            // Picking an invertible option writes the flag straight to the column descriptor, not
            // just to the cell text.
            if (mbInvertibleCell)
            {
                // if this is invertible cell, store the selected value to the invertable field
                ConstraintValue inverible = (ConstraintValue)curComboBox.SelectedItem;
                if (inverible != null)
                {
                    mLookupColumn.LookupColumnDescriptor.IsInvertible = (bool)inverible.Value;
                }
            }

            // update the display test
            oldTextBox.Text = curComboBox.Text;

            // set text changed flag to true
            comboboxInfo.IsTextChanged = true;
        }

        private void ComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            ComboBoxTextChanged(sender);
        }

        private void CellEditingComboBox_TextChanged(object sender, EventArgs e)
        {
            ComboBoxTextChanged(sender);
        }

        private void CellEditingTextBox_VisibleChanged(object sender, EventArgs e)
        {
            TextBox editingTextBox = sender as TextBox;
            // the event makes the textbox visible initially, we don't need to take
            // actions at this moment
            if (editingTextBox.Visible)
            {
                return;
            }

            if (comboboxInfo == null)
            {
                return;
            }

            // Unhooked first so a later hide of the same reused text box does not run cleanup
            // again.
            editingTextBox.VisibleChanged -= CellEditingTextBox_VisibleChanged;
            ComboBox curComboBox = comboboxInfo.ComboBox;
            curComboBox.Tag = null;
            // Cleared before the control is removed, so GetComboBoxValue returns null from this
            // point on.
            comboboxInfo = null;

            editingTextBox.Enabled = true;
            curComboBox.TextChanged -= CellEditingComboBox_TextChanged;
            curComboBox.SelectedIndexChanged -= ComboBox_SelectedIndexChanged;
            editingTextBox.Parent.Controls.Remove(curComboBox);

            curComboBox.Dispose();
        }


        #region private and member fields

        private LookupColumn mLookupColumn;
        private bool mbInvertibleCell;
        private ArrayList mInvertibleConstraints;
        private ComboBoxEditingInfo comboboxInfo;
        internal class ComboBoxEditingInfo
        {
            internal ComboBox ComboBox { get; set; }

            internal bool IsTextChanged { get; set; }

            internal object OriginalDisplayText { get; set; }
        }
        #endregion
    }
}
