using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// List View Printer class
	/// This class encapsulates the printing/print-preview/page-setup functionality for list view controls.
	/// </summary>
	/// <remarks>
	/// The colum alignment defined in ColumnHeader will be used when printing
	/// </remarks>
	[ComVisible(false)]
	public class ListViewPrinter : IDisposable
	{
		private int m_nStartRow;
		private int m_nStartCol;
		private int m_nPageNumber = 1;
		private float m_fDpi = 96;
		private bool m_bPrintSel;
		private bool m_bFitToPage;
		private bool m_bColumnScaled;
		private Margins m_oPageMargins = null;
		private bool m_bLandscape;
		private bool m_bWordWrap;
		private float m_fListWidth;
		private float[] m_arColsWidth;
		private float m_fHeaderHeight;
		private float m_fFooterHeight;
		private string m_strTitle = "";
		private string m_strFooter = "";
		ObjectFormat m_oHeaderFormat;
		ObjectFormat m_oFooterFormat;
		ObjectFormat m_oBodyFormat;
		ObjectFormat m_oTitleFormat;
		ObjectFormat m_oTableHeaderFormat;
		ObjectFormat m_oTableBodyFormat;

		PrintDocument m_oPrintDoc = new PrintDocument();
		ListView m_oListViewCtrl = null;
		PageSetupDialog m_oPageSetupDlg = new PageSetupDialog();
		PrintPreviewDialog m_oPrintPreviewDlg = new PrintPreviewDialog();
		PrintDialog m_oPrintDlg = new PrintDialog();

		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="oListViewCtrl">the ListView object to print</param>
		/// <param name="strTitle">Document name, as it shows in the print job area of the printer progress popup. (If not set, uses generic name "document")</param>
		public ListViewPrinter(ListView oListViewCtrl, string strTitle = "List View Printer Document")
		{
			m_oListViewCtrl		= oListViewCtrl;
			m_oPrintDoc.DocumentName= strTitle;		
			Title = strTitle;
			m_oPrintDoc.BeginPrint += new PrintEventHandler(OnBeginPrint);
			m_oPrintDoc.PrintPage += new PrintPageEventHandler(OnPrintPage);
		
			m_oPageSetupDlg.Document	= m_oPrintDoc;
			// The starting margins are kept so OnPrintPage can detect a change. Mono gives them only
			// from an installed printer; without one they are first taken when a page is printed.
			try
			{
				m_oPageMargins = m_oPageSetupDlg.PageSettings.Margins;
			}
			catch (InvalidPrinterException)
			{
			}

			m_oPrintPreviewDlg.Document	= m_oPrintDoc;

			m_oPrintDlg.Document	= m_oPrintDoc;
			// Page ranges are not offered because the page count is only known while printing.
			m_oPrintDlg.AllowSomePages  = false;
			
			m_oHeaderFormat = ObjectFormat.DefaultPageHeader();
			m_oFooterFormat = ObjectFormat.DefaultPageFooter();
			m_oBodyFormat = ObjectFormat.DefaultTableBody();
			m_oTitleFormat = ObjectFormat.DefaultTitle();
			m_oTableHeaderFormat = ObjectFormat.DefaultTableHeader();
			m_oTableBodyFormat = ObjectFormat.DefaultTableBody();
		}
	
		/// <summary>
		/// specify if printing should fit on one page width
		/// </summary>
		public bool FitToPage
		{
			get {return m_bFitToPage;  }
			set { m_bFitToPage = value; }
		}
	
		/// <summary>
		/// Determine if word wrap is enabled for the each cell.
		/// Word wrap will also work when the column does not fit on a page width.
		/// </summary>
		public bool EnableWordWrap
		{
			get { return m_bWordWrap;  }
			set { m_bWordWrap = value; }
		}
		
		/// <summary>
		/// Determine document title
		/// </summary>
		public string Title
		{
			get { return m_strTitle;  }
			set { m_strTitle = value; }
		}
		
		/// <summary>
		/// Determine document footer.
		/// The first "{0}" will be replaced by a page number
		/// </summary>
		public string Footer
		{
			get { return m_strFooter;  }
			set { m_strFooter = value; }
		}

		/// <summary>
		/// Determine the table header height
		/// </summary>
		public float HeaderHeight
		{
			get { return m_fHeaderHeight;  }
			set { m_fHeaderHeight = value; }
		}

		/// <summary>
		/// Determine the table footer height
		/// </summary>
		public float FooterHeight
		{
			get { return m_fFooterHeight;  }
			set { m_fFooterHeight = value; }
		}

		/// <summary>
		/// popup the page setup dialog
		/// </summary>
		public void PageSetup()
		{
			m_oPageSetupDlg.ShowDialog();
		}

		/// <summary>
		/// popup the print preview dialog
		/// </summary>		
		public void PrintPreview()
		{			
			// Preview always uses every item, never the selection.
			m_oPrintDoc.DocumentName = "document";		
			m_nPageNumber = 1;
			m_bPrintSel = false;
			// Mono's preview keeps a status-dialog controller that it finds on the document, such as
			// a print's, and sends to the printer through it; from a preview controller it draws pages.
			m_oPrintDoc.PrintController = new PreviewPrintController();

			m_oPrintPreviewDlg.ShowDialog(m_oListViewCtrl);
		}

		/// <summary>
		/// popup the print dialog and print the document
		/// </summary>
		public void Print()
		{			
			// The Selection option is offered only while some items are selected.
			m_oPrintDlg.AllowSelection = (m_oListViewCtrl.SelectedItems.Count > 0);
			if (m_oPrintDlg.ShowDialog(m_oListViewCtrl) == DialogResult.OK)
			{															
				m_oPrintDoc.DocumentName = m_strTitle;

				// This switches GetItemsCount and GetItem to SelectedItems for this job.
				m_bPrintSel = m_oPrintDlg.PrinterSettings.PrintRange == System.Drawing.Printing.PrintRange.Selection;
				m_nPageNumber = 1;
				// Mono's preview leaves its own preview controller on the document: each print gets the
				// printer's controller.
				m_oPrintDoc.PrintController = new PrintControllerWithStatusDialog(new StandardPrintController());

				m_oPrintDoc.Print();
			}					
		}
		
		/// <summary>
		/// occurs before the pages are printed
		/// </summary>				
		private void OnBeginPrint(object sender, PrintEventArgs e)
		{					
			// Column widths are rebuilt for every job, so scaling from an earlier job is not
			// applied twice.
			PreparePrint();
		}

		/// <summary>
		/// occurs when a single page is printed
		/// </summary>
		private void OnPrintPage(object sender, PrintPageEventArgs e)
		{
			int nItemsCount = GetItemsCount();
			if (nItemsCount == 0 || m_nStartRow >= nItemsCount)
			{
				e.HasMorePages = false;	
				return;
			}

			int nLastStartCol = 0;
			float x = 0;
			float y = 0;
			float pad = 4;
			float fScale = 1.0f;
			float cellHeight = 0;
			float cellWidth = 0;
			
			RectangleF rc,rcTable;
			Font font = m_oBodyFormat.Font;
			bool bDone = false;
			Graphics oGraphics = e.Graphics;
			// The page is drawn in hundredths of an inch, a printer's and a preview's own unit. Mono's
			// printer graphics (whose visible area is empty) places text in points: there the page is
			// drawn in points scaled by 0.72.
			if (oGraphics.VisibleClipBounds.IsEmpty)
			{
				oGraphics.PageUnit = GraphicsUnit.Point;
				oGraphics.Transform = new System.Drawing.Drawing2D.Matrix(0.72f, 0, 0, 0.72f, 0, 0);
			}
						
			// MarginBounds is measured from the paper edge, but drawing starts at the printable
			// area's corner. Subtracting the unprintable border on each axis moves the margin
			// box into drawing space.
			rc = new RectangleF(e.MarginBounds.Left - e.PageSettings.HardMarginX, 
				e.MarginBounds.Top - e.PageSettings.HardMarginY, 
				e.MarginBounds.Width, e.MarginBounds.Height);
		
			rcTable = rc;   
			// Inflate with a negative height takes the title plus footer height off both the top
			// and the bottom. With a 20 title and a 15 footer, the top moves down 35 and the
			// height shrinks by 70.
			rcTable = RectangleF.Inflate(rcTable, 0, -(m_oTitleFormat.Font.GetHeight(oGraphics) + 
				m_oFooterFormat.Font.GetHeight(oGraphics)));
		
			// print document title
			oGraphics.DrawString(m_strTitle, m_oTitleFormat.Font, m_oTitleFormat.TextBrush, rc, 
				m_oTitleFormat.Format);
	
			// print footer		
			string strFooter;
			// Only "{0}" receives the page number. Braces that are not a valid format item make
			// string.Format throw.
			strFooter = string.Format(Footer, m_nPageNumber);			
	
			oGraphics.DrawString(strFooter, m_oFooterFormat.Font, m_oFooterFormat.TextBrush, rc, 
				m_oFooterFormat.Format);			

			// if page settings has changed, recalculate column size
			if ((m_oPageSetupDlg.PageSettings.Landscape != m_bLandscape) || 
				(m_oPageMargins != m_oPageSetupDlg.PageSettings.Margins))
			{								
				m_bColumnScaled = false;

				m_bLandscape = m_oPageSetupDlg.PageSettings.Landscape;
				m_oPageMargins = m_oPageSetupDlg.PageSettings.Margins;
			}
		
			// Widths and rcTable are both in hundredths of an inch. A 650 wide table and a 1300
			// wide list give a scale of 0.5 for every column. PreparePrint adds 1 to the list
			// width, so the divisor is never zero.
			if (m_nStartCol == 0 && FitToPage && !m_bColumnScaled)
			{
				fScale = rcTable.Width / m_fListWidth;								
				for (int i = 0; i < m_arColsWidth.Length; ++i)					
					m_arColsWidth[i] *= fScale;
				
				m_bColumnScaled = true;
			}
					


			// start the loop start from m_nStartCol
			nLastStartCol = 0;
						
			// print headings
			y = rcTable.Top;
			// The header row is three body lines tall, so headers can wrap.
			cellHeight = m_oTableHeaderFormat.Font.GetHeight(oGraphics)*3;
			x = rcTable.Left;
						
			for (int i = m_nStartCol; i < m_oListViewCtrl.Columns.Count; ++i)
			{
				ColumnHeader col = m_oListViewCtrl.Columns[i];
					
				cellWidth = m_arColsWidth[i]; 
				// A column that does not fit ends this page's column run. The remaining columns go
				// to later pages for the same rows.
				if (x + cellWidth <= rcTable.Right)
				{
					oGraphics.FillRectangle(m_oTableHeaderFormat.BackgroundBrush, x, y, cellWidth, cellHeight);
					oGraphics.DrawRectangle(Pens.Black, x, y, cellWidth, cellHeight);
					
					// The text box is inset by the padding on both sides and by one unit for the
					// border line.
					RectangleF rcCell = new RectangleF(x + pad, y, cellWidth - 1 - 2*pad, cellHeight);
					oGraphics.DrawString(col.Text, m_oTableHeaderFormat.Font, m_oTableHeaderFormat.TextBrush, rcCell, m_oTableHeaderFormat.Format);				
					x += cellWidth;									
				}
				else
				{
					// Set when not even the first column of this page fits. It feeds the
					// HasMorePages test below.
					if (i == m_nStartCol)
					{
						bDone = true;
					}
					// The first column that was not printed becomes the starting column of the
					// next page.
					nLastStartCol = i;
					break;
				}
			}
			
			y = y + cellHeight;	
		
			// print row items
			int nRow = m_nStartRow;
	
			bool bLoopDone = false;
			while (bLoopDone == false && nRow < nItemsCount)
			{		
				ListViewItem lvItem = GetItem(nRow);
				
				// The screen row height in pixels is converted to hundredths of an inch, plus 5.
				// 17 pixels at 96 dpi gives about 22.7.
				cellHeight = lvItem.Bounds.Height / m_fDpi * 100 + 5;
				if (EnableWordWrap)
					cellHeight = CalculateRowHeight(lvItem, oGraphics, pad, m_oTableBodyFormat.Font, fScale);
				
				// A row that would cross the bottom ends the page. nRow is not advanced, so that
				// row starts the next page.
				if (y + cellHeight > rcTable.Bottom)
					bLoopDone = true;				
				else
				{			
					x = rcTable.Left;
					for (int i = m_nStartCol; i < m_oListViewCtrl.Columns.Count; ++i)
					{
						ColumnHeader col = m_oListViewCtrl.Columns[i];
					
						cellWidth = m_arColsWidth[i]; 
						if (x + cellWidth <= rcTable.Right)
						{					
							oGraphics.DrawRectangle(Pens.Black, x, y, cellWidth, cellHeight);

							StringFormat fmt = m_oTableBodyFormat.Format;

							// Body cells take their alignment from the column's TextAlign.
							if (col.TextAlign == HorizontalAlignment.Left)
								fmt.Alignment = StringAlignment.Near;
							else
								if (col.TextAlign == HorizontalAlignment.Center)
									fmt.Alignment = StringAlignment.Center;
								else
									fmt.Alignment = StringAlignment.Far;

							fmt.LineAlignment = StringAlignment.Center;
							
							if (!EnableWordWrap)
							{
								fmt.FormatFlags = StringFormatFlags.NoWrap;
								fmt.Trimming = StringTrimming.EllipsisCharacter;
							}

							// Column 0 is the item text. A column without a matching subitem
							// prints empty.
							string s = (i == 0) ? lvItem.Text : (i < lvItem.SubItems.Count ? lvItem.SubItems[i].Text : string.Empty);
							RectangleF rcCell = new RectangleF(x + pad, y, cellWidth - 1 - 2*pad,cellHeight);
								
							oGraphics.DrawString(s, m_oTableBodyFormat.Font, m_oTableBodyFormat.TextBrush, rcCell, fmt);
							x += cellWidth;
						}
						else
						{
							nLastStartCol = i;
							break;
						}				
					}
					y += cellHeight;
					nRow++;
				}
			}

			// reset nRow
			if (nLastStartCol == 0)
				m_nStartRow = nRow;		

			// Rows advance only when all remaining columns fitted. Otherwise the next page repeats
			// the same rows from nLastStartCol.
			m_nStartCol = nLastStartCol;
		
			m_nPageNumber++;

			e.HasMorePages = !bDone && ((m_nStartRow > 0 && m_nStartRow < nItemsCount) || m_nStartCol > 0);
			if (!e.HasMorePages)
			{
				// Paging state returns to its start, so the next print or preview begins on page 1
				// with the first row and column.
				m_nPageNumber = 1;
				m_nStartRow = 0;
				m_nStartCol = 0;
			}
		}
		
		/// <summary>
		/// calculate the required height for the current row data
		/// </summary>		
		private float CalculateRowHeight(ListViewItem oLvItem, Graphics oGraphics, float cx, Font oFont, float fScale)
		{					
			float cy = 0;

			// The height is the tallest cell across all columns, including columns that print on
			// another page.
			for (int i = 0; i < m_oListViewCtrl.Columns.Count; ++i)
			{
				float colWidth = m_arColsWidth[i];													
				string s =  (i == 0) ? oLvItem.Text : (i < oLvItem.SubItems.Count ? oLvItem.SubItems[i].Text : string.Empty); 			
				cy = Math.Max(cy, CalculateHeight(oGraphics, s, colWidth, cx, oFont));	
			}
			
			return cy;			
		}

		/// <summary>
		/// Measure the required height to draw the provided text within the specified width
		/// </summary>
		private float CalculateHeight( Graphics oGraphics, string strText, float fWidth, float fPadX, Font oFont )
		{			
			// deduct the border width
			fWidth -= 2 * fPadX + 1;

			// The width loses the padding on both sides and the border, matching the body cell
			// box. With a width of 100 and a padding of 4, the text is measured in 91.
			StringFormat fmt = new StringFormat();
			fmt.Trimming = StringTrimming.EllipsisCharacter;
			float fCellHeight = oGraphics.MeasureString( strText, oFont, (int)fWidth, fmt).Height;

			// add some padding, because MeasureString() sometimes did not give the correct answer
			fCellHeight += fPadX;
			fCellHeight += fPadX;

			return fCellHeight;
		}

		/// <summary>
		/// Get the ListViewItem count depending on the print option
		/// </summary>
		/// <returns>items count</returns>
		private int GetItemsCount()
		{
			if (!m_bPrintSel)
				return m_oListViewCtrl.Items.Count;
			else
				return m_oListViewCtrl.SelectedItems.Count;
		}

		/// <summary>
		/// Get the ListViewItem pointed to by the provided index
		/// </summary>
		/// <returns>ListViewItem object</returns>
		private ListViewItem GetItem(int index)
		{
			if (!m_bPrintSel)
				return m_oListViewCtrl.Items[index];
			else
				return m_oListViewCtrl.SelectedItems[index];			
		}
		
		private void PreparePrint()
		{
			m_fListWidth = 0;
			m_bColumnScaled = false;
			m_arColsWidth = new float[m_oListViewCtrl.Columns.Count];

			using (Graphics oGraphics = m_oListViewCtrl.CreateGraphics())
			{
				// The screen dpi of the list converts pixel widths and row heights to hundredths
				// of an inch.
				m_fDpi = oGraphics.DpiX;
			}

			for (int i = 0; i < m_oListViewCtrl.Columns.Count; i++)
			{
				ColumnHeader col = m_oListViewCtrl.Columns[i];

				// A 150 pixel column at 96 dpi becomes 150/96*100+1 = 157.25.
				float colwidth = col.Width / m_fDpi * 100 + 1;			
				m_fListWidth += colwidth;
				m_arColsWidth[i] = colwidth;
			}
			m_fListWidth ++;
		}		

		#region IDisposable Members

		public void Dispose()
		{
			// Nulling each field makes repeated Dispose calls do nothing.
			if(m_oHeaderFormat != null)
			{
				m_oHeaderFormat.Dispose();
				m_oHeaderFormat = null;
			}
			if(m_oFooterFormat != null)
			{
				m_oFooterFormat.Dispose();
				m_oFooterFormat = null;
			}
			if(m_oBodyFormat != null)
			{
				m_oBodyFormat.Dispose();
				m_oBodyFormat = null;
			}
			if(m_oTitleFormat != null)
			{
				m_oTitleFormat.Dispose();
				m_oTitleFormat = null;
			}
			if(m_oTableHeaderFormat != null)
			{
				m_oTableHeaderFormat.Dispose();
				m_oTableHeaderFormat = null;
			}
			if(m_oTableBodyFormat != null)
			{
				m_oTableBodyFormat.Dispose();
				m_oTableBodyFormat = null;
			}
		}

		#endregion
	}
}
