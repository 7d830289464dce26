/*
 * Shows the extracted report in a grid and lets the user refine it through a context menu and
 * buttons: sorting, filtering, hiding columns, renaming headers, formula and footer columns,
 * grouping identical rows, cell formats and external links. Most actions change the shared
 * TableLook in the wizard's RefinePanelData and then refresh the grid, which is bound to
 * TableLook.ReportView. Mouse-down and cell-enter handlers record the clicked cell, and the menu
 * handlers read that position later. Grid columns are matched to TableLook columns by their
 * position in display order. InitPanel and BackPanel rebuild the report and rebind the grid, while
 * TryNext saves a table and unbinds.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Windows;
using Autodesk.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	/// <summary>
	/// Navigation comes from the base class. EnableNavigateNext always returns true, so this panel
	/// never blocks the Next step.
	/// </summary>
	public class RefineDataPanel : WizardPanelWithNavigation
	{
		#region Members

		/// <summary>
		/// Wraps TableLook.ReportView. DoDataExchange assigns its data source, and TryNext and
		/// TryPrevious clear it again.
		/// </summary>
		private BindingSource m_bindingSource;
		/// <summary>
		/// Fetched once in InitializeView from WizardData, so every handler reads and writes the
		/// same RefinePanelData and TableLook.
		/// </summary>
		private RefinePanelData m_refineData;

		/// <summary>
		/// Row of the last mouse-down. It is -1 when a column header was pressed.
		/// </summary>
		private int m_rowIndexWhenMouseDown;
		/// <summary>
		/// Column of the last mouse-down. Most menu handlers index dataGridView.Columns with it, so
		/// they depend on a press on a cell or header first.
		/// </summary>
		private int m_columnIndexWhenMouseDown;
		/// <summary>
		/// Display-order position of the pressed column, captured before any drag.
		/// ColumnDisplayIndexChanged compares against it. It stays -1 until a column is first
		/// pressed.
		/// </summary>
		private int m_colAbsoluteIdxWhenMouseDown = -1;

		/// <summary>
		/// Current-cell position used by the footer-row guards. Mouse-down, cell-enter and the Tab
		/// handling in dataGridView_KeyDown update it.
		/// </summary>
		private int m_columnIndexForDisableFooter;
		private int m_rowIndexForDisableFooter;
		/// <summary>
		/// Set while this code moves, binds or removes columns, so the display-index handler does
		/// not push those moves back into TableLook.
		/// </summary>
		bool m_bDisableIdxChangedEvent;
		/// <summary>
		/// Floating multiline editor laid over a header during a rename. It is null when no rename
		/// is active.
		/// </summary>
		TextBox m_ColHeaderEdit;
		/// <summary>
		/// Set by Escape, so ColHeaderEdit_LostFocus discards the typed text and only closes the
		/// editor.
		/// </summary>
		bool m_bCancelEdit;
		/// <summary>
		/// Column being renamed. ColHeaderEdit_LostFocus does nothing while this is null.
		/// </summary>
		DataGridViewColumn m_EditingCol;
		/// <summary>
		/// Blocks re-entry into ColHeaderEdit_LostFocus while a task dialog or Dispose takes focus
		/// away from the editor.
		/// </summary>
		bool m_bEditLostFocusRecursive;
		#endregion

		public RefineDataPanel(WizardManager wManager, string name, string previous, string next,
								  bool finish)
			: base(wManager, name, previous, next, finish)
		{
			InitializeComponent();
			// Scales the header icons to the panel's DPI before any column can use them.
			imageList.EnableAutoScale(this);

			InitializeView();
		}
		// InitializeView() gets called when this panel is instantiated.

		private void InitializeView()
		{
			//
			// For RefinePanel
			//

			m_refineData = wizardManager.DataExtractionManager.WizardData.RefinePanelData;
			// The binding source is attached to the grid before data exists. DoDataExchange later
			// sets the real view.
			m_bindingSource = new BindingSource();
			dataGridView.DataSource = m_bindingSource;
			// Auto-generation lets the grid build one column per report field when a view is
			// bound. InsertFormulaColumn turns it off briefly.
			SetAutoGenerateCols(true);
		}
		protected override void ScaleControl(SizeF factor, System.Windows.Forms.BoundsSpecified specified)
		{
			base.ScaleControl(factor, specified);
			// Runs the extra scaling hook after the base class has scaled the child controls.
			this.OnScaleControl(factor);
		}
		public void Panel5RefineData_Load(object sender, EventArgs e)
		{
			// Mirrors the saved aggregate mode. If this changes Checked,
			// groupCheckBox_CheckedChanged fires and calls AggregateIdenticalRows or
			// UnAggregateIdenticalRows.
			groupCheckBox.Checked = m_refineData.TableLook.InAggregateMode;
		}

		private void dataGridView_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
		{
			// Both the menu position and the footer-guard position take the same cell.
			m_rowIndexForDisableFooter = m_rowIndexWhenMouseDown = e.RowIndex;
			m_columnIndexForDisableFooter = m_columnIndexWhenMouseDown = e.ColumnIndex;
			// A column index of -1 (row-header area) leaves the previous absolute index in place.
			if ( m_columnIndexWhenMouseDown >= 0 )
			{
				m_colAbsoluteIdxWhenMouseDown = GetColumnAbsoluteIdx(dataGridView.Columns[e.ColumnIndex]);
			}
		}

		/// <summary>
		/// Shared handler of the hidden-column items built in contextMenuStrip_Opening. Each item's
		/// Name holds the column's GlobalName.
		/// </summary>
		private void showHiddenItemMenuItem_Click(object sender, EventArgs e)
		{
			if (!(sender is ToolStripMenuItem))
			{
				return;
			}
            ToolStripMenuItem Hidden = sender as ToolStripMenuItem;
			String key = Hidden.Name;
			if (key == null || "" == key)
			{
				return;
			}

			// visible
			m_refineData.TableLook.ShowColumn(key);
			// Setting a check box's Checked fires its CheckedChanged handler, which also shows the
			// name or count column through ShowHideNameColumn or ShowHideCountColumn.
			if ("AcDxObjectTypeName" == Hidden.Name)
			{
				showNameCheckBox.Checked = true;
				showNameMenuItem.Checked = true;
            }
			else
			if ("AcDxCount" == Hidden.Name)
			{
				showCountCheckBox.Checked = true;
				showCountMenuItem.Checked = true;
            }
			// The column is no longer hidden, so its item leaves the list.
			showHiddenMenuItem.DropDownItems.Remove(Hidden);
			// Show or hide the DataGridView columns "accordingly".
            foreach (DataGridViewColumn col in dataGridView.Columns)
			{
				// Visibility is reapplied to every grid column from TableLook, not only to the one
				// just shown.
				if (m_refineData.TableLook.IsColumnVisible(col.DataPropertyName))
				{
					col.Visible = true;
				}
				else
				{
					col.Visible = false;
				}
			}
		}

		/// <summary>
		/// Non-null columns sort before null ones. Display names are compared ordinally with col2
		/// first, which gives descending order. Example: A and B sort as B, A. Opening then inserts
		/// each item at index 0, so the menu lists A above B.
		/// </summary>
		static int CompareByAlphah(IDxColumn2 col1, IDxColumn2 col2)
		{
			if (col1 == null)
			{
				if (col2 == null)
				{
					return 0;
				}
				else
				{
					return 1;
				}
			}
			else
			{
				if (col2 == null)
				{
					return -1;
				}
			}
			int compResult =
				   String.Compare(col2.DisplayName, col1.DisplayName, StringComparison.Ordinal);
			if (compResult != 0)
			{
				return compResult;
			}
			else
			{
				return String.Compare(col2.DisplayName, col1.DisplayName, StringComparison.Ordinal);
			}
		}
		/// <summary>
		/// Runs every time the context menu opens. It sets each item's enabled and checked state
		/// from the TableLook column at the last mouse-down.
		/// </summary>
		private void contextMenuStrip_Opening(object sender, CancelEventArgs e)
		{
			// With no column pressed, the menu opens with whatever state it had before.
			if (m_columnIndexWhenMouseDown < 0)
			{
				return;
			}
			// Commits any header rename in progress before column state is read.
			ColHeaderEdit_LostFocus(null, null);
            // Set default and disabled states first
			Point pos = Control.MousePosition;
			pos = new Point(pos.X, pos.Y);
			// Converts the cursor's screen position into grid coordinates, so the hit test can
			// tell whether the menu was opened over a column.
			pos = dataGridView.PointToClient(pos);
            DataGridView.HitTestInfo test = dataGridView.HitTest(pos.X, pos.Y);
			// Opening over an empty area, for example right of the last column, cancels the menu.
			if ((test.ColumnIndex < 0) || (m_columnIndexWhenMouseDown < 0))
			{
				e.Cancel = true;
				return;
			}
			ColHeaderEdit_LostFocus(null, null);
			// Absolute display-order index, the key for every TableLook lookup below.
			int colIdximpl = GetColumnAbsoluteIdx(dataGridView.Columns[m_columnIndexWhenMouseDown]);
			// Disable "Hide" menu item for formula columns.
			hideColumnMenuItem.Enabled = !m_refineData.TableLook.IsFormulaCol(colIdximpl)
										&& (dataGridView.Columns.GetColumnCount(DataGridViewElementStates.Visible) > 1);
			// Disable "Show Hidden" for No hidden columns case.
			showHiddenMenuItem.Enabled = m_refineData.TableLook.HasHiddenCols;
			if (showHiddenMenuItem.Enabled)
			{
                // The drop-down ends with two fixed designer items, a separator and Show All.
                // Removing index 0 Count-2 times clears only the items from the previous opening.
                // Example: 5 items means 3 removals.
                int itemcount = showHiddenMenuItem.DropDownItems.Count;
				for (int i = 0; i < itemcount-2; i++ )
				{
					showHiddenMenuItem.DropDownItems.RemoveAt(0);
				}
                // Items are inserted at index 0, so the descending sort ends up ascending on
                // screen.
                List<IDxColumn2> hidden = m_refineData.TableLook.GetHiddenCols();
				hidden.Sort(CompareByAlphah);
                if ((hidden != null) && (hidden.Count != 0))
				{
					foreach ( IDxColumn2 col in hidden )
					{
                        ToolStripMenuItem hiddenItem = new ToolStripMenuItem();
						hiddenItem.Name = col.GlobalName;
						hiddenItem.Text = col.DisplayName;
						// Every generated item shares one handler, which finds its column by the
						// item's Name.
						hiddenItem.Click += showHiddenItemMenuItem_Click;
						showHiddenMenuItem.DropDownItems.Insert(0, hiddenItem);
					}
				}
			}
			// Enable "Remove Formula column" If it is a formula column.
			removeFormulaMenuItem.Enabled = m_refineData.TableLook.IsFormulaCol(colIdximpl);
			// Edit and remove share one condition: both apply only to formula columns.
			editFormulaColumnToolStripMenuItem.Enabled = m_refineData.TableLook.IsFormulaCol(colIdximpl);

			// Disable "Add Footer" for the case that identical sub total
			//  mode has been applied.
            Type colType =
				m_refineData.TableLook.RawReportData.
						 Columns[m_refineData.TableLook[colIdximpl].GlobalName].DataType;
            // A footer can be added only while the column has none and its type can be calculated.
            bool isThisColTotallyAggregated =
				(m_refineData.TableLook[colIdximpl].SubTotalMode ==
													   DxSubTotalMode.kNone)
				   && (m_refineData.TableLook.CanCalculate(colType));
			InsertFooterMenuItem.Enabled = isThisColTotallyAggregated;
			// Sum, max, min and average follow their parent's enabled state.
			foreach ( ToolStripMenuItem item in InsertFooterMenuItem.DropDownItems )
			{
				item.Enabled = InsertFooterMenuItem.Enabled;
			}
			// Disable "Remove Footer" or not.
			removeFooterMenuItem.Enabled = 
					m_refineData.TableLook[colIdximpl].SubTotalMode != 
														   DxSubTotalMode.kNone;
			// Apply/Remove "Reset Filter".
			resetFilterMenuItem.Enabled = (m_refineData.TableLook[colIdximpl].Filter.Length != 0); 
			// Reset All is enabled when any column in TableLook has a filter, not just the clicked
			// one.
			resetAllFilterMenuItem.Enabled = m_refineData.TableLook.HasFilters();

			// Brings the group-by/sum pair in line with the column's CombineMode through
			// CheckMenuItem. If the matching item is unchecked, both items flip and the same mode
			// is written back. Any other mode throws.
			if (m_refineData.TableLook[colIdximpl].CombineMode == 
                                             DxCombineMode.kUsedAsGroupBy)
			{
				CheckMenuItem(toolStripCombineSep);
			}
			else if (m_refineData.TableLook[colIdximpl].CombineMode == 
                                             DxCombineMode.kSum)
			{
				CheckMenuItem(toolStripCombineSum);
			}
			else
			{
				throw new System.Exception();
			}
			// Combine is offered only while identical rows are grouped and TableLook allows
			// summing this column.
			toolStripMenuItemCombine.Enabled =
					m_refineData.TableLook.CanCombineSum(colIdximpl) &&
					groupCheckBox.Checked;
		}
		/// <summary>
		/// On Yes, InsertFormulaColumn adds the formula column to the right of the pressed column,
		/// then RefreshGrid rebuilds headers and order.
		/// </summary>
		private void insertFormulaColumnMenuItem_Click(object sender, EventArgs e)
		{
            InsertFormulaDialog insertFormulaDlg =
				new InsertFormulaDialog(m_refineData.TableLook,
							dataGridView, m_columnIndexWhenMouseDown);

            if (Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(ParentForm, insertFormulaDlg, false) ==
                DialogResult.Yes)
			{
				InsertFormulaColumn(m_columnIndexWhenMouseDown,
									   insertFormulaDlg.NewColumnName,
									   insertFormulaDlg.Equation, insertFormulaDlg.DisplayedEquation);
				RefreshGrid();
			}
		}

		/// <summary>
		/// Opens the filter dialog for the pressed column, passing its header text, global name,
		/// value type and the distinct values shown in it.
		/// </summary>
		private void filterOptionsMenuItem_Click(object sender, EventArgs e)
		{
			String colName = dataGridView.Columns[m_columnIndexWhenMouseDown].HeaderText;
			String global =
				dataGridView.Columns[m_columnIndexWhenMouseDown].DataPropertyName;
            Type colType =
				dataGridView.Columns[m_columnIndexWhenMouseDown].ValueType;

            List<Object> items = new List<object>();

			// Collects distinct cell values in row order. List.Contains compares with Equals, so
			// equal boxed values appear once.
			for ( int i = 0; i < dataGridView.Rows.Count; i++ )
			{
				if (!items.Contains(dataGridView.Rows[i].Cells[m_columnIndexWhenMouseDown].Value))
				{
					items.Add(dataGridView.Rows[i].Cells[m_columnIndexWhenMouseDown].Value);
				}
			}
			FilterOptionsDialog newOptionsDlg =
				new FilterOptionsDialog(m_refineData.TableLook, colName, global,
										colType, items);

            if (Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(ParentForm, newOptionsDlg, false) ==
			   DialogResult.OK)
			{
				// For resetting filter case.
				int colidx = GetColumnAbsoluteIdx(dataGridView.Columns[m_columnIndexWhenMouseDown]);
				// An empty filter from the dialog means clear. It goes through
				// resetFilterMenuItem_Click only when the column had a filter; otherwise nothing
				// happens.
				if (newOptionsDlg.Filter == null || 
                    newOptionsDlg.Filter == String.Empty)
				{
					String originalFilter = m_refineData.TableLook[colidx].Filter;
					if ( originalFilter != null && 
                         originalFilter != String.Empty )
					{
						// resetFilterMenuItem_Click reads m_columnIndexWhenMouseDown, which still
						// points at this column.
						resetFilterMenuItem_Click(null, null);
						return;
					}
				}
				else if (m_refineData.TableLook.AddFilter(colidx, 
                                                          newOptionsDlg.Filter))
				{
					dataGridView.Refresh();
					// The header gets the filter icon, and its text is reset to the TableLook
					// display name.
					AddImageForCol(dataGridView.Columns[m_columnIndexWhenMouseDown], 
						(int)RefineDataPanel.DisplayImageEnum.Filter,
						m_refineData.TableLook[colidx].DisplayName);
				}
			}
		}

		private void sortButton_Click(object sender, EventArgs e)
		{
            DataTable table = new DataTable();
			// The dialog gets the current sort specification plus global and display names of the
			// displayed fields. Only OK applies the result.
			SortColumnsDialog newSortDlg =
					new SortColumnsDialog(m_refineData.TableLook.SortSpecification,
										 m_refineData.TableLook.GetDisplayingFieldsGlobalName(),
										 m_refineData.TableLook.GetDisplayingFieldsDispName());
            if (Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(ParentForm, newSortDlg, false) ==
				DialogResult.OK)
			{
				m_refineData.TableLook.SortSpecification = newSortDlg.Sort;
				// MultiSorted follows whether the new specification has any content: null or empty
				// clears it.
				if (newSortDlg.Sort != null && newSortDlg.Sort.Length > 0)
				{
					m_refineData.TableLook.MultiSorted = true;
                }
                else
                {
					m_refineData.TableLook.MultiSorted = false;
                }
			}
		}
		private void sortOptionMenuItem_Click(object sender, EventArgs e)
		{
			// The menu item simply reuses the Sort button's dialog.
			sortButton_Click(null, null);
		}

		private void hideColumnMenuItem_Click(object sender, EventArgs e)
		{
			// The index is taken before hiding. GetColumnAbsoluteIdx walks all columns, hidden
			// ones included, so the position is the same either way.
			int idx = GetColumnAbsoluteIdx(dataGridView.Columns[m_columnIndexWhenMouseDown]);
			dataGridView.Columns[m_columnIndexWhenMouseDown].Visible = false;
			m_refineData.TableLook.HideColumn(idx);
			// Unchecking the count or name check box fires its CheckedChanged handler, which hides
			// the same column again with the same result.
			if (idx == m_refineData.TableLook.GetCountColIndex())
			{
				showCountMenuItem.Checked = false;
				showCountCheckBox.Checked = false;
			}
			if (idx == m_refineData.TableLook.GetNameColIndex())
			{
				showNameMenuItem.Checked = false;
				showNameCheckBox.Checked = false;
			}
		}

		private void showAllMenuItem_Click(object sender, EventArgs e)
		{
			foreach (DataGridViewColumn col in dataGridView.Columns)
			{
                int colidx = m_refineData.TableLook.IndexOf(col.DataPropertyName);
				// Only columns flagged hidden are made visible. Columns hidden for other reasons,
				// such as kNewIdentical, stay hidden.
				if ((m_refineData.TableLook[colidx].Flags &
										DxColumn2.Flag.kHidden ) != 0 )
				{
					col.Visible = true;
				}
			}

			// ShowAllCols clears the flags in TableLook. The check boxes set afterwards fire their
			// handlers, which show the count and name columns.
			m_refineData.TableLook.ShowAllCols();
			showCountMenuItem.Checked = true;
			showCountCheckBox.Checked = true;
			showNameMenuItem.Checked = true;
			showNameCheckBox.Checked = true;
		}

        /// <summary>
        /// Descending comparer: it returns 1 when a is smaller, so larger numbers sort first.
        /// Example: [2, 5, 3] becomes [5, 3, 2].
        /// </summary>
        private int LessThan(int a, int b)
		{
			if ( a < b )
			{
				return 1;
			}
			else
			if ( a == b )
			{
				return 0;
			}
			else
			{
				return -1;
			}
		}
		/// <summary>
		/// Removes grid columns whose global name no longer exists in TableLook, for example after
		/// a formula column is removed.
		/// </summary>
		private void ClearUnuseCols()
		{
			m_bDisableIdxChangedEvent = true;
            List<int> indexes = new List<int>();
			foreach ( DataGridViewColumn col in dataGridView.Columns )
			{
				if ( m_refineData.TableLook.IndexOf(col.DataPropertyName) < 0 )
				{
					indexes.Add(col.Index);
				}
			}
			// Removing from the highest index down keeps the lower indexes still in the list
			// valid.
			indexes.Sort(LessThan);
			foreach ( int idx in indexes )
			{
				dataGridView.Columns.RemoveAt(idx);
			}
			m_bDisableIdxChangedEvent = false;
		}
		/// <summary>
		/// Removes the pressed formula column. The menu item is enabled only for formula columns,
		/// and the flag check throws otherwise.
		/// </summary>
		private void removeFormulaMenuItem_Click(object sender, EventArgs e)
		{
			int colidx = GetColumnAbsoluteIdx(
					dataGridView.Columns[m_columnIndexWhenMouseDown]);
			if ((m_refineData.TableLook[colidx].Flags &
					  DxColumn2.Flag.kFormula) == 0 )
			{
				throw new System.InvalidOperationException();
			}
			m_refineData.TableLook.RemoveFormulaCol(colidx);
			// Stale grid columns must go first, because RefreshGrid looks up each grid column in
			// TableLook.
			ClearUnuseCols();
			RefreshGrid();
		}

		private void previewButton_Click(object sender, EventArgs e)
		{
            FullDxPreviewDialog previewDlg = new FullDxPreviewDialog();
            // CreateAcDbTable builds the final table. The preview grid then auto-generates its
            // columns in the table's column order, which the loop below relies on.
            DataTable table = m_refineData.TableLook.CreateAcDbTable();
			previewDlg.DataGridView.DataSource = table;
			for (int i = 0; i < table.Columns.Count; i++)
			{
                DataGridViewColumn col = previewDlg.DataGridView.Columns[i];
                DataColumn dc = table.Columns[i];
                // Headers show each DataColumn's Caption, and sorting by header click is turned
                // off.
                col.HeaderText = dc.Caption;
                col.SortMode = DataGridViewColumnSortMode.NotSortable;
            }
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(ParentForm, previewDlg, false);
        }

		/// <summary>
		/// Sends TableLook the global names of all grid columns, hidden ones included, in display
		/// order, so its column order follows the grid.
		/// </summary>
		private void UpdateTableLookColumnPos()
		{
            List<String> global = new List<String>();
            DataGridViewColumn col = NextColumn(null);
			while (col != null)
			{
				global.Add(col.DataPropertyName);
				col = NextColumn(col);
			}
			m_refineData.TableLook.ChangeColumnPos(global);
		}
		/// <summary>
		/// The grid raises this event for user drags and for programmatic DisplayIndex changes.
		/// m_bDisableIdxChangedEvent filters out the programmatic ones.
		/// </summary>
		private void dataGridView_ColumnDisplayIndexChanged(object sender, DataGridViewColumnEventArgs e)
		{
			if (m_bDisableIdxChangedEvent)
			{
				return;
			}
            int colidx1 = m_colAbsoluteIdxWhenMouseDown;
            int colidx2 = GetColumnAbsoluteIdx(e.Column);
			// Syncs TableLook only when the pressed column's position before the drag differs from
			// the moved column's current position.
			if ( colidx1 != colidx2)
			{
				UpdateTableLookColumnPos();
			}
		}

		/// <summary>
		/// Starts an in-place header rename. Any earlier edit is committed first, then a new
		/// TextBox is placed over the header cell.
		/// </summary>
		private void renameColumnMenuItem_Click(object sender, EventArgs e)
		{
			m_bCancelEdit = false;
			DataGridViewColumn col = dataGridView.Columns[m_columnIndexWhenMouseDown];
            DataGridViewHeaderCell cell = col.HeaderCell;
			if ( m_ColHeaderEdit != null )
			{
				ColHeaderEdit_LostFocus(null, null);
			}
			m_ColHeaderEdit = new TextBox();
			m_ColHeaderEdit.Multiline = true;
			m_ColHeaderEdit.LostFocus += new EventHandler(ColHeaderEdit_LostFocus);
			m_ColHeaderEdit.KeyDown += new KeyEventHandler(ColHeaderEdit_KeyDown);
			// The editor is added to the panel, not to the grid, so it can float above the header.
			Controls.Add(m_ColHeaderEdit);
			m_ColHeaderEdit.Text = (String)col.HeaderCell.Value;
			m_ColHeaderEdit.Focus();
            Rectangle rect =
				dataGridView.GetCellDisplayRectangle(
					   col.Index, cell.RowIndex, false);
			// The header rectangle is relative to the grid. It is converted through screen
			// coordinates into panel coordinates for the editor's Bounds.
			rect = RectangleToClient(dataGridView.RectangleToScreen(rect));
			m_ColHeaderEdit.Bounds = rect;
			m_ColHeaderEdit.BringToFront();
			// Assigned last, because ColHeaderEdit_LostFocus does nothing while m_EditingCol is
			// null.
			m_EditingCol = col;
		}
		/// <summary>
		/// Enter commits the rename. Escape sets the cancel flag and then closes through the same
		/// path.
		/// </summary>
		void ColHeaderEdit_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyData == (Keys.Enter))
			{
				ColHeaderEdit_LostFocus(null, null);
				return;
			}
			if (e.KeyData == (Keys.Escape))
			{
				m_bCancelEdit = true;
				ColHeaderEdit_LostFocus(null, null);
			}
		}

		/// <summary>
		/// While a rename is active, Enter and Escape go to the rename handler. Returning true
		/// marks them handled, so the base class's dialog-key processing does not act on them.
		/// </summary>
		protected override bool ProcessDialogKey(Keys keyData)
		{
			if (m_ColHeaderEdit != null)
			{
				if ((keyData == (Keys.Enter)) || (keyData == (Keys.Escape)))
				{
					KeyEventArgs e = new KeyEventArgs(keyData);
					ColHeaderEdit_KeyDown(null, e);
					return true;
				}
			}
			//pass the unprocessed keys to base class
			return base.ProcessDialogKey(keyData);
		}

		/// <summary>
		/// Commits or discards the header rename, then closes the editor. It is called on focus
		/// loss, on Enter or Escape, on menu opening and when a new rename starts.
		/// </summary>
		void ColHeaderEdit_LostFocus(object sender, EventArgs e)
		{
			if ( m_bEditLostFocusRecursive )
			{
				return;
			}
			if (m_ColHeaderEdit == null || m_EditingCol == null)
			{
				return;
			}
			// Text is trimmed first, so a name of only spaces counts as empty.
			m_ColHeaderEdit.Text = m_ColHeaderEdit.Text.Trim();
			DataGridViewColumn col = m_EditingCol;
			String originalName;
			originalName = col.HeaderCell.Value as String;
			// An unchanged name, or a cancelled edit, skips validation and just closes the editor.
			if (!m_bCancelEdit &&
				(m_ColHeaderEdit.Text != originalName))
			{
                //user has changed the display table name
                String name = m_ColHeaderEdit.Text;
				originalName = name;// so that not update it earlier.
				// verify a new name
				if (name == null || String.Empty == name)
				{
					// The task dialog takes focus, which raises LostFocus again. The flag makes
					// that nested call return at once.
					m_bEditLostFocusRecursive = true;
                    AcadTaskDialogs.ShowInvalidNameEmptyNameTD(LocalResources.GetString("InvalidDisplayTDName"),
                                                               LocalResources.GetString("InvalidTDName"),
                                                               Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle);
					m_bEditLostFocusRecursive = false;
					// After any rejection the editor stays open and gets focus back for another
					// try.
					m_ColHeaderEdit.Focus();
					return;
				}
				// DxReport supplies the characters a display name may not contain. Any one of them
				// rejects the name.
				char[] invalidChars = DxReport.GetInvalidCharsForDispName();
				if (name.IndexOfAny(invalidChars) != -1)
				{
					m_bEditLostFocusRecursive = true;
                    AcadTaskDialogs.ShowInvalidNameUnsupportedCharactersTD(LocalResources.GetString("InvalidDisplayTDName"),
                                                                           LocalResources.GetString("InvalidTDName"),
                                                                           Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle);
					m_bEditLostFocusRecursive = false;
					m_ColHeaderEdit.Focus();
					return;
				}
                // bSelect is false when the text equals the localized SelectColumn string. Then
                // the loop's condition holds on its first column, and the name is rejected through
                // the duplicate-name dialog.
                bool bSelect =
				  (String.Compare(LocalResources.GetString("SelectColumn"),
                                     m_ColHeaderEdit.Text,
								  StringComparison.Ordinal) != 0);
				foreach (DataGridViewColumn col2 in dataGridView.Columns)
				{
					originalName = col2.HeaderCell.Value as String;
					// The new name is compared ordinally with every other column's header, hidden
					// columns included.
					if (((col != col2) &&
						(String.Compare(m_ColHeaderEdit.Text, originalName,
								  StringComparison.Ordinal) == 0)) || (!bSelect))
					{
						m_bEditLostFocusRecursive = true;
                        AcadTaskDialogs.ShowDuplicateNameErrorTD(LocalResources.GetString("InvalidDisplayTDName"),
                                                                 originalName,
                                                                 Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle);
						m_bEditLostFocusRecursive = false;
						m_ColHeaderEdit.Focus();
						return;
					}
				}

				// On success the name goes to the grid header and the TableLook display name.
				col.HeaderCell.Value = m_ColHeaderEdit.Text;
				int colidx = GetColumnAbsoluteIdx(col);
				m_refineData.TableLook[colidx].DisplayName = m_ColHeaderEdit.Text;
                string strPropertyName =
                              m_refineData.TableLook.GetRawTableColNameFromGlobalName(m_refineData.TableLook[colidx].GlobalName);
                // The new name is also stored in the property panel's display map, keyed by raw
                // table column name, so that panel's data carries the rename.
                wizardManager.DataExtractionManager.WizardData.PropertyPanelData.PropertyDisplayPair[strPropertyName] = m_ColHeaderEdit.Text;
            }
            // Disposing a focused control raises LostFocus, so the flag guards against re-entry
            // during Dispose.
            if ( m_ColHeaderEdit != null )
			{
				m_bEditLostFocusRecursive = true;
				m_ColHeaderEdit.Dispose();
				m_bEditLostFocusRecursive = false;
				m_ColHeaderEdit = null;
			}
			// Cleared so the next rename does not start in a cancelled state.
			m_bCancelEdit = false;
		}
		
		/// <summary>
		/// Header cells are skipped. Formula cells without a value show a localized failure text
		/// and tooltip, and then the column's format is applied.
		/// </summary>
		private void dataGridView_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
		{
			if ( (e.ColumnIndex < 0) || (e.RowIndex < 0) )
			{
				return;
			}
			int colidximpl = GetColumnAbsoluteIdx(dataGridView.Columns[e.ColumnIndex]);
            FormatInfo fmt = m_refineData.TableLook[colidximpl].FormatInfo;
            if ( m_refineData.TableLook.IsFormulaCol(colidximpl) )
            {
				if ((e.Value == null) || 
                    (e.Value.GetType() == typeof(System.DBNull)))
				{
					// The subtotal row is left blank for formula columns that have no subtotal
					// mode, since no value is expected there.
					if ((m_refineData.TableLook[colidximpl].SubTotalMode == DxSubTotalMode.kNone)
						&& (m_refineData.TableLook.HasSubTotalRow)
						&& (m_refineData.TableLook.SubTotalRowIndex == e.RowIndex))
					{
						// No need to report "Fail " for such a place.
					}
					else
					{
						e.Value = LocalResources.GetString("FailEvaluate");
						     dataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].ToolTipText =
							  LocalResources.GetString("FailEvaluateToolTip");
					}
				}
			}
			// Formatting runs only for a non-empty format and a real value. If ApplyFormat throws,
			// the exception is swallowed and the value is shown as it is.
			if (fmt.Format != null && fmt.Format != "" && e.Value != null && e.Value.GetType() != typeof(System.DBNull))
			{

				try
				{
					e.Value = DxReport.ApplyFormat(e.Value, fmt);
				}
				catch (System.Exception)
				{
				}
			}
		}

		/// <summary>
		/// On OK, a null MergeSetting removes the existing external link. Otherwise the new merge
		/// replaces the previous one. Headers and external icons are then updated.
		/// </summary>
		private void linkButton_Click(object sender, EventArgs e)
		{
            ExternalLinkDialog linkDlg = new ExternalLinkDialog(m_refineData.TableLook);
            if (Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(ParentForm, linkDlg, false) ==
                DialogResult.OK)
            {
				SetAutoGenerateCols(true);
				if (linkDlg.MergeSetting == null)
				{
					m_refineData.TableLook.RemovePreviousLink();
				}
				else
				{
					m_refineData.TableLook.MergeTableRemovePrevious(linkDlg.MergeSetting);
				}
				UpdateLinkColsDisplay();
			}
		}

		private void showCountMenuItem_Click(object sender, EventArgs e)
		{
			// Menu clicks toggle the state. Changing the check box fires
			// showCountCheckBox_CheckedChanged, which runs ShowHideCountColumn with the same
			// result as the call below.
			showCountMenuItem.Checked = !showCountMenuItem.Checked;
			showCountCheckBox.Checked = showCountMenuItem.Checked;
			ShowHideCountColumn();
		}
		/// <summary>
		/// Maps the clicked sub-item to a subtotal mode and adds that footer to the pressed column.
		/// Any other sender is ignored.
		/// </summary>
		private void FooterToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
            DxSubTotalMode mode;
			if (sender == sumToolStripMenuItem)
			{
				mode = DxSubTotalMode.kSum;
			}
			else
			if (sender == maxToolStripMenuItem)
			{
				mode = DxSubTotalMode.kMax;
			}
			else
			if ( sender == minToolStripMenuItem)
			{
				mode = DxSubTotalMode.kMin;
			}
			else
			if ( sender == averageToolStripMenuItem)
			{
				mode = DxSubTotalMode.kAverage;
			}
			else
			{
				return;
			}
			int colidx =
				GetColumnAbsoluteIdx(dataGridView.Columns[m_columnIndexWhenMouseDown]);
			m_refineData.TableLook.AddFooter(colidx, mode);
			dataGridView.Refresh();
		}
		private void removeFooterMenuItem_Click(object sender, EventArgs e)
		{
			int colidx =
				GetColumnAbsoluteIdx(dataGridView.Columns[m_columnIndexWhenMouseDown]);
			m_refineData.TableLook.RemoveFooter(colidx);
			dataGridView.Refresh();
		}

		/// <summary>
		/// Removes the pressed column's filter in TableLook. The filter icon is removed only when
		/// the header is a multi-image cell; other headers carry no icons.
		/// </summary>
		private void resetFilterMenuItem_Click(object sender, EventArgs e)
		{
			int colidx =
				GetColumnAbsoluteIdx(dataGridView.Columns[m_columnIndexWhenMouseDown]);
			m_refineData.TableLook.RemoveFilter(colidx);
			if (dataGridView.Columns[m_columnIndexWhenMouseDown].HeaderCell.GetType() != typeof(TextAndMultiImageHeaderCell))
			{
                return;
			}
			((TextAndMultiImageHeaderCell)
						(dataGridView.Columns[m_columnIndexWhenMouseDown].HeaderCell)).RemoveImage(
							(int)RefineDataPanel.DisplayImageEnum.Filter);
            dataGridView.Refresh();
		}

		/// <summary>
		/// Clears every filter in TableLook, then removes the filter icon from every multi-image
		/// header.
		/// </summary>
		private void resetAllFilterMenuItem_Click(object sender, EventArgs e)
		{
			m_refineData.TableLook.ResetAllFilters();
			foreach (DataGridViewColumn col in dataGridView.Columns)
			{
				if (col.HeaderCell.GetType() != typeof(TextAndMultiImageHeaderCell))
				{
					continue;
				}
                ((TextAndMultiImageHeaderCell)col.HeaderCell).RemoveImage(
							(int)RefineDataPanel.DisplayImageEnum.Filter);
            }
            dataGridView.Refresh();
		}

		/// <summary>
		/// A header click re-sends the column's current sort glyph direction to TableLook. A column
		/// with no glyph causes no change.
		/// </summary>
		private void dataGridView_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
		{
			// Uses the column recorded by CellMouseDown for this same click.
			DataGridViewColumn col = dataGridView.Columns[m_columnIndexWhenMouseDown];
			if (col.HeaderCell.SortGlyphDirection == SortOrder.Ascending)
			{
				sortAscendingMenuItem_Click(null, null);
			}
			else
			if (col.HeaderCell.SortGlyphDirection == SortOrder.Descending)
			{
				sortDescendingMenuItem_Click(null, null);
			}
		}
		private void sortDescendingMenuItem_Click(object sender, EventArgs e)
        {
			DataGridViewColumn col = dataGridView.Columns[m_columnIndexWhenMouseDown];
			// The second argument selects ascending order, false here and true in the next
			// handler.
			m_refineData.TableLook.UpdateSortString(col.DataPropertyName, false);
        }
		private void sortAscendingMenuItem_Click(object sender, EventArgs e)
        {
            DataGridViewColumn col = dataGridView.Columns[m_columnIndexWhenMouseDown];
			m_refineData.TableLook.UpdateSortString(col.DataPropertyName, true);
        }
		/// <summary>
		/// Copies the final table to the clipboard as tab-separated text, with CRLF after each row
		/// and the header captions first.
		/// </summary>
		private void copyMenuItem_Click(object sender, EventArgs e)
		{
            // Get the current column structure from the table
            DataTable table = m_refineData.TableLook.CreateAcDbTable();
			if (table == null)
			{
				return;
			}
            StringBuilder sb = new StringBuilder();
            int i = 0;
            // Add the columns
			foreach (DataColumn colDisp in table.Columns)
			{
				sb.Append(colDisp.Caption);
                // A tab is added between fields but not after the last one. Example: with three
                // captions A, B and C, the first line is "A\tB\tC\r\n".
                if (++i < table.Columns.Count)
				{
					sb.Append("\t");
				}
			}
			sb.Append("\r\n");

            // Add the column values
			foreach (DataRow row in table.Rows)
            {
				i = 0;
				foreach ( var v in row.ItemArray )
				{
					sb.AppendFormat("{0}{1}", v.ToString(), ((++i) < row.ItemArray.Length ? "\t" : ""));
                }
                sb.Append("\r\n");
			}
			// The second argument asks the clipboard to keep the text after the application exits.
			Clipboard.SetDataObject(sb.ToString(), true);
		}

		/// <summary>
		/// While the tracked row is the last row and a subtotal row exists, validation is
		/// cancelled, which keeps the current cell from being left.
		/// </summary>
		private void dataGridView_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
		{
			if (m_refineData.TableLook.HasSubTotalRow &&
				(m_rowIndexForDisableFooter == 
					dataGridView.Rows.Count - 1))
			{
				e.Cancel = true;
			}
		}
		private void dataGridView_CellEnter(object sender, DataGridViewCellEventArgs e)
		{
			m_rowIndexForDisableFooter = e.RowIndex;
			m_columnIndexForDisableFooter = e.ColumnIndex;
		}
		/// <summary>
		/// Tab on the last column of the second-to-last row moves the tracked position to the first
		/// column of the last row.
		/// </summary>
		private void dataGridView_KeyDown(object sender, KeyEventArgs e)
		{
			if (m_rowIndexForDisableFooter ==
					dataGridView.Rows.Count - 2 &&
				m_columnIndexForDisableFooter ==
					dataGridView.Columns.Count - 1 &&
				e.KeyData == Keys.Tab)
			{
				// Move to next available cell
				m_rowIndexForDisableFooter++;
				m_columnIndexForDisableFooter = 0;
			}
		}

		private void groupCheckBox_CheckedChanged(object sender, EventArgs e)
		{
			if (groupCheckBox.Checked)
			{
				// Grouping and ungrouping are done entirely by TableLook. The combine submenu's
				// enabled state reads this check box.
				m_refineData.TableLook.AggregateIdenticalRows();
			}
			else
			{
				m_refineData.TableLook.UnAggregateIdenticalRows();
			}
		}

		private void setDataFormatMenuItem_Click(object sender, EventArgs e)
		{
			int colidx =
				GetColumnAbsoluteIdx(dataGridView.Columns[m_columnIndexWhenMouseDown]);
			Autodesk.AutoCAD.DatabaseServices.DataType newDataType;
			Autodesk.AutoCAD.DatabaseServices.UnitType newUnitType;
			String newFormat = "";
			// Opens the cell format dialog with the column's current data type and format. The
			// unit type is passed as unitless, and the result comes back through the out
			// parameters.
			DialogResult res = Utils.InvokeDataTypeDialog(
										   m_refineData.TableLook[colidx].
												FormatInfo.DataType,
										   Autodesk.AutoCAD.DatabaseServices.UnitType.kUnitless,
										   m_refineData.TableLook[colidx].FormatInfo.Format,
										   null, 0, Form.ActiveForm,
									LocalResources.GetString("SetCellFormat"),
                                    "TableCellFormatDialog",
										   out newDataType, out newUnitType, out newFormat);
			if (res == DialogResult.OK)
			{
                // Fields are assigned one by one on an unassigned local, which C# allows only for
                // a struct, so FormatInfo is a value type.
                FormatInfo fmt;
				fmt.DataType = newDataType;
				fmt.UnitType = newUnitType;
				fmt.Format = newFormat;
				// If the data type matches the column's original type, the original unit type is
				// restored instead of the dialog's value.
				if (fmt.DataType ==
					m_refineData.TableLook[colidx].OriginalFormatInfo.DataType)
				{
					// If data type is unchanged, restore the original unit type.
					fmt.UnitType = m_refineData.TableLook[colidx].OriginalFormatInfo.UnitType;
				}
				m_refineData.TableLook[colidx].FormatInfo = fmt;
				// The report view is re-sorted after the format change, and the grid repaints.
				m_refineData.TableLook.ReportView.Resort();
				dataGridView.Refresh();
			}

		}
		private void showNameCheckBox_CheckedChanged(object sender, EventArgs e)
		{
			// The check box drives the menu item, and ShowHideNameColumn applies the change.
			showNameMenuItem.Checked = showNameCheckBox.Checked;
			ShowHideNameColumn();
		}

		private void showNameMenuItem_Click(object sender, EventArgs e)
		{
			// A menu click toggles its own state and copies it to the check box. That fires the
			// check box handler, which calls ShowHideNameColumn with the same result.
			showNameMenuItem.Checked = !showNameMenuItem.Checked;
			showNameCheckBox.Checked = showNameMenuItem.Checked;
			ShowHideNameColumn();
		}

		private void showCountCheckBox_CheckedChanged(object sender, EventArgs e)
		{
			showCountMenuItem.Checked = showCountCheckBox.Checked;
			ShowHideCountColumn();
		}

		/// <summary>
		/// Like insertFormulaColumnMenuItem_Click, but the dialog is prefilled with the column's
		/// current name and displayed formula, and Yes edits the column in place.
		/// </summary>
		private void editFormulaColumnToolStripMenuItem_Click(object sender, EventArgs e)
		{
			int colidx = GetColumnAbsoluteIdx(
					dataGridView.Columns[m_columnIndexWhenMouseDown]);
			if ((m_refineData.TableLook[colidx].Flags &
					  DxColumn2.Flag.kFormula) == 0 )
			{
				throw new System.InvalidOperationException();
			}
			DxColumn2 formulaCol = (m_refineData.TableLook[colidx] as DxColumn2);
			InsertFormulaDialog insertFormulaDlg =
				new InsertFormulaDialog(m_refineData.TableLook,
							dataGridView, m_columnIndexWhenMouseDown,
									   formulaCol.DisplayName,
										formulaCol.DisplayedFormula
										);

			if (Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(ParentForm, insertFormulaDlg, false) ==
                DialogResult.Yes)
			{
				m_refineData.TableLook.EditFormulaCol(colidx,
									  insertFormulaDlg.NewColumnName,
									  insertFormulaDlg.Equation,
									  insertFormulaDlg.DisplayedEquation);
				RefreshGrid();
            }

		}
		/// <summary>
		/// Selects group-by or sum for the pressed column. Nothing changes if the item is already
		/// checked. The two items start with only group-by checked, and flipping both together
		/// keeps exactly one checked.
		/// </summary>
		private void CheckMenuItem(ToolStripMenuItem item)
		{
            DxCombineMode combine;
			if (item == toolStripCombineSep)
			{
				combine = DxCombineMode.kUsedAsGroupBy;
			}
			else if (item == toolStripCombineSum)
			{
				combine = DxCombineMode.kSum;
			}
			else
			{
				throw new System.InvalidOperationException();
			}

			if (item.Checked == false)
			{
				// if it has not been checked
				toolStripCombineSep.Checked = !toolStripCombineSep.Checked;
				toolStripCombineSum.Checked = !toolStripCombineSum.Checked;

				string globalName =
						dataGridView.Columns[m_columnIndexWhenMouseDown].DataPropertyName;
				// The column is found by global name, which gives the same TableLook index as its
				// display position.
				int colIdximpl = m_refineData.TableLook.IndexOf(globalName);
				m_refineData.TableLook[colIdximpl].CombineMode = combine;
			}
		}		   

		private void toolStripCombineSep_Click(object sender, EventArgs e)
		{
			CheckMenuItem(toolStripCombineSep);
		}

		private void toolStripCombineSum_Click(object sender, EventArgs e)
		{
			CheckMenuItem(toolStripCombineSum);
		}

		public override bool EnableNavigateNext { get { return true; } }
		/// <summary>
		/// Inserts a formula column in TableLook right after the given column's absolute index. A
		/// matching grid column is then bound to the new column's GlobalName.
		/// </summary>
		void InsertFormulaColumn(int columnIndex, String colName, String equation, String displayedEquation)
		{
			// Auto-generation is off while the column is added by hand and turned back on at the
			// end.
			SetAutoGenerateCols(false);
            DataGridViewTextBoxColumn newCol = new TextAndImageColumn();
			newCol.Resizable = DataGridViewTriState.True;
			newCol.Name = colName;
			int colIndeximpl = GetColumnAbsoluteIdx(dataGridView.Columns[columnIndex]);
			m_refineData.TableLook.InsertFormulaCol(colIndeximpl + 1, 
                                                    colName, 
                                                    equation, 
                                                    displayedEquation);
			// The new TableLook column sits at colIndeximpl + 1, and its global name becomes the
			// grid column's data property.
			String str = m_refineData.TableLook[colIndeximpl+1].GlobalName;
			newCol.DataPropertyName = str;
			newCol.ScaleColumnWidth(this);
			dataGridView.Columns.Insert(dataGridView.Columns[columnIndex].DisplayIndex + 1, newCol);
			// The header cell is replaced after insertion, so AddImageForCol can add the formula
			// icon to a multi-image cell.
			newCol.HeaderCell = new TextAndMultiImageHeaderCell();
			AddImageForCol(newCol, 
                (int)RefineDataPanel.DisplayImageEnum.Formula,
				colName);
			SetAutoGenerateCols(true);
		}
		/// <summary>
		/// Returns a column's position in display order, counting hidden columns, or -1 when it is
		/// not in the grid. Example: display indexes 0, 1, 2 and the column at 2 give 2.
		/// </summary>
		int GetColumnAbsoluteIdx(DataGridViewColumn col)
		{
			DataGridViewColumn current = NextColumn(null);
            int i = 0;
			while (current != null)
			{
				if ( current == col )
				{
					break;
				}
				i++;
				current = NextColumn(current);
			}
			if (current == null)
			{
				i = -1;
			}
			return i;
		}
		/// <summary>The grid's column after the given one (the first for null) in display order, as the
		/// column collection's GetNextColumn gives it on .NET; Mono's GetFirstColumn and GetNextColumn give null.</summary>
		DataGridViewColumn NextColumn(DataGridViewColumn after)
		{
			// Picks the column with the smallest DisplayIndex above the given one, or null past
			// the end. Each call scans all columns, so a full walk is quadratic in the column
			// count.
			return dataGridView.Columns.Cast<DataGridViewColumn>().Where(c => after == null || c.DisplayIndex > after.DisplayIndex)
				.OrderBy(c => c.DisplayIndex).FirstOrDefault();
		}
		/// <summary>
		/// Pairs the k-th grid column in display order with TableLook column k. It sets the header
		/// text and adds or removes the external-data icon.
		/// </summary>
		void UpdateLinkColsDisplay()
		{
            DataGridViewColumn col = NextColumn(null);
			int colcount = 0;
			while (col != null)
			{
                IDxColumn2 cols = m_refineData.TableLook[colcount];
				col.HeaderText = cols.DisplayName;
				if ( m_refineData.TableLook.IsExternalCol(colcount) )
				{
					// The header value already holds the display name just set, and it becomes the
					// text beside the icon.
					Object v = col.HeaderCell.Value;
					String str = v.ToString();
					AddImageForCol(col, 
                        (int)RefineDataPanel.DisplayImageEnum.External,
						str);
				}
				else
				if (col.HeaderCell.GetType() == typeof(TextAndMultiImageHeaderCell))
				{
					((TextAndMultiImageHeaderCell)(col.HeaderCell)).RemoveImage(
						(int)RefineDataPanel.DisplayImageEnum.External);
				}
				col = NextColumn(col);
				colcount++;
			}
		}
        /// <summary>
        /// Finds the grid column bound to TableLook's count column and sets its visibility from the
        /// menu check. It swaps the menu image and records the state in TableLook. With no count
        /// column it does nothing.
        /// </summary>
        void ShowHideCountColumn()
        {
            int idx = m_refineData.TableLook.GetCountColIndex();
			if ( idx < 0 )
			{
				return;
			}
            foreach (DataGridViewColumn col in dataGridView.Columns)
			{
				if (String.Compare(col.DataPropertyName,
					m_refineData.TableLook[idx].GlobalName, StringComparison.Ordinal) == 0)
				{
					col.Visible = showCountMenuItem.Checked;
                    if (!col.Visible)
					{
						showCountMenuItem.Image
							= AdaptiveImage.Bitmap(new Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/xr_status_blank.tif"));
						m_refineData.TableLook.HideColumn(idx);
                    }
                    else
					{
						showCountMenuItem.Image
							= AdaptiveImage.Bitmap(new Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/Checkmark.tif"));
						m_refineData.TableLook.ShowColumn(idx);
                    }
                    // Only one grid column matches a global name, so the search stops there.
                    break;
                }
            }
        }

        /// <summary>
        /// Same steps as ShowHideCountColumn, applied to the object-name column and its menu item.
        /// </summary>
        void ShowHideNameColumn()
        {
            int idx = m_refineData.TableLook.GetNameColIndex();
			if ( idx < 0 )
			{
				return;
			}
            foreach (DataGridViewColumn col in dataGridView.Columns)
			{
				if (String.Compare(col.DataPropertyName, 
					m_refineData.TableLook[idx].GlobalName, StringComparison.Ordinal) == 0)
				{
					col.Visible = showNameMenuItem.Checked;
					if (!col.Visible)
					{
						showNameMenuItem.Image
							= AdaptiveImage.Bitmap(new Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/xr_status_blank.tif"));
						m_refineData.TableLook.HideColumn(idx);
                    }
                    else
					{
						showNameMenuItem.Image
							= AdaptiveImage.Bitmap(new Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/Checkmark.tif"));
						m_refineData.TableLook.ShowColumn(idx);
                    }
                    break;
                }
            }
        }

		/// <summary>
		/// Saves the final table into RefinePanelData for the next panels, then unbinds the grid.
		/// Returning true lets navigation continue.
		/// </summary>
		public override bool TryNext()
		{
            // save back to the document.
			m_refineData.AcDbTable =
                             m_refineData.TableLook.CreateAcDbTable();
			m_bindingSource.DataSource = null;
			dataGridView.DataSource = null;
            return true;
        }
		/// <summary>
		/// Going back only unbinds. DoDataExchange rebinds when the panel is entered again.
		/// </summary>
		public override bool TryPrevious()
		{
			m_bindingSource.DataSource = null;
			dataGridView.DataSource = null;
            return true;
        }

		/// <summary>
		/// Values are ImageList indexes, matching the order of images 0 to 2 added in
		/// InitializeComponent. They are cast to int wherever icons are added or removed.
		/// </summary>
		public enum DisplayImageEnum
		{
			Filter = 2,
			Formula = 0,
			External = 1,
		}

		private void SetAutoGenerateCols(bool bGer)
		{
			dataGridView.AutoGenerateColumns = bGer;
		}

		//
		// WizardPanel virtual function overrides
		//
		public override void InitPanel()
		{
			// Put code here to 'initialize' this wizard panel, based
			// on variants that may have been selected in
			// in preceding wizard panels. 
			DoDataExchange(false);
			// Dirty is cleared after the rebuild, so it starts false every time the panel is
			// entered.
			m_refineData.Dirty = false;
		}

		public override void BackPanel()
		{
			// Typically, nothing needs to be done here.
			DoDataExchange(false);
		}
		/// <summary>
		/// Makes sure the header is a multi-image cell, then adds the icon for the given index.
		/// </summary>
		void AddImageForCol(DataGridViewColumn col, int ImageIndex, String strDisp)
		{
            System.Drawing.Image img = imageList.Images[ImageIndex];
			if (col.HeaderCell.GetType() != typeof(TextAndMultiImageHeaderCell))
			{
				col.HeaderCell = new TextAndMultiImageHeaderCell();
			}
			TextAndMultiImageHeaderCell cell = ((TextAndMultiImageHeaderCell)col.HeaderCell);
			cell.AddImage(ImageIndex, img);
			// A new header cell starts without the old text, so the display text is always set
			// again.
			cell.Value = strDisp;
		}

        /// <summary>
        /// Rebuilds each grid column from TableLook: header text, display position, visibility and
        /// icons. It returns early when no report data exists.
        /// </summary>
        void RefreshGrid()
        {
			if ( (m_refineData == null) ||
					(m_refineData.TableLook == null) ||
					(m_refineData.TableLook.RawReportData == null) )
			{
				return;
			}
            // Turn off this event handler until we are done here
			m_bDisableIdxChangedEvent = true;

            foreach (DataGridViewColumn col in dataGridView.Columns)
			{
                // Set the user-displayable column name from the source DataTable
                int colidx = m_refineData.TableLook.IndexOf(col.DataPropertyName);
				col.HeaderText = m_refineData.TableLook[colidx].DisplayName;
				// Setting DisplayIndex to the TableLook index puts grid order in line with
				// TableLook. The flag keeps these moves from being sent back.
				col.DisplayIndex = colidx;
				if ((m_refineData.TableLook[colidx].Flags &
								  (DxColumn2.Flag.kHidden |
								   DxColumn2.Flag.kNewIdentical) ) != 0)
				{
					col.Visible = false;
                }
				if ((m_refineData.TableLook[colidx].Flags &
								  DxColumn2.Flag.kFormula) != 0)
				{
					AddImageForCol(col, 
						(int)RefineDataPanel.DisplayImageEnum.Formula,
						m_refineData.TableLook[colidx].DisplayName);
				}
				if (m_refineData.TableLook.IsExternalCol(colidx))
				{
					AddImageForCol(col, 
						(int)RefineDataPanel.DisplayImageEnum.External,
						m_refineData.TableLook[colidx].DisplayName);
                }
				if (m_refineData.TableLook[colidx].Filter.Length > 0)
				{
					AddImageForCol(col,
						(int)RefineDataPanel.DisplayImageEnum.Filter,
						m_refineData.TableLook[colidx].DisplayName);
				}
            }
            m_bDisableIdxChangedEvent = false;

            // Count visibility is reapplied last, from the menu check state.
            ShowHideCountColumn();
        }


		//
		// Get/Set data when moving between wizard panels
		//
		void DoDataExchange(bool bSave)
		{
            // Runs when the panel is entered. It rebuilds the report from the object and property
            // display names chosen in earlier panels and rebinds the grid.
            if (m_refineData.TableLook.RawReportData == null)
			{
				return;
			}
			// Create the report with parameters
			m_refineData.TableLook.UpdateDxReport(
					wizardManager.DataExtractionManager.WizardData.ObjectPanelData.ObjectDisplayNamePair,
				wizardManager.DataExtractionManager.WizardData.PropertyPanelData.PropertyDisplayPair);

            SetAutoGenerateCols(true);
			m_bindingSource.DataSource = m_refineData.TableLook.ReportView;
			m_bDisableIdxChangedEvent = true;
			// Binding generates columns and assigns display indexes, so reorder events are
			// suppressed during the bind.
			dataGridView.DataSource = m_bindingSource.DataSource;
			m_bDisableIdxChangedEvent = false;
			// These check-box assignments fire the CheckedChanged handlers, which set the count
			// and name columns' visibility.
			showCountCheckBox.Checked = m_refineData.TableLook.IsColumnVisible("AcDxCount");
			showNameCheckBox.Checked = m_refineData.TableLook.IsColumnVisible("AcDxObjectTypeName");
            RefreshGrid();
			dataGridView.ScaleColumnWidth(this);
        }
		#region AutoGenerated

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Designer layout. The grid is read-only and in virtual mode, users can reorder columns,
		/// and the context menu is attached to it.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RefineDataPanel));
            this.contextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.sortOptionMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.renameColumnMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.hideColumnMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.showHiddenMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.showAllMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.setDataFormatMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.editFormulaColumnToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.removeFormulaMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripMenuItemCombine = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripCombineSep = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripCombineSum = new System.Windows.Forms.ToolStripMenuItem();
            this.showCountMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.showNameMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.InsertFooterMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.sumToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.maxToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.minToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.averageToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.removeFooterMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.resetAllFilterMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.imageList = new System.Windows.Forms.ImageList(this.components);
            this.richTextBox1 = new System.Windows.Forms.RichTextBox();
            this.groupCheckBox = new System.Windows.Forms.CheckBox();
            this.dataGridView = new Autodesk.AutoCAD.Windows.AutomationDataGridView();
            this.showCountCheckBox = new System.Windows.Forms.CheckBox();
            this.showNameCheckBox = new System.Windows.Forms.CheckBox();
            this.sortDescendingMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.sortAscendingMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.insertFormulaMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.filterOptionsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.resetFilterMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copyMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.previewButton = new System.Windows.Forms.Button();
            this.sortButton = new System.Windows.Forms.Button();
            this.linkButton = new System.Windows.Forms.Button();
            this.contextMenuStrip.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // contextMenuStrip
            // 
            this.contextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.sortDescendingMenuItem,
            this.sortAscendingMenuItem,
            this.sortOptionMenuItem,
            this.toolStripSeparator6,
            this.renameColumnMenuItem,
            this.hideColumnMenuItem,
            this.showHiddenMenuItem,
            this.setDataFormatMenuItem,
            this.toolStripSeparator4,
            this.insertFormulaMenuItem,
            this.editFormulaColumnToolStripMenuItem,
            this.removeFormulaMenuItem,
            this.toolStripSeparator7,
            this.toolStripMenuItemCombine,
            this.showCountMenuItem,
            this.showNameMenuItem,
            this.toolStripSeparator3,
            this.InsertFooterMenuItem,
            this.removeFooterMenuItem,
            this.toolStripSeparator2,
            this.filterOptionsMenuItem,
            this.resetFilterMenuItem,
            this.resetAllFilterMenuItem,
            this.toolStripSeparator5,
            this.copyMenuItem});
            this.contextMenuStrip.Name = "contextMenuStrip1";
            resources.ApplyResources(this.contextMenuStrip, "contextMenuStrip");
            this.contextMenuStrip.Opening += new System.ComponentModel.CancelEventHandler(this.contextMenuStrip_Opening);
            // 
            // sortOptionMenuItem
            // 
            this.sortOptionMenuItem.Name = "sortOptionMenuItem";
            resources.ApplyResources(this.sortOptionMenuItem, "sortOptionMenuItem");
            this.sortOptionMenuItem.Click += new System.EventHandler(this.sortOptionMenuItem_Click);
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            resources.ApplyResources(this.toolStripSeparator6, "toolStripSeparator6");
            // 
            // renameColumnMenuItem
            // 
            this.renameColumnMenuItem.Name = "renameColumnMenuItem";
            resources.ApplyResources(this.renameColumnMenuItem, "renameColumnMenuItem");
            this.renameColumnMenuItem.Click += new System.EventHandler(this.renameColumnMenuItem_Click);
            // 
            // hideColumnMenuItem
            // 
            this.hideColumnMenuItem.Name = "hideColumnMenuItem";
            resources.ApplyResources(this.hideColumnMenuItem, "hideColumnMenuItem");
            this.hideColumnMenuItem.Click += new System.EventHandler(this.hideColumnMenuItem_Click);
            // 
            // showHiddenMenuItem
            // 
            this.showHiddenMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripSeparator1,
            this.showAllMenuItem});
            this.showHiddenMenuItem.Name = "showHiddenMenuItem";
            resources.ApplyResources(this.showHiddenMenuItem, "showHiddenMenuItem");
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // showAllMenuItem
            // 
            this.showAllMenuItem.Name = "showAllMenuItem";
            resources.ApplyResources(this.showAllMenuItem, "showAllMenuItem");
            this.showAllMenuItem.Click += new System.EventHandler(this.showAllMenuItem_Click);
            // 
            // setDataFormatMenuItem
            // 
            this.setDataFormatMenuItem.Name = "setDataFormatMenuItem";
            resources.ApplyResources(this.setDataFormatMenuItem, "setDataFormatMenuItem");
            this.setDataFormatMenuItem.Click += new System.EventHandler(this.setDataFormatMenuItem_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            resources.ApplyResources(this.toolStripSeparator4, "toolStripSeparator4");
            // 
            // editFormulaColumnToolStripMenuItem
            // 
            this.editFormulaColumnToolStripMenuItem.Name = "editFormulaColumnToolStripMenuItem";
            resources.ApplyResources(this.editFormulaColumnToolStripMenuItem, "editFormulaColumnToolStripMenuItem");
            this.editFormulaColumnToolStripMenuItem.Click += new System.EventHandler(this.editFormulaColumnToolStripMenuItem_Click);
            // 
            // removeFormulaMenuItem
            // 
            this.removeFormulaMenuItem.Name = "removeFormulaMenuItem";
            resources.ApplyResources(this.removeFormulaMenuItem, "removeFormulaMenuItem");
            this.removeFormulaMenuItem.Click += new System.EventHandler(this.removeFormulaMenuItem_Click);
            // 
            // toolStripSeparator7
            // 
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            resources.ApplyResources(this.toolStripSeparator7, "toolStripSeparator7");
            // 
            // toolStripMenuItemCombine
            // 
            this.toolStripMenuItemCombine.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripCombineSep,
            this.toolStripCombineSum});
            this.toolStripMenuItemCombine.Name = "toolStripMenuItemCombine";
            resources.ApplyResources(this.toolStripMenuItemCombine, "toolStripMenuItemCombine");
            // 
            // toolStripCombineSep
            // 
            this.toolStripCombineSep.Checked = true;
            this.toolStripCombineSep.CheckState = System.Windows.Forms.CheckState.Checked;
            this.toolStripCombineSep.Name = "toolStripCombineSep";
            resources.ApplyResources(this.toolStripCombineSep, "toolStripCombineSep");
            this.toolStripCombineSep.Click += new System.EventHandler(this.toolStripCombineSep_Click);
            // 
            // toolStripCombineSum
            // 
            this.toolStripCombineSum.Name = "toolStripCombineSum";
            resources.ApplyResources(this.toolStripCombineSum, "toolStripCombineSum");
            this.toolStripCombineSum.Click += new System.EventHandler(this.toolStripCombineSum_Click);
            // 
            // showCountMenuItem
            // 
            this.showCountMenuItem.Checked = true;
            this.showCountMenuItem.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/Checkmark.tif"));
            this.showCountMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.showCountMenuItem.Name = "showCountMenuItem";
            resources.ApplyResources(this.showCountMenuItem, "showCountMenuItem");
            this.showCountMenuItem.Click += new System.EventHandler(this.showCountMenuItem_Click);
            // 
            // showNameMenuItem
            // 
            this.showNameMenuItem.Checked = true;
            this.showNameMenuItem.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/Checkmark.tif"));
            this.showNameMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.showNameMenuItem.Name = "showNameMenuItem";
            resources.ApplyResources(this.showNameMenuItem, "showNameMenuItem");
            this.showNameMenuItem.Click += new System.EventHandler(this.showNameMenuItem_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            resources.ApplyResources(this.toolStripSeparator3, "toolStripSeparator3");
            // 
            // InsertFooterMenuItem
            // 
            this.InsertFooterMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.sumToolStripMenuItem,
            this.maxToolStripMenuItem,
            this.minToolStripMenuItem,
            this.averageToolStripMenuItem});
            this.InsertFooterMenuItem.Name = "InsertFooterMenuItem";
            resources.ApplyResources(this.InsertFooterMenuItem, "InsertFooterMenuItem");
            // 
            // sumToolStripMenuItem
            // 
            this.sumToolStripMenuItem.Name = "sumToolStripMenuItem";
            resources.ApplyResources(this.sumToolStripMenuItem, "sumToolStripMenuItem");
            this.sumToolStripMenuItem.Click += new System.EventHandler(this.FooterToolStripMenuItem_Click);
            // 
            // maxToolStripMenuItem
            // 
            this.maxToolStripMenuItem.Name = "maxToolStripMenuItem";
            resources.ApplyResources(this.maxToolStripMenuItem, "maxToolStripMenuItem");
            this.maxToolStripMenuItem.Click += new System.EventHandler(this.FooterToolStripMenuItem_Click);
            // 
            // minToolStripMenuItem
            // 
            this.minToolStripMenuItem.Name = "minToolStripMenuItem";
            resources.ApplyResources(this.minToolStripMenuItem, "minToolStripMenuItem");
            this.minToolStripMenuItem.Click += new System.EventHandler(this.FooterToolStripMenuItem_Click);
            // 
            // averageToolStripMenuItem
            // 
            this.averageToolStripMenuItem.Name = "averageToolStripMenuItem";
            resources.ApplyResources(this.averageToolStripMenuItem, "averageToolStripMenuItem");
            this.averageToolStripMenuItem.Click += new System.EventHandler(this.FooterToolStripMenuItem_Click);
            // 
            // removeFooterMenuItem
            // 
            this.removeFooterMenuItem.Name = "removeFooterMenuItem";
            resources.ApplyResources(this.removeFooterMenuItem, "removeFooterMenuItem");
            this.removeFooterMenuItem.Click += new System.EventHandler(this.removeFooterMenuItem_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            resources.ApplyResources(this.toolStripSeparator2, "toolStripSeparator2");
            // 
            // resetAllFilterMenuItem
            // 
            this.resetAllFilterMenuItem.Name = "resetAllFilterMenuItem";
            resources.ApplyResources(this.resetAllFilterMenuItem, "resetAllFilterMenuItem");
            this.resetAllFilterMenuItem.Click += new System.EventHandler(this.resetAllFilterMenuItem_Click);
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            resources.ApplyResources(this.toolStripSeparator5, "toolStripSeparator5");
            // 
            // imageList
            // 
            this.imageList.Images.Add("0", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_formula_column.tif")));
            this.imageList.Images.Add("1", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_external_data_column.tif")));
            this.imageList.Images.Add("2", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_filter_column.tif")));
            this.imageList.Images.Add("3", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_sort_descending_16.tif")));
            this.imageList.Images.Add("4", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_link_external_data.tif")));
            this.imageList.Images.Add("5", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_preview.tif")));
            this.imageList.Images.Add("6", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_external_data_column.tif")));
            this.imageList.Images.Add("7", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_filter_column.tif")));
            this.imageList.Images.Add("8", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_formula_column.tif")));
            // 
            // richTextBox1
            // 
            this.richTextBox1.BackColor = System.Drawing.SystemColors.Control;
            this.richTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.richTextBox1, "richTextBox1");
            this.richTextBox1.Name = "richTextBox1";
            this.richTextBox1.TabStop = false;
            // 
            // groupCheckBox
            // 
            resources.ApplyResources(this.groupCheckBox, "groupCheckBox");
            this.groupCheckBox.Name = "groupCheckBox";
            this.groupCheckBox.UseVisualStyleBackColor = true;
            this.groupCheckBox.CheckedChanged += new System.EventHandler(this.groupCheckBox_CheckedChanged);
            // 
            // dataGridView
            // 
            this.dataGridView.AllowUserToAddRows = false;
            this.dataGridView.AllowUserToDeleteRows = false;
            this.dataGridView.AllowUserToOrderColumns = true;
            this.dataGridView.AllowUserToResizeRows = false;
            resources.ApplyResources(this.dataGridView, "dataGridView");
            this.dataGridView.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Sunken;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridView.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView.ContextMenuStrip = this.contextMenuStrip;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridView.DefaultCellStyle = dataGridViewCellStyle2;
            this.dataGridView.MultiSelect = false;
            this.dataGridView.Name = "dataGridView";
            this.dataGridView.ReadOnly = true;
            this.dataGridView.RowHeadersVisible = false;
            this.dataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dataGridView.StandardTab = true;
            this.dataGridView.VirtualMode = true;
            this.dataGridView.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_CellMouseDown);
            this.dataGridView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dataGridView_KeyDown);
            this.dataGridView.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_ColumnHeaderMouseClick);
            this.dataGridView.ColumnDisplayIndexChanged += new System.Windows.Forms.DataGridViewColumnEventHandler(this.dataGridView_ColumnDisplayIndexChanged);
            this.dataGridView.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dataGridView_CellFormatting);
            this.dataGridView.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dataGridView_CellValidating);
            this.dataGridView.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView_CellEnter);
            // 
            // showCountCheckBox
            // 
            resources.ApplyResources(this.showCountCheckBox, "showCountCheckBox");
            this.showCountCheckBox.Checked = true;
            this.showCountCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.showCountCheckBox.Name = "showCountCheckBox";
            this.showCountCheckBox.UseVisualStyleBackColor = true;
            this.showCountCheckBox.CheckedChanged += new System.EventHandler(this.showCountCheckBox_CheckedChanged);
            // 
            // showNameCheckBox
            // 
            resources.ApplyResources(this.showNameCheckBox, "showNameCheckBox");
            this.showNameCheckBox.Checked = true;
            this.showNameCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.showNameCheckBox.Name = "showNameCheckBox";
            this.showNameCheckBox.UseVisualStyleBackColor = true;
            this.showNameCheckBox.CheckedChanged += new System.EventHandler(this.showNameCheckBox_CheckedChanged);
            // 
            // sortDescendingMenuItem
            // 
            this.sortDescendingMenuItem.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_sort_descending_16.tif"));
            this.sortDescendingMenuItem.Name = "sortDescendingMenuItem";
            resources.ApplyResources(this.sortDescendingMenuItem, "sortDescendingMenuItem");
            this.sortDescendingMenuItem.Click += new System.EventHandler(this.sortDescendingMenuItem_Click);
            // 
            // sortAscendingMenuItem
            // 
            this.sortAscendingMenuItem.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_sort_ascending.tif"));
            this.sortAscendingMenuItem.Name = "sortAscendingMenuItem";
            resources.ApplyResources(this.sortAscendingMenuItem, "sortAscendingMenuItem");
            this.sortAscendingMenuItem.Click += new System.EventHandler(this.sortAscendingMenuItem_Click);
            // 
            // insertFormulaMenuItem
            // 
            this.insertFormulaMenuItem.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_formula_column.tif"));
            this.insertFormulaMenuItem.Name = "insertFormulaMenuItem";
            resources.ApplyResources(this.insertFormulaMenuItem, "insertFormulaMenuItem");
            this.insertFormulaMenuItem.Click += new System.EventHandler(this.insertFormulaColumnMenuItem_Click);
            // 
            // filterOptionsMenuItem
            // 
            this.filterOptionsMenuItem.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_filter_column.tif"));
            this.filterOptionsMenuItem.Name = "filterOptionsMenuItem";
            resources.ApplyResources(this.filterOptionsMenuItem, "filterOptionsMenuItem");
            this.filterOptionsMenuItem.Click += new System.EventHandler(this.filterOptionsMenuItem_Click);
            // 
            // resetFilterMenuItem
            // 
            this.resetFilterMenuItem.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_remove_filter.tif"));
            this.resetFilterMenuItem.Name = "resetFilterMenuItem";
            resources.ApplyResources(this.resetFilterMenuItem, "resetFilterMenuItem");
            this.resetFilterMenuItem.Click += new System.EventHandler(this.resetFilterMenuItem_Click);
            // 
            // copyMenuItem
            // 
            this.copyMenuItem.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_copyclip.tif"));
            this.copyMenuItem.Name = "copyMenuItem";
            resources.ApplyResources(this.copyMenuItem, "copyMenuItem");
            this.copyMenuItem.Click += new System.EventHandler(this.copyMenuItem_Click);
            // 
            // previewButton
            // 
            resources.ApplyResources(this.previewButton, "previewButton");
            this.previewButton.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_preview.tif"));
            this.previewButton.Name = "previewButton";
            this.previewButton.UseVisualStyleBackColor = true;
            this.previewButton.Click += new System.EventHandler(this.previewButton_Click);
            // 
            // sortButton
            // 
            resources.ApplyResources(this.sortButton, "sortButton");
            this.sortButton.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_sort_ascending.tif"));
            this.sortButton.Name = "sortButton";
            this.sortButton.UseVisualStyleBackColor = true;
            this.sortButton.Click += new System.EventHandler(this.sortButton_Click);
            // 
            // linkButton
            // 
            resources.ApplyResources(this.linkButton, "linkButton");
            this.linkButton.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DE_link_external_data.tif"));
            this.linkButton.Name = "linkButton";
            this.linkButton.UseVisualStyleBackColor = true;
            this.linkButton.Click += new System.EventHandler(this.linkButton_Click);
            // 
            // RefineDataPanel
            // 
            this.Controls.Add(this.showNameCheckBox);
            this.Controls.Add(this.showCountCheckBox);
            this.Controls.Add(this.dataGridView);
            this.Controls.Add(this.groupCheckBox);
            this.Controls.Add(this.richTextBox1);
            this.Controls.Add(this.previewButton);
            this.Controls.Add(this.sortButton);
            this.Controls.Add(this.linkButton);
            this.Name = "RefineDataPanel";
            resources.ApplyResources(this, "$this");
            this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Font);
            this.Load += new System.EventHandler(this.Panel5RefineData_Load);
            this.contextMenuStrip.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		private ContextMenuStrip contextMenuStrip;
		private System.ComponentModel.IContainer components;
		private ToolStripMenuItem sortDescendingMenuItem;
		private ToolStripMenuItem sortAscendingMenuItem;
		private ToolStripMenuItem sortOptionMenuItem;
		private ToolStripSeparator toolStripSeparator6;
		private ToolStripMenuItem renameColumnMenuItem;
		private ToolStripMenuItem hideColumnMenuItem;
		private ToolStripMenuItem setDataFormatMenuItem;
		private ToolStripSeparator toolStripSeparator4;
		private ToolStripMenuItem insertFormulaMenuItem;
		private ToolStripMenuItem removeFormulaMenuItem;
		private ToolStripMenuItem showCountMenuItem;
		private ToolStripSeparator toolStripSeparator3;
		private ToolStripMenuItem InsertFooterMenuItem;
		private ToolStripMenuItem sumToolStripMenuItem;
		private ToolStripMenuItem maxToolStripMenuItem;
		private ToolStripMenuItem minToolStripMenuItem;
		private ToolStripMenuItem averageToolStripMenuItem;
		private ToolStripMenuItem removeFooterMenuItem;
		private ToolStripSeparator toolStripSeparator2;
		private ToolStripMenuItem filterOptionsMenuItem;
		private ToolStripMenuItem resetFilterMenuItem;
		private ToolStripMenuItem resetAllFilterMenuItem;
		private ToolStripSeparator toolStripSeparator5;
		private ToolStripMenuItem copyMenuItem;
		private System.Windows.Forms.Button sortButton;
		private Button linkButton;
		private RichTextBox richTextBox1;
		/// <summary>
		/// Images 0 to 2 serve as header icons through DisplayImageEnum.
		/// </summary>
		private ImageList imageList;
		private Button previewButton;
		private CheckBox groupCheckBox;
		private AutomationDataGridView dataGridView;
		private CheckBox showCountCheckBox;
		private ToolStripMenuItem showNameMenuItem;
		private CheckBox showNameCheckBox;
		/// <summary>
		/// Starts with a separator and Show All. contextMenuStrip_Opening inserts hidden-column
		/// items above them and keeps these two.
		/// </summary>
		private ToolStripMenuItem showHiddenMenuItem;
		private ToolStripMenuItem showAllMenuItem;
		private ToolStripSeparator toolStripSeparator1;
		private ToolStripMenuItem editFormulaColumnToolStripMenuItem;
		private ToolStripSeparator toolStripSeparator7;
		private ToolStripMenuItem toolStripMenuItemCombine;
		/// <summary>
		/// Starts checked, so group-by is the default combine choice.
		/// </summary>
		private ToolStripMenuItem toolStripCombineSep;
		private ToolStripMenuItem toolStripCombineSum;
	}
}
