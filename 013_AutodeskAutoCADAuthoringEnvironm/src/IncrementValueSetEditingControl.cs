/*
 * Adds a DataGridView column whose cells edit numbers in a spin box. IncrementValueSetColumn holds
 * the step size and uses IncrementValueSetCell as its template. When an edit starts, the cell
 * loads the column's Increment and its own value into an IncrementValueSetEditingControl. The
 * control steps its text up or down by Increment and marks the grid cell dirty on each text change
 * once it is attached to a grid.
 */
using System;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    public class IncrementValueSetEditingControl : DomainUpDown, IDataGridViewEditingControl
    {
        public IncrementValueSetEditingControl() : base()
        {
            // Setting Value also writes Text, so a new control shows 0 and steps by 0 until a cell
            // sets its Increment.
            Value = 0.0;
            Increment = 0.0;
        }

        private double _value;

        public double Value
        {
            get
            {
                // Parses the current text on every read, so typed text wins. When parsing fails,
                // the last good value is returned; for example, after 2.5, typing "abc" still
                // gives 2.5.
                try // if we cannot parse assume that _value is valid
                {
                    _value = Double.Parse(Text);
                }
                catch (ArgumentNullException) { }
                catch (FormatException) { }
                catch (OverflowException) { }
                return _value;
            }
            set
            {
                _value = value;
                Text = value.ToString();
            }
        }
        
        public double Increment { get; set; }

        public override void UpButton()
        {
            base.UpButton();
            // Steps from the parsed text. For example, Text "1.5" with Increment 0.25 becomes
            // "1.75"; with an Increment of 0 the value stays the same.
            Value = Value + Increment;
        }

        public override void DownButton()
        {
            base.DownButton();
            Value = Value - Increment;
        }

        protected override void OnTextBoxTextChanged(Object source, EventArgs e)
        {
            // The constructor sets Text before any grid is attached, so this check lets those
            // changes pass without notifying a grid.
            if (EditingControlDataGridView != null)
            {
                // Notify the DataGridView that the contents have changed
                EditingControlValueChanged = true;
                EditingControlDataGridView.NotifyCurrentCellDirty(true);
            }
            base.OnTextBoxTextChanged(source, e);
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
                // Navigation keys and numeric punctuation stay with the control. Every other key
                // goes to the grid whenever the grid wants it.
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
            if (selectAll && Text != null)
                Select(0, Text.Length);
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

    public class IncrementValueSetCell : DataGridViewTextBoxCell
    {
        public override Type EditType
        {
            get
            {
                return typeof(IncrementValueSetEditingControl);
            }
        }

        public override void InitializeEditingControl(
                int rowIndex, object initialFormattedValue,
                DataGridViewCellStyle dataGridViewCellStyle)
        {
            // Taken before the base call: Mono's text box cell puts its own text box in the grid instead.
            IncrementValueSetEditingControl control = (IncrementValueSetEditingControl)DataGridView.EditingControl;
            base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
            // The cast means this cell has to sit in an IncrementValueSetColumn. Increment is
            // copied each time an edit starts, so a change to the column's Increment applies from
            // the next edit on.
            control.Increment = ((IncrementValueSetColumn)OwningColumn).Increment;
            object val = Value;
            // Text comes from the cell's stored value and replaces what the base call set; a null
            // value gives empty text.
            control.Text = val == null ? string.Empty : val.ToString();
        }
    }

    public class IncrementValueSetColumn : DataGridViewColumn
    {
        public IncrementValueSetColumn() : base()
        {
            Increment = 0.0;
            CellTemplate = new IncrementValueSetCell();
        }

        public double Increment { get; set; }
    }
}
