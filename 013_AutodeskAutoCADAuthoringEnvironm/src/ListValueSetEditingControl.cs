/*
 * Adds a DataGridView column whose cells edit text in a combo box that suggests entries.
 * ListValueSetColumn holds the list of strings and uses ListValueSetCell as its template. Each
 * time a cell starts editing, it refills the ListValueSetEditingControl's items from that list and
 * sets the control's text from the cell value. The control marks the grid cell dirty on every text
 * change.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    public class ListValueSetEditingControl : ComboBox, IDataGridViewEditingControl
    {
        public ListValueSetEditingControl() : base()
        {
            // Suggestions come from the control's Items, which the cell reloads each time an edit
            // starts.
            AutoCompleteSource = AutoCompleteSource.ListItems;
            AutoCompleteMode = AutoCompleteMode.Suggest;
        }

        protected override void OnTextChanged(EventArgs e)
        {
            // Notify the DataGridView that the contents have changed
            EditingControlValueChanged = true;
            // Runs for every change, typed or picked from the list. EditingControlDataGridView is
            // used without a check, so it has to be set before any text change.
            EditingControlDataGridView.NotifyCurrentCellDirty(true);
            base.OnTextChanged(e);
        }


        #region IDataGridViewEditingControl Members

        public DataGridView EditingControlDataGridView { get; set; }

        // Implements the IDataGridViewEditingControl.EditingControlFormattedValue 
        // property.
        public object EditingControlFormattedValue
        {
            get
            {
                return Text;
            }
            set
            {
                Text = value == null ? string.Empty : value.ToString();
            }
        }

        public bool EditingControlValueChanged { get; set; }

        public int EditingControlRowIndex { get; set; }

        // Implements the 
        // IDataGridViewEditingControl.EditingControlWantsInputKey method.
        public bool EditingControlWantsInputKey(Keys keyData, bool dataGridViewWantsInputKey)
        {
            // Let the control handle the keys listed.
            switch (keyData & Keys.KeyCode)
            {
                // Navigation keys and numeric punctuation stay with the combo box; other keys go
                // to the grid when the grid wants them.
                case Keys.PageDown:
                case Keys.PageUp:
                case Keys.End:
                case Keys.Home:
                case Keys.Left:
                case Keys.Up:
                case Keys.Right:
                case Keys.Down:
                case Keys.Subtract:
                case Keys.Decimal:
                case Keys.Divide:
                case Keys.OemPeriod:
                    return true;
                default:
                    return !dataGridViewWantsInputKey;
            }
        }

        // Implements the IDataGridViewEditingControl.EditingPanelCursor property.
        public Cursor EditingPanelCursor
        {
            get
            {
                return Cursor;
            }
        }

        // Implements the IDataGridViewEditingControl.GetEditingControlFormattedValue method.
        public object GetEditingControlFormattedValue(
            DataGridViewDataErrorContexts context)
        {
            return Text;
        }

        // Implements the IDataGridViewEditingControl.PrepareEditingControlForEdit method.
        public void PrepareEditingControlForEdit(bool selectAll)
        {
            // Select the whole text when requested.
            if (selectAll)
                SelectAll();
        }

        // Implements the IDataGridViewEditingControl
        // .RepositionEditingControlOnValueChange property.
        public bool RepositionEditingControlOnValueChange
        {
            get
            {
                // The grid does not move the control when the value changes.
                return false;
            }
        }

        public void ApplyCellStyleToEditingControl(
            DataGridViewCellStyle dataGridViewCellStyle)
        {
            Font = dataGridViewCellStyle.Font;
            ForeColor = dataGridViewCellStyle.ForeColor;
            BackColor = dataGridViewCellStyle.BackColor;
        }
        #endregion
    }

    public class ListValueSetCell : DataGridViewTextBoxCell
    {
        public override Type EditType
        {
            get
            {
                return typeof(ListValueSetEditingControl);
            }
        }

        public override void InitializeEditingControl(
                int rowIndex, object initialFormattedValue,
                DataGridViewCellStyle dataGridViewCellStyle)
        {
            // Taken before the base call: Mono's text box cell puts its own text box in the grid instead.
            ComboBox control = (ComboBox)DataGridView.EditingControl;
            base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
            // Items are cleared and reloaded from the owning column every time editing begins, so
            // changes to the column's Items show on the next edit. The cast requires a
            // ListValueSetColumn.
            control.Items.Clear();
            control.Items.AddRange(((ListValueSetColumn)OwningColumn).Items.ToArray());
            // Text is taken from the cell value even when that value is not in the list, so free
            // text is kept.
            control.Text = Value != null ? Value.ToString() : string.Empty;
        }
    }

    public class ListValueSetColumn : DataGridViewColumn
    {
        public ListValueSetColumn()
        {
            Items = new List<string>();
            // Defaults to true; nothing in this file reads it.
            Editable = true;
            CellTemplate = new ListValueSetCell();
        }

        public List<string> Items { get; set; }

        public bool Editable { get; set; }
    }
}
