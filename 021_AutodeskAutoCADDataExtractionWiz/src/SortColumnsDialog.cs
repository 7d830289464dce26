/*
 * Turns a DataView sort string into grid rows and back again. globalNames and displayNames are
 * parallel arrays: the same index names one column, the grid shows the display name, and the sort
 * string uses the global name. The constructor parses the incoming sort, and the Sort getter
 * rebuilds it from whatever rows the user left.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// Sorts the refine page by several columns: one row a column, first row first, each ascending or
    /// descending. Sort is the result as a DataView sort ("[global name] ASC, ...").
    /// </summary>
    public class SortColumnsDialog : Form
    {
        private readonly string[] m_globalNames;
        private readonly string[] m_displayNames;
        private readonly DataGridView m_grid;
        private readonly DataGridViewComboBoxColumn m_columnColumn;
        private readonly DataGridViewComboBoxColumn m_orderColumn;
        private readonly string m_ascending = LocalResources.GetString("Sort.Ascending");
        private readonly string m_descending = LocalResources.GetString("Sort.Descending");

        public SortColumnsDialog(string sort, string[] globalNames, string[] displayNames)
        {
            m_globalNames = globalNames;
            m_displayNames = displayNames;
            Text = LocalResources.GetString("Sort.Title");
            ClientSize = new System.Drawing.Size(420, 260);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            m_columnColumn = new DataGridViewComboBoxColumn { HeaderText = LocalResources.GetString("Sort.Column"), Width = 220 };
            // The rows added below hold display names, so each cell value is one of these combo
            // items.
            m_columnColumn.Items.AddRange(displayNames);
            m_orderColumn = new DataGridViewComboBoxColumn { HeaderText = LocalResources.GetString("Sort.Order"), Width = 140 };
            m_orderColumn.Items.AddRange(m_ascending, m_descending);
            // AllowUserToAddRows leaves an empty last row, which the Sort getter skips.
            m_grid = new DataGridView { Left = 8, Top = 8, Width = 404, Height = 200, AllowUserToAddRows = true, RowHeadersVisible = false };
            m_grid.Columns.AddRange(m_columnColumn, m_orderColumn);
            // For "[Layer] ASC, [Name] DESC" the parts trim to "[Layer] ASC" and "[Name] DESC".
            // The second ends in " DESC", loses its suffix and brackets to give "Name", and
            // becomes a descending row. A name not in globalNames is dropped without a message.
            foreach (string part in (sort ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string name = part.Trim();
                bool descending = name.EndsWith(" DESC", StringComparison.OrdinalIgnoreCase);
                name = name.Replace(" DESC", "").Replace(" ASC", "").Trim().Trim('[', ']');
                int index = Array.IndexOf(globalNames, name);
                if (index >= 0)
                    m_grid.Rows.Add(displayNames[index], descending ? m_descending : m_ascending);
            }
            var ok = new Button { Text = LocalResources.GetString("OK"), Left = 252, Top = 224, DialogResult = DialogResult.OK };
            var cancel = new Button { Text = LocalResources.GetString("Cancel"), Left = 336, Top = 224, DialogResult = DialogResult.Cancel };
            Controls.AddRange(new Control[] { m_grid, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>
        /// The rows with a column, as a DataView sort; a column named twice counts once.
        /// </summary>
        public string Sort
        {
            get
            {
                var parts = new List<string>();
                foreach (DataGridViewRow row in m_grid.Rows)
                {
                    // The empty new row has a null cell, and IndexOf gives -1, so it is skipped.
                    int index = Array.IndexOf(m_displayNames, row.Cells[0].Value as string);
                    // The first row for a column wins. Rows "Layer ascending" and "Layer
                    // descending" give only "[Layer] ASC".
                    if (index < 0 || parts.Any(p => p.StartsWith("[" + m_globalNames[index] + "]")))
                        continue;
                    // Any order cell other than the descending text, including an empty one, gives
                    // ASC.
                    parts.Add("[" + m_globalNames[index] + "]" + ((row.Cells[1].Value as string) == m_descending ? " DESC" : " ASC"));
                }
                // With no usable rows this is an empty string.
                return string.Join(", ", parts);
            }
        }
    }
}
