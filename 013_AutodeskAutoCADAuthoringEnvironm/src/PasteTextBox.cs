/*
 * A DataGridView text editor whose paste can be taken over. PasteTextBoxEditingControl raises
 * PreviewPaste before a single-line paste. A handler that sets Handled stops the normal paste and
 * can supply its own text through PasteText. DataGridViewPasteTextBoxColumn uses
 * DataGridViewPasteTextBoxCell as its template, and that cell makes the control multiline without
 * word wrap when the column's Multiline is on. Text changes mark the grid cell dirty only while
 * the control is editing the current row.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    class PasteTextBoxEditingControl : TextBox, IPasteText, IDataGridViewEditingControl
    {
        private const int WM_PASTE = 0x0302;

        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            // Multiline boxes, and boxes with no PreviewPaste handler, always paste the normal
            // way.
            if (m.Msg == WM_PASTE && !Multiline && PreviewPaste != null)
            {
                HandledEventArgs e = new HandledEventArgs(false);
                PreviewPaste(this, e);
                // Returning before base.WndProc drops the paste message, so the clipboard text is
                // not inserted.
                if (e.Handled)
                    return;
            }
            base.WndProc(ref m);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            if (EditingControlDataGridView != null)
            {
                // Notify the DataGridView that the contents have changed
                // if the edit is occurring in the current row.
                if (EditingControlDataGridView.CurrentCellAddress.Y == EditingControlRowIndex)
                {
                    EditingControlValueChanged = true;
                    EditingControlDataGridView.NotifyCurrentCellDirty(true);
                }
            }
            base.OnTextChanged(e);
        }

        public event HandledEventHandler PreviewPaste;

        public void PasteText(string text)
        {
            Text = text;
        }

        #region IDataGridViewEditingControl Members
        public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
        {
            ForeColor = dataGridViewCellStyle.ForeColor;
            BackColor = dataGridViewCellStyle.BackColor;
        }

        public DataGridView EditingControlDataGridView { get; set; }


        public object EditingControlFormattedValue
        {
            get
            {
                return this.Text;
            }

            set
            {
                this.Text = value == null ? string.Empty : value.ToString();
            }
        }

        public int EditingControlRowIndex { get; set; }


        public bool EditingControlValueChanged { get; set; }


        public bool EditingControlWantsInputKey(Keys keyData, bool dataGridViewWantsInputKey)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Enter:
                    // Enter stays with the box only when it is multiline and Shift is held. For
                    // example, Shift+Enter arrives as Enter|Shift, the Shift bit is set, and a new
                    // line is typed. Plain Enter is left to the grid.
                    return this.Multiline && (((int)keyData & (int)Keys.Shift) == (int)Keys.Shift);
                case Keys.PageUp:
                case Keys.PageDown:
                case Keys.Up:
                case Keys.Down:
                    // Single-line boxes leave paging and up/down arrows to the grid for moving
                    // between cells.
                    return this.Multiline; // wants page up/down, up/down for scrolling
                case Keys.Left:
                case Keys.Right:
                case Keys.Subtract:
                case Keys.Decimal:
                case Keys.Divide:
                case Keys.OemPeriod:
                case Keys.Home:
                case Keys.End:
                    return true; // wants home/end and left/right arrow for cursor behives
                default:
                    return !dataGridViewWantsInputKey;
            }
        }


        public Cursor EditingPanelCursor  // The current mouse Cursor to be display over the cell
        {
            get
            {
                return this.Cursor;
            }
        }


        public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
        {
            // Return the formatted value of the Cell when requested
            return EditingControlFormattedValue;
        }


        public void PrepareEditingControlForEdit(bool selectAll)
        {
            if (selectAll)
                SelectAll();
        }


        public bool RepositionEditingControlOnValueChange  // Indicates wether the editing control needs to be moved by the DataGridViewCell when its value is changed
        {
            get
            {
                // Lets the grid move and size the control again after each value change.
                return true;
            }
        }
        #endregion
    }

    class DataGridViewPasteTextBoxCell : DataGridViewTextBoxCell
    {
        public override Type EditType
        {
            get
            {
                return typeof(PasteTextBoxEditingControl);
            }
        }

        public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
            DataGridViewPasteTextBoxColumn owningColumn = OwningColumn as DataGridViewPasteTextBoxColumn;
            if (owningColumn != null)
            {
                // Only a DataGridViewPasteTextBoxColumn with Multiline on changes the box. In any
                // other column the control keeps whatever Multiline setting it already has.
                if (owningColumn.Multiline)
                {
                    TextBoxBase textBox = (TextBoxBase)DataGridView.EditingControl;
                    textBox.Multiline = true;
                    // Without word wrap, each typed line stays on one row while editing; the
                    // column's WrapMode still wraps the text when the cell is displayed.
                    textBox.WordWrap = false;
                }
            }
        }
    }

    class DataGridViewPasteTextBoxColumn : DataGridViewTextBoxColumn
    {
        private bool mbMultiline = false;

        public DataGridViewPasteTextBoxColumn()
        {
            CellTemplate = new DataGridViewPasteTextBoxCell();
        }

        public bool Multiline
        {
            get { return mbMultiline; }
            // Setting it to true also turns on wrapping in the column's default cell style;
            // setting it back to false leaves that style unchanged.
            set
            {
                mbMultiline = value;
                if (mbMultiline)
                {
                    this.DefaultCellStyle.WrapMode = DataGridViewTriState.True;
                }
            }
        }
    }
}
