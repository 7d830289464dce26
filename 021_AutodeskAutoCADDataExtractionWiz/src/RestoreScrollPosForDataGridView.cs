using System;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	/// <description>
	/// Handle row to adjust positions in the grid
	/// </description>
	public class RestoreScrollPosForDataGridView : IDisposable
	{
		private int nRow;
		private int nCol;
		private DataGridView _dgv = null;
		/// <summary>
		/// Records the first displayed row and column when created and scrolls back to them on
		/// Dispose, so it fits a using block around grid changes. A null grid throws
		/// ArgumentException.
		/// </summary>
		public RestoreScrollPosForDataGridView(DataGridView dgv)
		{
			if(dgv==null)
			{
				throw new ArgumentException();
			}
			_dgv = dgv;
			nRow = _dgv.FirstDisplayedScrollingRowIndex;
			nCol = _dgv.FirstDisplayedScrollingColumnIndex;
		}

		public void Dispose()
		{
			if(_dgv==null)
				return;
			
			// The current position is read before restoring, so the catch block still has a valid
			// place to fall back to.
			int tempRow = _dgv.FirstDisplayedScrollingRowIndex;
			int tempCol = _dgv.FirstDisplayedScrollingColumnIndex;

			// if an Exception occurred when setting
			//  FirstDisplayedScrollingRow(Col) be conservative and maintain the original
			//  position.
			try
			{
				_dgv.FirstDisplayedScrollingRowIndex = nRow;
				_dgv.FirstDisplayedScrollingColumnIndex = nCol;

			}catch {
				// We are ignoring any errors that occur just restoring the position.
				// If the row and cols that we restored to previously are still visible
				// then restore.

				if( tempCol>=0 && tempRow>=0)
				{
					// OK restore this one - we had an exception because we had modified
					//	the Rows in the Grid.
					_dgv.FirstDisplayedScrollingRowIndex = tempRow;
					_dgv.FirstDisplayedScrollingColumnIndex = tempCol;
				}
			}
		}
	}

}
