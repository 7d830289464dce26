// Stand-in for the report engine's viewer control (CrystalDecisions.Windows.Forms): shows the pages
// of a ReportDocument, one at a time at a zoom, with a group tree beside them; finds text in the rows.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;

namespace CrystalDecisions.Windows.Forms
{
	public enum ToolPanelViewType
	{
		None,
		GroupTree
	}

	public class NavigateEventArgs : EventArgs
	{
		public NavigateEventArgs(int nCurrentPageNumber, int nNewPageNumber)
		{
			CurrentPageNumber = nCurrentPageNumber;
			NewPageNumber = nNewPageNumber;
		}

		public int CurrentPageNumber { get; private set; }
		public int NewPageNumber { get; private set; }
	}

	public delegate void NavigateEventHandler(object source, NavigateEventArgs e);

	public class CrystalReportViewer : UserControl
	{
		private const int cm_nPageWidth = 1, cm_nWholePage = 2;
		private readonly TreeView m_oGroupTree = new TreeView { Dock = DockStyle.Left, Width = 180, Name = "groupTree" };
		private readonly Panel m_oScroller = new Panel { Dock = DockStyle.Fill, AutoScroll = true, BackColor = SystemColors.AppWorkspace, Name = "pageArea" };
		private readonly PageControl m_oPage = new PageControl();
		private ReportDocument m_oReport;
		private int m_nPage;
		private int m_nZoom = 100;
		private int m_nFoundRow = -1;
		private ToolPanelViewType m_eToolPanelView = ToolPanelViewType.GroupTree;

		public event NavigateEventHandler Navigate;

		public CrystalReportViewer()
		{
			m_oPage.Viewer = this;
			m_oScroller.Controls.Add(m_oPage);
			m_oScroller.Resize += (s, e) => LayOutPage();
			m_oGroupTree.AfterSelect += (s, e) =>
			{
				if (e.Action != TreeViewAction.Unknown && e.Node.Tag is int)
				{
					ShowNthPage((int)e.Node.Tag);
				}
			};
			Controls.Add(m_oScroller);
			Controls.Add(m_oGroupTree);
			m_oGroupTree.Visible = false;
		}

		public bool DisplayToolbar { get; set; }
		public bool ShowCloseButton { get; set; }
		public string ProductLocale { get; private set; }

		public void SetProductLocale(string strLocale)
		{
			ProductLocale = strLocale;
		}

		/// <summary>The report document shown; setting one shows its first page.</summary>
		public object ReportSource
		{
			get { return m_oReport; }
			set
			{
				m_oReport = value as ReportDocument;
				m_nPage = m_oReport == null ? 0 : 1;
				m_nFoundRow = -1;
				FillGroupTree();
				LayOutPage();
			}
		}

		public ToolPanelViewType ToolPanelView
		{
			get { return m_eToolPanelView; }
			set
			{
				m_eToolPanelView = value;
				m_oGroupTree.Visible = value == ToolPanelViewType.GroupTree && m_oGroupTree.Nodes.Count > 0;
			}
		}

		/// <summary>The groups of the report's group column, each with the page of its first row.</summary>
		private void FillGroupTree()
		{
			m_oGroupTree.Nodes.Clear();
			if (m_oReport != null && m_oReport.GroupField.Length > 0)
			{
				int nColumn = Array.FindIndex(m_oReport.Columns, c => c.Equals(m_oReport.GroupField, StringComparison.OrdinalIgnoreCase));
				for (int i = 0; nColumn >= 0 && i < m_oReport.Rows.Count; i++)
				{
					string strGroup = m_oReport.Rows[i][nColumn];
					if (!m_oGroupTree.Nodes.Cast<TreeNode>().Any(n => n.Text == strGroup))
					{
						m_oGroupTree.Nodes.Add(new TreeNode(strGroup) { Tag = i / m_oReport.RowsPerPage + 1 });
					}
				}
			}
			ToolPanelView = m_eToolPanelView;
		}

		/// <summary>The page shown; 0 without a report.</summary>
		public int GetCurrentPageNumber()
		{
			return m_nPage;
		}

		public void ShowFirstPage()
		{
			ShowNthPage(1);
		}

		public void ShowPreviousPage()
		{
			ShowNthPage(m_nPage - 1);
		}

		public void ShowNextPage()
		{
			ShowNthPage(m_nPage + 1);
		}

		public void ShowLastPage()
		{
			ShowNthPage(m_oReport == null ? 0 : m_oReport.PageCount);
		}

		/// <summary>Shows a page of the report (one beyond its ends shows the end) and tells Navigate.</summary>
		public void ShowNthPage(int nPage)
		{
			if (m_oReport == null)
			{
				return;
			}
			int nNew = Math.Max(1, Math.Min(m_oReport.PageCount, nPage));
			int nOld = m_nPage;
			m_nPage = nNew;
			m_oPage.Invalidate();
			if (Navigate != null)
			{
				Navigate(this, new NavigateEventArgs(nOld, nNew));
			}
		}

		/// <summary>The zoom: a percentage, 1 for the page width or 2 for the whole page.</summary>
		public void Zoom(int nZoom)
		{
			m_nZoom = nZoom;
			LayOutPage();
		}

		/// <summary>The page's scale in the viewer, from the zoom.</summary>
		internal float PageScale
		{
			get
			{
				Size oPage = PageSize;
				float fWidth = (m_oScroller.ClientSize.Width - 20f) / oPage.Width;
				if (m_nZoom == cm_nPageWidth)
				{
					return Math.Max(0.1f, fWidth);
				}
				if (m_nZoom == cm_nWholePage)
				{
					return Math.Max(0.1f, Math.Min(fWidth, (m_oScroller.ClientSize.Height - 20f) / oPage.Height));
				}
				return m_nZoom / 100f;
			}
		}

		internal Size PageSize
		{
			get { return m_oReport != null && m_oReport.Orientation == CrystalDecisions.Shared.PaperOrientation.Landscape ? new Size(1100, 850) : new Size(850, 1100); }
		}

		private void LayOutPage()
		{
			m_oPage.Visible = m_oReport != null;
			m_oPage.Size = new Size((int)(PageSize.Width * PageScale), (int)(PageSize.Height * PageScale));
			m_oPage.Location = new Point(10, 10);
			m_oPage.Invalidate();
		}

		/// <summary>
		/// Finds the next row, after the one found last (from the current page at first), that holds
		/// the text (any case), shows its page and marks it; false when no further row holds it.
		/// </summary>
		public bool SearchForText(string strText)
		{
			if (m_oReport == null || string.IsNullOrEmpty(strText))
			{
				return false;
			}
			int nStart = m_nFoundRow >= 0 ? m_nFoundRow + 1 : (m_nPage - 1) * m_oReport.RowsPerPage;
			for (int i = nStart; i < m_oReport.Rows.Count; i++)
			{
				if (m_oReport.Rows[i].Any(s => s.IndexOf(strText, StringComparison.CurrentCultureIgnoreCase) >= 0))
				{
					m_nFoundRow = i;
					ShowNthPage(i / m_oReport.RowsPerPage + 1);
					return true;
				}
			}
			m_nFoundRow = -1;
			return false;
		}

		internal ReportDocument Report
		{
			get { return m_oReport; }
		}

		internal int Page
		{
			get { return m_nPage; }
		}

		internal int FoundRow
		{
			get { return m_nFoundRow; }
		}

		private class PageControl : Control
		{
			internal CrystalReportViewer Viewer;

			public PageControl()
			{
				BackColor = Color.White;
				DoubleBuffered = true;
			}

			protected override void OnPaint(PaintEventArgs e)
			{
				if (Viewer.Report == null)
				{
					return;
				}
				e.Graphics.ScaleTransform(Viewer.PageScale, Viewer.PageScale);
				PageRenderer.Draw(e.Graphics, Viewer.Report, Viewer.Page, new Rectangle(new Point(50, 50), Viewer.PageSize - new Size(100, 100)), Viewer.FoundRow);
			}
		}
	}
}
