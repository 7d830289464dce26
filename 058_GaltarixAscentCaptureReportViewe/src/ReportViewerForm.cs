using System;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Resources;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using CrystalDecisions.Windows.Forms;
using Galtarix.AscentCapture;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Galtarix.AscentCapture.ReportViewer;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.RENLETEC.Forms;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Viewer for listing Ascent Capture reports.
	/// </summary>
	public class ReportViewerForm : HelpForm
	{
		private bool m_bHasAdminRights;
		private bool m_bCrystalInstalled = false;
		// We don't reference it a lot, so cast as required...
		private object m_oViewer = null;
		// The report we're currently showing
		private ACReport m_oACReport = null;
		// Number of pages in the current report
		private int m_nLastPageNumber = 0;
		// Used for finding text within the report pages
		private string m_strLastFind = string.Empty;
		// For background threads
		private Exception m_oBackgroundException = null;
		private System.Windows.Forms.MainMenu menuMain;
		private System.Windows.Forms.MenuItem menuReports;
		private System.Windows.Forms.ImageList imgToolbar;
		private System.Windows.Forms.ToolBarButton toolBarButtonRefresh;
		private System.Windows.Forms.ToolBarButton toolBarButtonFirst;
		private System.Windows.Forms.ToolBarButton toolBarButtonPrev;
		private System.Windows.Forms.ToolBarButton toolBarButtonNext;
		private System.Windows.Forms.ToolBarButton toolBarButtonLast;
		private System.Windows.Forms.ToolBarButton toolBarButtonFind;
		private System.Windows.Forms.ToolBarButton toolBarButtonHelp;
		private System.Windows.Forms.ToolBarButton toolBarSeparator1;
		private System.Windows.Forms.ToolBarButton toolBarSeparator2;
		private System.Windows.Forms.ToolBarButton toolBarSeparator3;
		private System.Windows.Forms.ToolBar toolBarMain;
		private System.Windows.Forms.ToolBarButton toolBarButtonPrint;
		private System.Windows.Forms.ToolBarButton toolBarButtonExport;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label labelElapsedTime;
		private System.Windows.Forms.ToolBarButton toolBarButtonZoomIn;
		private System.Windows.Forms.ToolBarButton toolBarButtonZoomOut;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ComboBox cboZoom;
		private readonly int[] m_nZoomMenuValues = new int[] { (int)CrystalZoomValues.Maximum, 300, 200, 150, (int)CrystalZoomValues.InvalidDefault, 75, 50, (int)CrystalZoomValues.Minimum };
		// Command IDs for the report menu items (for dynamic assignment)
		private StringDictionary m_oReportMenuItems = new StringDictionary();
		// The select report form. Exists here to maintain state.
		private SelectReportForm m_frmSelect = new SelectReportForm();
		private System.Windows.Forms.MenuItem menuSelectReport;
		private System.Windows.Forms.Timer tmrApplicationStart;
		private DateRangeItem m_oRange = new DateRangeItem( DateRangeItem.Default );
		private System.Windows.Forms.MenuItem menuFile;
		private System.Windows.Forms.MenuItem menuFileExport;
		private System.Windows.Forms.MenuItem menuFilePrint;
		private System.Windows.Forms.MenuItem menuFileSeparator;
		private System.Windows.Forms.MenuItem menuFileExit;
		private System.Windows.Forms.MenuItem menuView;
		private System.Windows.Forms.MenuItem menuViewShowGroup;
		private System.Windows.Forms.MenuItem menuViewSeparator1;
		private System.Windows.Forms.MenuItem menuViewZoomIn;
		private System.Windows.Forms.MenuItem menuViewZoomOut;
		private System.Windows.Forms.MenuItem menuViewZoom;
		private System.Windows.Forms.MenuItem menuViewZoomWidth;
		private System.Windows.Forms.MenuItem menuViewZoomWholePage;
		private System.Windows.Forms.MenuItem menuViewZoomSeparator;
		private System.Windows.Forms.MenuItem menuViewZoomSeparator2;
		private System.Windows.Forms.MenuItem menuViewZoomCustom;
		private System.Windows.Forms.MenuItem menuViewSeparator2;
		private System.Windows.Forms.MenuItem menuViewFirst;
		private System.Windows.Forms.MenuItem menuViewPrevious;
		private System.Windows.Forms.MenuItem menuViewNext;
		private System.Windows.Forms.MenuItem menuViewLast;
		private System.Windows.Forms.MenuItem menuViewGoToPage;
		private System.Windows.Forms.MenuItem menuViewSeparator3;
		private System.Windows.Forms.MenuItem menuViewFindText;
		private System.Windows.Forms.MenuItem menuViewRefresh;
		private System.Windows.Forms.MenuItem menuTools;
		private System.Windows.Forms.MenuItem menuToolsDeleteStats;
		private System.Windows.Forms.MenuItem menuHelp;
		private System.Windows.Forms.MenuItem menuHelpTopics;
		private System.Windows.Forms.MenuItem menuHelpSeparator;
		// Used to check for pending report generation
		private System.Windows.Forms.Timer tmrReportPending;
		private System.Windows.Forms.MenuItem menuHelpAbout;
		// For the print dialog
		private PrintDialog m_oPrintDialog = new PrintDialog();

		public enum CrystalZoomValues { PageWidth = 1, WholePage = 2, InvalidDefault = 100, Minimum = 25, Maximum = 400 };

		/// <summary>
		/// Declares the main window.
		/// </summary>
		public ReportViewerForm()
			: base( (int)ReportViewerRes.HelpIDs.ReportViewerForm )
		{
			InitializeComponent();

			// Apply Branding to menu
			DorvolinFormResourceManager.ReplaceProductTokens(menuMain);

			InitializePrintDialog();
			Text = DorvolinResourceManager.ReplaceProductTokens( ReportViewerRes.ApplicationTitle );
			foreach(int nZoom in m_nZoomMenuValues)
			{
				MenuItem oMenuItem = new MenuItem( GetZoomPercentString( nZoom ), new EventHandler( menuViewZoom_Click ) );
				// Each preset is inserted at the second separator's current index, which shifts
				// that separator down. The presets therefore land between the two separators in
				// array order, and the combo receives them in the same order.
				menuViewZoom.MenuItems.Add( menuViewZoomSeparator2.Index, oMenuItem );
				cboZoom.Items.Add( oMenuItem.Text );
			}
		}

		/// <summary>
		/// Saves the current data for the next time.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				ReportViewerInfo oInfo = new ReportViewerInfo();

				// Save the main window's data.
				oInfo.MainWindowState = this.WindowState;
				// Size and location are saved only in the Normal state, because maximized or
				// minimized bounds would restore wrongly.
				if( FormWindowState.Normal == this.WindowState )
				{	// Don't save these if they're invalid.
					oInfo.MainWindowSize = this.Size;
					oInfo.MainWindowLocation = this.Location;
				}
				
				if( components != null )
				{
					components.Dispose();
				}

				if( null != m_frmSelect )
				{
					m_frmSelect.Dispose();
					m_frmSelect = null;
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportViewerForm));
			this.menuMain = new System.Windows.Forms.MainMenu(this.components);
			this.menuFile = new System.Windows.Forms.MenuItem();
			this.menuFileExport = new System.Windows.Forms.MenuItem();
			this.menuFilePrint = new System.Windows.Forms.MenuItem();
			this.menuFileSeparator = new System.Windows.Forms.MenuItem();
			this.menuFileExit = new System.Windows.Forms.MenuItem();
			this.menuReports = new System.Windows.Forms.MenuItem();
			this.menuSelectReport = new System.Windows.Forms.MenuItem();
			this.menuView = new System.Windows.Forms.MenuItem();
			this.menuViewShowGroup = new System.Windows.Forms.MenuItem();
			this.menuViewSeparator1 = new System.Windows.Forms.MenuItem();
			this.menuViewZoomIn = new System.Windows.Forms.MenuItem();
			this.menuViewZoomOut = new System.Windows.Forms.MenuItem();
			this.menuViewZoom = new System.Windows.Forms.MenuItem();
			this.menuViewZoomWidth = new System.Windows.Forms.MenuItem();
			this.menuViewZoomWholePage = new System.Windows.Forms.MenuItem();
			this.menuViewZoomSeparator = new System.Windows.Forms.MenuItem();
			this.menuViewZoomSeparator2 = new System.Windows.Forms.MenuItem();
			this.menuViewZoomCustom = new System.Windows.Forms.MenuItem();
			this.menuViewSeparator2 = new System.Windows.Forms.MenuItem();
			this.menuViewFirst = new System.Windows.Forms.MenuItem();
			this.menuViewPrevious = new System.Windows.Forms.MenuItem();
			this.menuViewNext = new System.Windows.Forms.MenuItem();
			this.menuViewLast = new System.Windows.Forms.MenuItem();
			this.menuViewGoToPage = new System.Windows.Forms.MenuItem();
			this.menuViewSeparator3 = new System.Windows.Forms.MenuItem();
			this.menuViewFindText = new System.Windows.Forms.MenuItem();
			this.menuViewRefresh = new System.Windows.Forms.MenuItem();
			this.menuTools = new System.Windows.Forms.MenuItem();
			this.menuToolsDeleteStats = new System.Windows.Forms.MenuItem();
			this.menuHelp = new System.Windows.Forms.MenuItem();
			this.menuHelpTopics = new System.Windows.Forms.MenuItem();
			this.menuHelpSeparator = new System.Windows.Forms.MenuItem();
			this.menuHelpAbout = new System.Windows.Forms.MenuItem();
			this.imgToolbar = new System.Windows.Forms.ImageList(this.components);
			this.toolBarMain = new System.Windows.Forms.ToolBar();
			this.toolBarButtonExport = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonPrint = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonRefresh = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonFind = new System.Windows.Forms.ToolBarButton();
			this.toolBarSeparator1 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonFirst = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonPrev = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonNext = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonLast = new System.Windows.Forms.ToolBarButton();
			this.toolBarSeparator2 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonZoomIn = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonZoomOut = new System.Windows.Forms.ToolBarButton();
			this.toolBarSeparator3 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonHelp = new System.Windows.Forms.ToolBarButton();
			this.cboZoom = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.labelElapsedTime = new System.Windows.Forms.Label();
			this.tmrApplicationStart = new System.Windows.Forms.Timer(this.components);
			this.tmrReportPending = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// menuMain
			// 
			this.menuMain.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuFile,
																					 this.menuReports,
																					 this.menuView,
																					 this.menuTools,
																					 this.menuHelp});
			resources.ApplyResources(this.menuMain, "menuMain");
			// 
			// menuFile
			// 
			this.menuFile.Index = 0;
			this.menuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuFileExport,
																					 this.menuFilePrint,
																					 this.menuFileSeparator,
																					 this.menuFileExit});
			resources.ApplyResources(this.menuFile, "menuFile");
			// 
			// menuFileExport
			// 
			this.menuFileExport.Index = 0;
			resources.ApplyResources(this.menuFileExport, "menuFileExport");
			this.menuFileExport.Click += new System.EventHandler(this.menuFileExport_Click);
			// 
			// menuFilePrint
			// 
			this.menuFilePrint.Index = 1;
			resources.ApplyResources(this.menuFilePrint, "menuFilePrint");
			this.menuFilePrint.Click += new System.EventHandler(this.menuFilePrint_Click);
			// 
			// menuFileSeparator
			// 
			this.menuFileSeparator.Index = 2;
			resources.ApplyResources(this.menuFileSeparator, "menuFileSeparator");
			// 
			// menuFileExit
			// 
			this.menuFileExit.Index = 3;
			resources.ApplyResources(this.menuFileExit, "menuFileExit");
			this.menuFileExit.Click += new System.EventHandler(this.menuFileExit_Click);
			// 
			// menuReports
			// 
			this.menuReports.Index = 1;
			this.menuReports.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.menuSelectReport});
			resources.ApplyResources(this.menuReports, "menuReports");
			// 
			// menuSelectReport
			// 
			this.menuSelectReport.Index = 0;
			resources.ApplyResources(this.menuSelectReport, "menuSelectReport");
			this.menuSelectReport.Click += new System.EventHandler(this.menuSelectReport_Click);
			// 
			// menuView
			// 
			this.menuView.Index = 2;
			this.menuView.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuViewShowGroup,
																					 this.menuViewSeparator1,
																					 this.menuViewZoomIn,
																					 this.menuViewZoomOut,
																					 this.menuViewZoom,
																					 this.menuViewSeparator2,
																					 this.menuViewFirst,
																					 this.menuViewPrevious,
																					 this.menuViewNext,
																					 this.menuViewLast,
																					 this.menuViewGoToPage,
																					 this.menuViewSeparator3,
																					 this.menuViewFindText,
																					 this.menuViewRefresh});
			resources.ApplyResources(this.menuView, "menuView");
			// 
			// menuViewShowGroup
			// 
			this.menuViewShowGroup.Index = 0;
			resources.ApplyResources(this.menuViewShowGroup, "menuViewShowGroup");
			this.menuViewShowGroup.Click += new System.EventHandler(this.menuViewShowGroup_Click);
			// 
			// menuViewSeparator1
			// 
			this.menuViewSeparator1.Index = 1;
			resources.ApplyResources(this.menuViewSeparator1, "menuViewSeparator1");
			// 
			// menuViewZoomIn
			// 
			this.menuViewZoomIn.Index = 2;
			resources.ApplyResources(this.menuViewZoomIn, "menuViewZoomIn");
			this.menuViewZoomIn.Click += new System.EventHandler(this.menuViewZoomIn_Click);
			// 
			// menuViewZoomOut
			// 
			this.menuViewZoomOut.Index = 3;
			resources.ApplyResources(this.menuViewZoomOut, "menuViewZoomOut");
			this.menuViewZoomOut.Click += new System.EventHandler(this.menuViewZoomOut_Click);
			// 
			// menuViewZoom
			// 
			this.menuViewZoom.Index = 4;
			this.menuViewZoom.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.menuViewZoomWidth,
																						 this.menuViewZoomWholePage,
																						 this.menuViewZoomSeparator,
																						 this.menuViewZoomSeparator2,
																						 this.menuViewZoomCustom});
			resources.ApplyResources(this.menuViewZoom, "menuViewZoom");
			// 
			// menuViewZoomWidth
			// 
			this.menuViewZoomWidth.Index = 0;
			resources.ApplyResources(this.menuViewZoomWidth, "menuViewZoomWidth");
			this.menuViewZoomWidth.Click += new System.EventHandler(this.menuViewZoomWidth_Click);
			// 
			// menuViewZoomWholePage
			// 
			this.menuViewZoomWholePage.Index = 1;
			resources.ApplyResources(this.menuViewZoomWholePage, "menuViewZoomWholePage");
			this.menuViewZoomWholePage.Click += new System.EventHandler(this.menuViewZoomWholePage_Click);
			// 
			// menuViewZoomSeparator
			// 
			this.menuViewZoomSeparator.Index = 2;
			resources.ApplyResources(this.menuViewZoomSeparator, "menuViewZoomSeparator");
			// 
			// menuViewZoomSeparator2
			// 
			this.menuViewZoomSeparator2.Index = 3;
			resources.ApplyResources(this.menuViewZoomSeparator2, "menuViewZoomSeparator2");
			// 
			// menuViewZoomCustom
			// 
			this.menuViewZoomCustom.Index = 4;
			resources.ApplyResources(this.menuViewZoomCustom, "menuViewZoomCustom");
			this.menuViewZoomCustom.Click += new System.EventHandler(this.menuViewZoomCustom_Click);
			// 
			// menuViewSeparator2
			// 
			this.menuViewSeparator2.Index = 5;
			resources.ApplyResources(this.menuViewSeparator2, "menuViewSeparator2");
			// 
			// menuViewFirst
			// 
			this.menuViewFirst.Index = 6;
			resources.ApplyResources(this.menuViewFirst, "menuViewFirst");
			this.menuViewFirst.Click += new System.EventHandler(this.menuViewFirst_Click);
			// 
			// menuViewPrevious
			// 
			this.menuViewPrevious.Index = 7;
			resources.ApplyResources(this.menuViewPrevious, "menuViewPrevious");
			this.menuViewPrevious.Click += new System.EventHandler(this.menuViewPrevious_Click);
			// 
			// menuViewNext
			// 
			this.menuViewNext.Index = 8;
			resources.ApplyResources(this.menuViewNext, "menuViewNext");
			this.menuViewNext.Click += new System.EventHandler(this.menuViewNext_Click);
			// 
			// menuViewLast
			// 
			this.menuViewLast.Index = 9;
			resources.ApplyResources(this.menuViewLast, "menuViewLast");
			this.menuViewLast.Click += new System.EventHandler(this.menuViewLast_Click);
			// 
			// menuViewGoToPage
			// 
			this.menuViewGoToPage.Index = 10;
			resources.ApplyResources(this.menuViewGoToPage, "menuViewGoToPage");
			this.menuViewGoToPage.Click += new System.EventHandler(this.menuViewGoToPage_Click);
			// 
			// menuViewSeparator3
			// 
			this.menuViewSeparator3.Index = 11;
			resources.ApplyResources(this.menuViewSeparator3, "menuViewSeparator3");
			// 
			// menuViewFindText
			// 
			this.menuViewFindText.Index = 12;
			resources.ApplyResources(this.menuViewFindText, "menuViewFindText");
			this.menuViewFindText.Click += new System.EventHandler(this.menuViewFindText_Click);
			// 
			// menuViewRefresh
			// 
			this.menuViewRefresh.Index = 13;
			resources.ApplyResources(this.menuViewRefresh, "menuViewRefresh");
			this.menuViewRefresh.Click += new System.EventHandler(this.menuViewRefresh_Click);
			// 
			// menuTools
			// 
			this.menuTools.Index = 3;
			this.menuTools.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuToolsDeleteStats});
			resources.ApplyResources(this.menuTools, "menuTools");
			// 
			// menuToolsDeleteStats
			// 
			this.menuToolsDeleteStats.Index = 0;
			resources.ApplyResources(this.menuToolsDeleteStats, "menuToolsDeleteStats");
			this.menuToolsDeleteStats.Click += new System.EventHandler(this.menuToolsDeleteStats_Click);
			// 
			// menuHelp
			// 
			this.menuHelp.Index = 4;
			this.menuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuHelpTopics,
																					 this.menuHelpSeparator,
																					 this.menuHelpAbout});
			resources.ApplyResources(this.menuHelp, "menuHelp");
			// 
			// menuHelpTopics
			// 
			this.menuHelpTopics.Index = 0;
			resources.ApplyResources(this.menuHelpTopics, "menuHelpTopics");
			this.menuHelpTopics.Click += new System.EventHandler(this.menuHelpTopics_Click);
			// 
			// menuHelpSeparator
			// 
			this.menuHelpSeparator.Index = 1;
			resources.ApplyResources(this.menuHelpSeparator, "menuHelpSeparator");
			// 
			// menuHelpAbout
			// 
			this.menuHelpAbout.Index = 2;
			resources.ApplyResources(this.menuHelpAbout, "menuHelpAbout");
			this.menuHelpAbout.Click += new System.EventHandler(this.menuHelpAbout_Click);
			// 
			// imgToolbar
			// 
			this.imgToolbar.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgToolbar.ImageStream")));
			this.imgToolbar.TransparentColor = System.Drawing.Color.Transparent;
			this.imgToolbar.Images.SetKeyName(0, "");
			this.imgToolbar.Images.SetKeyName(1, "");
			this.imgToolbar.Images.SetKeyName(2, "");
			this.imgToolbar.Images.SetKeyName(3, "");
			this.imgToolbar.Images.SetKeyName(4, "");
			this.imgToolbar.Images.SetKeyName(5, "");
			this.imgToolbar.Images.SetKeyName(6, "");
			this.imgToolbar.Images.SetKeyName(7, "");
			this.imgToolbar.Images.SetKeyName(8, "");
			this.imgToolbar.Images.SetKeyName(9, "");
			this.imgToolbar.Images.SetKeyName(10, "");
			this.imgToolbar.Images.SetKeyName(11, "");
			this.imgToolbar.Images.SetKeyName(12, "");
			this.imgToolbar.Images.SetKeyName(13, "");
			this.imgToolbar.Images.SetKeyName(14, "");
			this.imgToolbar.Images.SetKeyName(15, "");
			this.imgToolbar.Images.SetKeyName(16, "");
			this.imgToolbar.Images.SetKeyName(17, "");
			this.imgToolbar.Images.SetKeyName(18, "");
			this.imgToolbar.Images.SetKeyName(19, "");
			this.imgToolbar.Images.SetKeyName(20, "");
			this.imgToolbar.Images.SetKeyName(21, "");
			// 
			// toolBarMain
			// 
			resources.ApplyResources(this.toolBarMain, "toolBarMain");
			this.toolBarMain.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																							this.toolBarButtonExport,
																							this.toolBarButtonPrint,
																							this.toolBarButtonRefresh,
																							this.toolBarButtonFind,
																							this.toolBarSeparator1,
																							this.toolBarButtonFirst,
																							this.toolBarButtonPrev,
																							this.toolBarButtonNext,
																							this.toolBarButtonLast,
																							this.toolBarSeparator2,
																							this.toolBarButtonZoomIn,
																							this.toolBarButtonZoomOut,
																							this.toolBarSeparator3,
																							this.toolBarButtonHelp});
			this.toolBarMain.ImageList = this.imgToolbar;
			this.toolBarMain.Name = "toolBarMain";
			this.toolBarMain.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBarMain_ButtonClick);
			// 
			// toolBarButtonExport
			// 
			resources.ApplyResources(this.toolBarButtonExport, "toolBarButtonExport");
			this.toolBarButtonExport.Name = "toolBarButtonExport";
			// 
			// toolBarButtonPrint
			// 
			resources.ApplyResources(this.toolBarButtonPrint, "toolBarButtonPrint");
			this.toolBarButtonPrint.Name = "toolBarButtonPrint";
			// 
			// toolBarButtonRefresh
			// 
			resources.ApplyResources(this.toolBarButtonRefresh, "toolBarButtonRefresh");
			this.toolBarButtonRefresh.Name = "toolBarButtonRefresh";
			// 
			// toolBarButtonFind
			// 
			resources.ApplyResources(this.toolBarButtonFind, "toolBarButtonFind");
			this.toolBarButtonFind.Name = "toolBarButtonFind";
			// 
			// toolBarSeparator1
			// 
			this.toolBarSeparator1.Name = "toolBarSeparator1";
			this.toolBarSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButtonFirst
			// 
			resources.ApplyResources(this.toolBarButtonFirst, "toolBarButtonFirst");
			this.toolBarButtonFirst.Name = "toolBarButtonFirst";
			// 
			// toolBarButtonPrev
			// 
			resources.ApplyResources(this.toolBarButtonPrev, "toolBarButtonPrev");
			this.toolBarButtonPrev.Name = "toolBarButtonPrev";
			// 
			// toolBarButtonNext
			// 
			resources.ApplyResources(this.toolBarButtonNext, "toolBarButtonNext");
			this.toolBarButtonNext.Name = "toolBarButtonNext";
			// 
			// toolBarButtonLast
			// 
			resources.ApplyResources(this.toolBarButtonLast, "toolBarButtonLast");
			this.toolBarButtonLast.Name = "toolBarButtonLast";
			// 
			// toolBarSeparator2
			// 
			this.toolBarSeparator2.Name = "toolBarSeparator2";
			this.toolBarSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButtonZoomIn
			// 
			resources.ApplyResources(this.toolBarButtonZoomIn, "toolBarButtonZoomIn");
			this.toolBarButtonZoomIn.Name = "toolBarButtonZoomIn";
			// 
			// toolBarButtonZoomOut
			// 
			resources.ApplyResources(this.toolBarButtonZoomOut, "toolBarButtonZoomOut");
			this.toolBarButtonZoomOut.Name = "toolBarButtonZoomOut";
			// 
			// toolBarSeparator3
			// 
			this.toolBarSeparator3.Name = "toolBarSeparator3";
			this.toolBarSeparator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButtonHelp
			// 
			resources.ApplyResources(this.toolBarButtonHelp, "toolBarButtonHelp");
			this.toolBarButtonHelp.Name = "toolBarButtonHelp";
			// 
			// cboZoom
			// 
			resources.ApplyResources(this.cboZoom, "cboZoom");
			this.cboZoom.Items.AddRange(new object[] {
														 resources.GetString("cboZoom.Items"),
														 resources.GetString("cboZoom.Items1")});
			this.cboZoom.Name = "cboZoom";
			this.cboZoom.SelectionChangeCommitted += new System.EventHandler(this.cboZoom_SelectionChangeCommitted);
			this.cboZoom.SelectedValueChanged += new System.EventHandler(this.cboZoom_SelectionChangeCommitted);
			this.cboZoom.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.cboZoom_KeyPress);
			this.cboZoom.Leave += new System.EventHandler(this.cboZoom_SelectionChangeCommitted);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// labelElapsedTime
			// 
			resources.ApplyResources(this.labelElapsedTime, "labelElapsedTime");
			this.labelElapsedTime.Name = "labelElapsedTime";
			// 
			// tmrApplicationStart
			// 
			this.tmrApplicationStart.Tick += new System.EventHandler(this.tmrApplicationStart_Tick);
			// 
			// tmrReportPending
			// 
			this.tmrReportPending.Tick += new System.EventHandler(this.tmrReportPending_Tick);
			// 
			// ReportViewerForm
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.labelElapsedTime);
			this.Controls.Add(this.cboZoom);
			this.Controls.Add(this.toolBarMain);
			this.Controls.Add(this.label1);
			this.Menu = this.menuMain;
			this.Name = "ReportViewerForm";
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
			this.Load += new System.EventHandler(this.ReportViewerForm_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion


		/// <summary>
		/// Set the value to indicate that the current logged in user has admin rights
		/// </summary>
		public bool HasAdminRights
		{
			get
			{
				return m_bHasAdminRights;
			}
			set
			{
				m_bHasAdminRights = value;
			}
		}

		#region AddReport...
		/// <summary>
		/// Adds a report to the Report menu, and the list.
		/// </summary>
		public void AddReport( string strFilePath, string strMenuTitle, string strTitle, string strDescription, string strDateRangeTitle )
		{
			// The first report added marks Crystal as available and adds the separator that
			// divides report items from Select Report. Load later clears the flag if the viewer
			// assembly cannot be loaded.
			if( !m_bCrystalInstalled )
			{	// First one, add a separator?
				m_bCrystalInstalled = true;
				MenuItem oMenuSeparatorItem = new MenuItem("-");
				menuReports.MenuItems.Add( 0, oMenuSeparatorItem );
			}

			// A non-empty date range title means the report will prompt for dates, so the menu
			// text gets an ellipsis.
			if( 0 < strDateRangeTitle.Length )
			{	// We'll be asking for a date, say so.
				strMenuTitle += "...";
			}

			// And the menu item.
			MenuItem oMenuItem = new MenuItem( strMenuTitle, new EventHandler( menuReportItem_Click ) );
			// Inserts above the last two items, which keeps new reports before the separator added
			// first and the Select Report item. The key is the item's index at insertion time, so
			// it only stays valid while later insertions never shift earlier report items.
			menuReports.MenuItems.Add( menuReports.MenuItems.Count-2, oMenuItem );
			m_oReportMenuItems.Add (oMenuItem.Index.ToString(), strFilePath);

			// And to the select dialog
			m_frmSelect.AddReport( strFilePath, strTitle, strDescription );
		}
		#endregion

		#region Events...
		#region Form events...
		/// <summary>
		/// Loads the form
		/// </summary>
		private void ReportViewerForm_Load(object sender, System.EventArgs e)
		{	// Load our data.
			try
			{
				ReportViewerInfo oInfo = new ReportViewerInfo();
				Size = oInfo.MainWindowSize;
				Location = oInfo.MainWindowLocation;
				WindowState = oInfo.MainWindowState;
				// Minimum size must be big enough to see the zoom "combo".
				this.MinimumSize = new Size( cboZoom.Right, cboZoom.Right );
				// Set other options
				labelElapsedTime.Visible = oInfo.ShowTiming;
				menuViewShowGroup.Checked = oInfo.ShowGroup;

				EnableDisableControls();
				if( m_bCrystalInstalled )
				{
					try
					{
						InitializeViewer();
					}
					catch( IOException ioe )
					{
						m_bCrystalInstalled = false;
						// Only a missing viewer assembly falls through to the install prompt. Any
						// other IO failure goes to the outer error handler.
						if( -1 == ioe.Message.IndexOf("CrystalDecisions.Windows.Forms") )
						{	// Rethrow anything but a missing CrystalDecisions.Windows.Forms
							throw;
						}
					}
				}
				if( !m_bCrystalInstalled )
				{
					PromptToInstall();
				}
				EnableDisableControls();

				m_frmSelect.ShowSelectFormAtAppStart = oInfo.ShowSelectFormAtAppStart;
				// Shows the Select dialog from a timer tick, so it appears after the main window
				// has finished loading.
				if( m_bCrystalInstalled && oInfo.ShowSelectFormAtAppStart )
				{
					tmrApplicationStart.Enabled = true;
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Shows the Select Report dialog after app starts.
		/// </summary>
		private void tmrApplicationStart_Tick(object sender, System.EventArgs e)
		{
			try
			{
				// Disabled before the dialog is shown, so the modal loop cannot let the timer fire
				// again.
				tmrApplicationStart.Enabled = false;
				ShowSelectReportDialog();
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}
		#endregion

		#region Toolbar events...
		/// <summary>
		/// Handles toolbar button clicks by using the menu handlers.
		/// </summary>
		private void toolBarMain_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			if( e.Button == toolBarButtonExport )
			{
				if( menuFileExport.Enabled )
				{
					menuFileExport_Click(sender, e);
				}
			}
			else if( e.Button == toolBarButtonPrint )
			{
				if( menuFilePrint.Enabled )
				{
					menuFilePrint_Click(sender, e);
				}
			}
			else if( e.Button == toolBarButtonRefresh )
			{
				if( menuViewRefresh.Enabled )
				{
					menuViewRefresh_Click(sender, e);
				}
			}
			else if( e.Button == toolBarButtonFind )
			{
				if( menuViewFindText.Enabled )
				{
					menuViewFindText_Click(sender, e);
				}
			}
			else if( e.Button == toolBarButtonFirst )
			{
				if( menuViewFirst.Enabled )
				{
					menuViewFirst_Click(sender, e);
				}
			}
			else if( e.Button == toolBarButtonPrev )
			{
				if( menuViewPrevious.Enabled )
				{
					menuViewPrevious_Click(sender, e);
				}
			}
			else if( e.Button == toolBarButtonNext )
			{
				if( menuViewNext.Enabled )
				{
					menuViewNext_Click(sender, e);
				}
			}
			else if( e.Button == toolBarButtonLast )
			{
				if( menuViewLast.Enabled )
				{
					menuViewLast_Click(sender, e);
				}
			}
			else if( e.Button == toolBarButtonZoomIn )
			{
				if( menuViewZoomIn.Enabled )
				{
					menuViewZoomIn_Click(sender, e);
				}
			}
			else if( e.Button == toolBarButtonZoomOut )
			{
				if( menuViewZoomOut.Enabled )
				{
					menuViewZoomOut_Click(sender, e);
				}
			}
			else if( e.Button == toolBarButtonHelp )
			{
				menuHelpTopics_Click( sender, e );
			}
		}
		#endregion

		#region Zooming...
		/// <summary>
		/// Handles the combo box when BOTH have been updated.
		/// </summary>
		private void cboZoom_SelectionChangeCommitted(object sender, System.EventArgs e)
		{
			try
			{
				SetZoomFromCombo();
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Handles the combo box from the keyboard, after "Enter" is pressed.
		/// </summary>
		private void cboZoom_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if( '\r' == e.KeyChar )
			{
				SetZoomFromCombo();
				e.Handled = true;
			}
		}

		/// <summary>
		/// Makes sure the menu handler happenes, even if this event comes to us, not the menu event.
		/// </summary>
		private void m_oViewer_Navigate(object sender, CrystalDecisions.Windows.Forms.NavigateEventArgs e)
		{
			try
			{
				EnableDisableControls( e.NewPageNumber );
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}
		#endregion
		#region Menu events...
		#region File...
		/// <summary>
		/// Prints the current report.
		/// </summary>
		private void menuFilePrint_Click(object sender, System.EventArgs e)
		{
			try
			{
				PrintDocument oDoc = m_oPrintDialog.Document;
				PageSettings oPageSettings = oDoc.DefaultPageSettings;
				oPageSettings.Landscape = m_oACReport.Landscape;
				oDoc.DocumentName = m_oACReport.ReportTitle;
				System.Drawing.Printing.PrinterSettings oSettings = 
					oDoc.PrinterSettings;
				oSettings.MinimumPage = 1;
				// The page range runs from 1 to the known page count. With a count of 0 the range
				// is empty, but this command is disabled until the count is known.
				oSettings.MaximumPage = m_nLastPageNumber;
				m_oPrintDialog.PrinterSettings.MinimumPage = 1;
				m_oPrintDialog.PrinterSettings.MaximumPage = m_nLastPageNumber;
				m_oPrintDialog.PrinterSettings.FromPage = 1;
				m_oPrintDialog.PrinterSettings.ToPage = m_nLastPageNumber;
				
				if ((m_oPrintDialog.ShowDialog(this)) == DialogResult.OK)
				{
					m_oACReport.Print(m_oPrintDialog.PrinterSettings);
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}
		#endregion

		#region File...
		/// <summary>
		/// Opens the Export dialog, and if successful, exports the report.
		/// </summary>
		private void menuFileExport_Click(object sender, System.EventArgs e)
		{
			try
			{
				using( ExportDialog oDialog = new ExportDialog() )
				{	// Cancel lets us get out.
					if( DialogResult.OK == oDialog.ShowForm( this ) )
					{	// Do the export.
						m_oACReport.ExportToDisk( oDialog.Type, oDialog.FileName );
						ReportViewerRes.ShowExportComplete();
					}
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Exits the viewer.
		/// </summary>
		private void menuFileExit_Click(object sender, System.EventArgs e)
		{
			Close();
		}
		#endregion

		#region Reports...
		/// <summary>
		/// Shows the selected report.
		/// </summary>
		private void menuReportItem_Click(object sender, System.EventArgs e)
		{
			try
			{
				if( m_bCrystalInstalled )
				{
					MenuItem oMenuItem = sender as MenuItem;
					// The lookup key is the clicked item's current index, which has to match the
					// index recorded in AddReport.
					string strFilePath = m_oReportMenuItems[ oMenuItem.Index.ToString() ];

					PromptAndShowReport( strFilePath );
				}
				else
				{
					PromptToInstall();
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Opens the Select Report dialog.
		/// </summary>
		private void menuSelectReport_Click(object sender, System.EventArgs e)
		{
			try
			{
				if( m_bCrystalInstalled )
				{
					ShowSelectReportDialog();
				}
				else
				{
					PromptToInstall();
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}
		#endregion
		#region View...
		/// <summary>
		/// Opens the Find dialog.
		/// </summary>
		private void menuViewFindText_Click(object sender, System.EventArgs e)
		{
			try
			{
				using( FindForm oDialog = new FindForm() )
				{
					oDialog.FindWhat = m_strLastFind;
                    oDialog.FindEvent += new FindForm.FindEventHandler(frmFind_FindText);
					oDialog.ShowDialog( this );
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Actually does the find.
		/// </summary>
		private void frmFind_FindText(object sender, FindForm.FindEventArgs e)
		{
			try
			{
				m_strLastFind = e.FindText;
				e.Found = CrystalViewer.SearchForText( m_strLastFind );
				if( !e.Found )
				{
					ReportViewerRes.ShowSearchTextNotFoundWarning();
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Refreshes the report data.
		/// </summary>
		private void menuViewRefresh_Click(object sender, System.EventArgs e)
		{
			try
			{
				// The page count is reset first, so controls stay disabled until WaitForAllPages
				// recounts. The report's data is refreshed before the user is asked for dates
				// again.
				m_nLastPageNumber = 0;
				m_oACReport.Refresh();
				if( PromptDateRange( m_oACReport ) )
				{
					ShowReport();
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Turns the group tree on or off.
		/// </summary>
		private void menuViewShowGroup_Click(object sender, System.EventArgs e)
		{
			try
			{
				DisplayGroupTree = !DisplayGroupTree;
				menuViewShowGroup.Checked = DisplayGroupTree;

				ReportViewerInfo oInfo = new ReportViewerInfo();
				oInfo.ShowGroup = DisplayGroupTree;
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}
		private bool DisplayGroupTree
		{
			get
			{
				return ( CrystalDecisions.Windows.Forms.ToolPanelViewType.GroupTree == CrystalViewer.ToolPanelView );
			}
			set
			{
				if( value )
				{
					CrystalViewer.ToolPanelView = CrystalDecisions.Windows.Forms.ToolPanelViewType.GroupTree;
				}
				else
				{
					CrystalViewer.ToolPanelView = CrystalDecisions.Windows.Forms.ToolPanelViewType.None;
				}
			}
		}

		/// <summary>
		/// Adjusts the zoom
		/// </summary>
		private void menuViewZoom_Click(object sender, System.EventArgs e)
		{
			try
			{
				MenuItem oMenuItem = sender as MenuItem;
				int nZoom = ParseZoomPercent( oMenuItem.Text );
				SetZoom( nZoom );
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Shows the first page.
		/// </summary>
		private void menuViewFirst_Click(object sender, System.EventArgs e)
		{
			try
			{
				CrystalViewer.ShowFirstPage();
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Shows the preceeding page.
		/// </summary>
		private void menuViewPrevious_Click(object sender, System.EventArgs e)
		{
			try
			{
				CrystalViewer.ShowPreviousPage();
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Shows the following page.
		/// </summary>
		private void menuViewNext_Click(object sender, System.EventArgs e)
		{
			CrystalViewer.ShowNextPage();
		}

		/// <summary>
		/// Shows the last page.
		/// </summary>
		private void menuViewLast_Click(object sender, System.EventArgs e)
		{
			CrystalViewer.ShowLastPage();
		}

		/// <summary>
		/// Shows the "nth" page - based upon the reponse to a dialog.
		/// </summary>
		private void menuViewGoToPage_Click(object sender, System.EventArgs e)
		{
			using( SetValueForm oDialog = new SetValueForm( ReportViewerRes.GoToFormTitle, 
				ReportViewerRes.GoToFormLabel, ReportViewerRes.HelpIDs.GoToForm ) )
			{
                oDialog.Value = CrystalViewer.GetCurrentPageNumber(); 
				// Page 0 is not a valid page.
				oDialog.MinimumValue = 1;
				oDialog.MaximumValue = m_nLastPageNumber;
				if( DialogResult.OK == oDialog.ShowDialog( this ) )
				{	// Show the "nth" page.
					CrystalViewer.ShowNthPage( oDialog.Value );
				}
			}
		}

		/// <summary>
		/// Zooms in the report
		/// </summary>
		private void menuViewZoomIn_Click(object sender, System.EventArgs e)
		{
			try
			{
				int nZoom = GetAdjustedZoomFromCombo();
				// The result is clamped to 400, so zooming in from 300 gives 400 rather than 600.
				nZoom *= 2;
				if( nZoom > (int)CrystalZoomValues.Maximum )
				{
					nZoom = (int)CrystalZoomValues.Maximum;
				}
				SetZoom( nZoom );
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Zooms out the report
		/// </summary>
		private void menuViewZoomOut_Click(object sender, System.EventArgs e)
		{
			try
			{
				int nZoom = GetAdjustedZoomFromCombo();
				// Rounds half up, and the result is clamped at 25. For example, 75 becomes 38 and
				// 25 stays 25.
				nZoom = (int)System.Math.Round(nZoom/2.0);
				if( nZoom < (int)CrystalZoomValues.Minimum )
				{
					nZoom = (int)CrystalZoomValues.Minimum;
				}
				SetZoom( nZoom );
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Adjusts the zoom to the page width.
		/// </summary>
		private void menuViewZoomWidth_Click(object sender, System.EventArgs e)
		{
			try
			{
				SetZoom( (int)CrystalZoomValues.PageWidth );
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		///  Adjusts the zoom to the page height.
		/// </summary>
		private void menuViewZoomWholePage_Click(object sender, System.EventArgs e)
		{
			try
			{
				SetZoom( (int)CrystalZoomValues.WholePage );
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}

		/// <summary>
		/// Zooms the report, based upon the response to the prompting dialog.
		/// </summary>
		private void menuViewZoomCustom_Click(object sender, System.EventArgs e)
		{
			try
			{
				using( SetValueForm oDialog = new SetValueForm( ReportViewerRes.ZoomFormTitle, 
					ReportViewerRes.ZoomFormLabel, ReportViewerRes.HelpIDs.ZoomForm ) )
				{
					oDialog.ForceInvalidValue = true;
					oDialog.MinimumValue = (int)CrystalZoomValues.Minimum;
					oDialog.MaximumValue = (int)CrystalZoomValues.Maximum;
					oDialog.Value = GetAdjustedZoomFromCombo();
					if( DialogResult.OK == oDialog.ShowDialog( this ) )
					{	// Use given value.
						SetZoom( oDialog.Value );
					}
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}
		#endregion
		#region Tools...

		/// <summary>
		/// Deletes statistics through a given date. 
		/// </summary>
		private void menuToolsDeleteStats_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Only allowed to administrators.
				if( !HasAdminRights )
				{
					ReportViewerRes.ShowNoAdminRightsError();
					return;
				}

				// If administrator, prompt
				using( DeleteStatsForm oDialog = new DeleteStatsForm() )
				{
					if( DialogResult.OK == oDialog.ShowDialog( this ) )
					{	// This can take some time
						if( oDialog.DeleteAll )
						{	// Everything
							StatsData oStatsData = new StatsData();
							oStatsData.DeleteAll( this );
							ReportViewerRes.LogStatsDeleted();
							labelElapsedTime.Text = oStatsData.ElapsedTime.ToString();
						}
						else
						{	// Up to and including this date
							DateTime dtDeleteThrough = oDialog.DeleteThrough;
							StatsData oStatsData = new StatsData();
							// Deletes records up to and including the chosen date.
							oStatsData.DeleteThrough( this, dtDeleteThrough, 0, 1000, 0 );
							ReportViewerRes.LogStatsDeletedThrough( dtDeleteThrough );
							labelElapsedTime.Text = oStatsData.ElapsedTime.ToString();
						}
					}
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}
		#endregion // Tools
		#region Help...
		/// <summary>
		/// Shows the user the help topics.
		/// </summary>
		private void menuHelpTopics_Click(object sender, System.EventArgs e)
		{
			try
			{
				ShowHelp();
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}
		
		private void menuHelpAbout_Click(object sender, System.EventArgs e)
		{
			try
			{
				using (AboutBoxForm oAbout = new AboutBoxForm((int)ReportViewerRes.HelpIDs.AboutBoxForm))
				{
					oAbout.ShowDialog();
				}
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException, true );
			}
		}
		#endregion		
		#endregion
		#endregion

		#region Other Properties...
		/// <summary>
		///  The report viewer object.
		/// </summary>
		private CrystalDecisions.Windows.Forms.CrystalReportViewer CrystalViewer
		{
			get
			{
				return m_oViewer as CrystalDecisions.Windows.Forms.CrystalReportViewer;
			}
		}

		/// <summary>
		///  The page currently shown in the report viewer.
		/// </summary>
		private int CurrentPageNumber
		{
			get
			{
				return CrystalViewer.GetCurrentPageNumber();
			}
		}
		#endregion

		#region Support Functions...
		/// <summary>
		/// Initializes the viewer.
		/// </summary>
		private void InitializeViewer()
		{
			ResourceManager oReports = new ResourceManager( typeof(ReportViewerForm ) );
			m_oViewer = new CrystalDecisions.Windows.Forms.CrystalReportViewer();
            ((Control)CrystalViewer).AccessibleDescription = oReports.GetString("crView.AccessibleDescription");
            ((Control)CrystalViewer).AccessibleName = oReports.GetString("crView.AccessibleName");
			CrystalViewer.DisplayToolbar = false;
			CrystalViewer.ShowCloseButton = false;
			((Control)CrystalViewer).Font = ((System.Drawing.Font)(oReports.GetObject("crView.Font")));
            ((Control)CrystalViewer).Name = "crView";
            ((Control)CrystalViewer).RightToLeft = RightToLeft;
            ((Control)CrystalViewer).Dock = DockStyle.Fill;
			CrystalViewer.SetProductLocale( AscentInfo.GetCultureInfoName() );

			DisplayGroupTree = menuViewShowGroup.Checked;
			CrystalViewer.Navigate += new CrystalDecisions.Windows.Forms.NavigateEventHandler(m_oViewer_Navigate);
			this.Controls.Add((Control)CrystalViewer);
            ((Control)CrystalViewer).BringToFront();
				
			ReportViewerInfo info = new ReportViewerInfo();
			SetZoom(info.Zoom);
		}

		/// <summary>
		/// Prompts for date range information and then shows the file.
		/// </summary>
		/// <param name="strFileName">Name of the repor to show.</param>
		private void PromptAndShowReport(string strFileName)
		{	// "Local" variable.
			string strReportTitle = strFileName;
			ACReport oACReport = null;
			m_nLastPageNumber = 0;
			try
			{
				// Read the template.
				oACReport = new ACReport(strFileName);
				strReportTitle = oACReport.ReportTitle;

				// The current report is replaced only after the date prompt has been accepted. If
				// the user cancels, the old report stays shown and the new one is disposed in the
				// catch block or left for collection.
				if( PromptDateRange( oACReport ) )
				{
					if( null != m_oACReport )
					{
						if( null != m_oViewer )
						{
							((CrystalDecisions.Windows.Forms.CrystalReportViewer)m_oViewer).ReportSource = null;
						}
						m_oACReport.Dispose();
						m_oACReport = null;
					}
					// The local is cleared after the handoff, so the catch block cannot dispose a
					// report the form now owns.
					m_oACReport = oACReport;
					oACReport = null;
					ShowReport();
				}
			}
			catch( Exception oErr )
			{
				if( null != oACReport )
				{
					oACReport.Dispose();
					oACReport = null;
				}
				ReportViewerRes.ShowReportError( strReportTitle, oErr, MessageBoxButtons.OK );
			}
		}

		/// <summary>
		/// Ask for date range information. 
		/// </summary>
		/// <returns>True if dates are required, and were entered by the user.</returns>
		private bool PromptDateRange( ACReport oACReport )
		{
			if( oACReport.DateRangeTitle.Length > 0 )
			{	// Prompt for data
				using( ReportParametersForm oRParms = new ReportParametersForm( oACReport.ReportTitle, oACReport.DateRangeTitle, m_oRange ) )
				{
					if( System.Windows.Forms.DialogResult.Cancel == oRParms.ShowDialog(this) )
					{	// User cancelled. Let the caller know.
						return false;
					}
					// The entered range is kept for later prompts and refreshes, and it is applied
					// to the report later by SetReportDateRange.
					m_oRange = new DateRangeItem( oRParms.DateRangeType, oRParms.StartDateTime, oRParms.EndDateTime );
				}
			}
			// Also returns true when the report needs no dates, so callers proceed without a
			// prompt.
			return true;
		}

		/// <summary>
		/// Sets the date range into the report, based on what might have been previously entered.
		/// </summary>
		private void SetReportDateRange()
		{
			if( m_oACReport.DateRangeTitle.Length > 0 )
			{
				// Records which parameter is being set, so that a COM failure logs the right
				// missing parameter. If Start fails, End is never attempted.
				string strErrorName = "ReportStart";
				try
				{
					m_oACReport.Start = m_oRange.Start;
					strErrorName = "ReportEnd";
					m_oACReport.End = m_oRange.End;
				}
				catch(System.Runtime.InteropServices.COMException)
				{
					ReportViewerRes.LogParameterMissing( m_oACReport.ReportTitle, strErrorName );
				}
			}
		}

		/// <summary>
		/// Shows the report, and handles the wait and possible database errors.
		/// </summary>
		private void ShowReport()
		{	// Show it
			using(Galtarix.AscentCapture.UserInterface.WaitForm oWaitForm = new Galtarix.AscentCapture.UserInterface.WaitForm())
			{
				string strReportTitle = m_oACReport.ReportTitle;
				while( true )
				{	// A simple retry mechanism for database reconnection.
					try
					{
						EnableDisableControls();
						oWaitForm.ShowTiming = labelElapsedTime.Visible;
						// WaitForAllPages runs while the wait dialog is shown. Any failure it has
						// is passed back through m_oBackgroundException and rethrown here, so
						// retry and cancel are handled on the UI thread.
						oWaitForm.ShowDialog( this, new System.Threading.ThreadStart(WaitForAllPages) );
						if( m_oBackgroundException != null )
						{
							// The field stays set when this throws. The next pass of
							// WaitForAllPages sees it and reconnects the database before retrying.
							throw m_oBackgroundException;
						}
						// The source is assigned only after the page count is known. The zoom is
						// reapplied after this because it is lost while no report is loaded.
						CrystalViewer.ReportSource = m_oACReport.CrystalDocument;
						// Zoom is lost because the report wasn't there yet.
						SetZoomFromCombo();
						// Only used to watch when pages come along on a streaming background thread.
						tmrReportPending.Enabled = true;
						labelElapsedTime.Text = oWaitForm.ElapsedTime.ToString();
						return;
					}
					catch( DbmsException dbmsException )
					{	// Throw these farther away, since we can't prompt to reconnect.
						ReportViewerRes.ShowReportError( strReportTitle, dbmsException, MessageBoxButtons.OK );
						// Database errors are not retried. The viewer is rebuilt, and the current
						// report is disposed of and cleared.
						ReinitializeViewer();
						return;
					}
					catch( System.Exception oErr )
					{	// Give them a chance to do the reconnect here.
						// Retry loops back through the wait dialog, and Cancel gives up. The loop
						// ends only through a success, a DBMS error or a Cancel.
						if( System.Windows.Forms.DialogResult.Cancel 
							== ReportViewerRes.ShowReportError( strReportTitle, oErr, MessageBoxButtons.RetryCancel ) )
						{
							ReinitializeViewer();
							return;
						}
					}
				}
			}
		}

		/// <summary>
		/// Recreates the crystal report viewer when the connection is lost.
		/// </summary>
		private void ReinitializeViewer()
		{
			// The viewer is replaced rather than reused after a failed load. The report is
			// detached from the field before Dispose, so EnableDisableControls treats it as having
			// no report.
			this.Controls.Remove( (Control)CrystalViewer );
			InitializeViewer();
			ACReport oACReport = m_oACReport;
			m_oACReport = null;	// So it won't be disposed
			m_nLastPageNumber = 0;
			EnableDisableControls();
			if( null != oACReport )
			{	// We just wrote over the viewer, so some things in it may be crappy, so don't call disposeReport.
				oACReport.Dispose();
				oACReport = null;
			}
		}

		/// <summary>
		/// Gets the number of pages from the report.
		/// This is for the background thread.
		/// </summary>
		private void WaitForAllPages()
		{
			try
			{
				if (m_oBackgroundException != null)
				{
					// A non-null value here means the previous attempt failed, so the database
					// connection is reestablished before the retry.
					m_oACReport.ReconnectDatabase();
				}
				SetReportDateRange();
				m_nLastPageNumber = m_oACReport.LastPage;
				m_oBackgroundException = null;
			}
			catch(Exception ex)
			{
				m_oBackgroundException = ex;
			}
		}

		/// <summary>
		/// Takes care of streaming SE pages.
		/// </summary>
		private void tmrReportPending_Tick(object sender, System.EventArgs e)
		{	// any pages to display?
			// Page 0 means the viewer has not yet rendered a page. The timer keeps polling until
			// at least one page exists, then it refreshes the page count once and stops.
			if( CurrentPageNumber > 0 )
			{	// One is enough. Menu items showing errors are better than nothing at all.
				tmrReportPending.Enabled = false;
				m_nLastPageNumber = m_oACReport.LastPage;
				EnableDisableControls();
			}
		}

		/// <summary>
		/// Set up the print dialog
		/// </summary>
		private void InitializePrintDialog()
		{
			PrinterSettings settings = new PrinterSettings();
			m_oPrintDialog.PrinterSettings = settings;
			m_oPrintDialog.AllowSelection = false;
			m_oPrintDialog.AllowSomePages = true;
			m_oPrintDialog.AllowPrintToFile = false;
			PrintDocument oDoc = m_oPrintDialog.Document;
			if (oDoc == null)
			{
				oDoc = new PrintDocument();
				m_oPrintDialog.Document = oDoc;
			}			
			PageSettings oPageSettings = oDoc.DefaultPageSettings;
			if (oPageSettings == null)
			{
				oPageSettings = new PageSettings();
				m_oPrintDialog.Document.DefaultPageSettings = 
					oPageSettings;
			}
			oPageSettings.Color = true;			
		}

		/// <summary>
		/// Enables/disables the appropriate controls based on whether a report is shown.
		/// </summary>
		private void EnableDisableControls()
		{
			int nPageNumber = 1;
			if( m_bCrystalInstalled && m_oViewer != null )
			{
				nPageNumber = CurrentPageNumber;
			}
			EnableDisableControls( nPageNumber );
		}
		/// <summary>
		/// Enables/disables the appropriate controls based on what report, and what page, is shown.
		/// </summary>
		private void EnableDisableControls( int nCurrentPageNumber )
		{
			// Every command needs a report with a known page count. The count stays 0 until
			// WaitForAllPages or the pending timer sets it, so controls stay off while a report is
			// loading.
			bool bHasPages = (m_bCrystalInstalled && m_oACReport != null && m_nLastPageNumber != 0);
			bool bAtBeginning = bHasPages && nCurrentPageNumber == 1;
			bool bAtEnd = bHasPages && nCurrentPageNumber == m_nLastPageNumber;

			menuFileExport.Enabled = bHasPages;
			menuFilePrint.Enabled = bHasPages;
			menuViewRefresh.Enabled = bHasPages;
			menuViewShowGroup.Enabled = bHasPages;
			menuViewFirst.Enabled = bHasPages && !bAtBeginning;
			menuViewPrevious.Enabled = bHasPages && !bAtBeginning;
			menuViewNext.Enabled = bHasPages && !bAtEnd;
			menuViewLast.Enabled = bHasPages && !bAtEnd;
			menuViewFindText.Enabled = bHasPages;
			// With a single page the item is at both the beginning and the end, so Go To Page is
			// disabled because there is nowhere else to go.
			menuViewGoToPage.Enabled = bHasPages && !(bAtBeginning && bAtEnd);
			menuViewZoomIn.Enabled = bHasPages;
			menuViewZoomOut.Enabled = bHasPages;
			foreach( MenuItem oItem in menuViewZoom.MenuItems )
			{
				oItem.Enabled = bHasPages;
			}
			// Toolbar
			EnableDisableToolbarButton( toolBarButtonExport, menuFileExport.Enabled );
			EnableDisableToolbarButton( toolBarButtonPrint, menuFilePrint.Enabled );
			EnableDisableToolbarButton( toolBarButtonRefresh, menuViewRefresh.Enabled );
			EnableDisableToolbarButton( toolBarButtonFind, menuViewFindText.Enabled );
			EnableDisableToolbarButton( toolBarButtonFirst, menuViewFirst.Enabled );
			EnableDisableToolbarButton( toolBarButtonPrev, menuViewPrevious.Enabled );
			EnableDisableToolbarButton( toolBarButtonNext, menuViewNext.Enabled );
			EnableDisableToolbarButton( toolBarButtonLast, menuViewLast.Enabled );
			EnableDisableToolbarButton( toolBarButtonZoomIn, menuViewZoomIn.Enabled );
			EnableDisableToolbarButton( toolBarButtonZoomOut, menuViewZoomOut.Enabled );

			// The combo follows the Custom zoom item, which the zoom submenu loop enables exactly
			// when bHasPages is true.
			cboZoom.Enabled = menuViewZoomCustom.Enabled;
		}

		/// <summary>
		/// Enables/disables the toolbar button
		/// </summary>
		private static void EnableDisableToolbarButton( ToolBarButton button, bool enable )
		{
			// Use the alternate buttons to get better distinction between enabled/disabled than
			// is available from XP toolbar images on earlier platforms.
			if( (5 <= Environment.OSVersion.Version.Major) && (1 <= Environment.OSVersion.Version.Minor) )
			{	// XP or later
				button.Enabled = enable;
			}
			else
			{	// We do images in pairs. If we're disabling, and we're the "first" version, use the alternate.
				// If we're enabling, and we're the "second", use the "first".
				// And we're in pairs, starting with enabled/disabled.
				if( !enable && (0 == button.ImageIndex%2) )
				{	// This is the "first", so use the following image.
					// Moves from the enabled image, for example 4, to the disabled image 5.
					++button.ImageIndex;
				}
				else if( enable && (1 == button.ImageIndex%2) )
				{	// Show the "first"
					--button.ImageIndex;
				}
			}
		}

		/// <summary>
		/// Shows the Select Report dialog.
		/// </summary>
		private void ShowSelectReportDialog()
		{
			if( null != m_frmSelect )
			{
				if( null != m_oACReport )
				{	// Indicate what's being displayed.
					m_frmSelect.SelectedReport = m_oACReport.ReportFilePath;
				}
				DialogResult iResult = m_frmSelect.ShowDialog(this);
				// It might say don't show it at start-up.
				ReportViewerInfo oInfo = new ReportViewerInfo();
				oInfo.ShowSelectFormAtAppStart = m_frmSelect.ShowSelectFormAtAppStart;
				
				if( DialogResult.OK == iResult )
				{	// Show the selected report.
					PromptAndShowReport( m_frmSelect.SelectedReport );
				}
			}
		}

		/// <summary>
		/// Gets an adjusted zoom value from the combo display.
		/// </summary>
		private int GetAdjustedZoomFromCombo()
		{
			int nZoom = GetZoomFromCombo();
			// PageWidth (1) and WholePage (2) have no numeric size, so zoom in and zoom out start
			// from 100 instead. For example, zoom in from page width gives 200.
			if( nZoom < (int)CrystalZoomValues.Minimum )
			{
				nZoom = (int)CrystalZoomValues.InvalidDefault;
			}
			return nZoom;
		}
		/// <summary>
		/// Assures that the zoom is within min/max values.
		/// </summary>
		private static int GetZoomWithinMinMax( int nZoom )
		{
			// PageWidth and WholePage are mode codes rather than percentages, so they pass through
			// unclamped.
			if( nZoom != (int)CrystalZoomValues.PageWidth 
				&& nZoom != (int)CrystalZoomValues.WholePage )
			{
				if( nZoom > (int)CrystalZoomValues.Maximum )
				{
					nZoom = (int)CrystalZoomValues.Maximum;
				}
				else if( nZoom < (int)CrystalZoomValues.Minimum )
				{
					nZoom = (int)CrystalZoomValues.Minimum;
				}
			}
			return nZoom;
		}

		/// <summary>
		/// Changes the zoom controls based on the combo's text.
		/// </summary>
		private void SetZoomFromCombo()
		{
			int nZoom = GetZoomFromCombo();
			SetZoomOnMenuAndViewer( nZoom );
		}

		/// <summary>
		/// Gets the zoom value from the combo, and adjusts, if necessary.
		/// </summary>
		private int GetZoomFromCombo()
		{
			string strText = cboZoom.Text;
			int nZoom = (int)CrystalZoomValues.PageWidth;
			bool bAdjustCombo = false;
			try
			{
				if( strText.Equals( TextWithoutAccelerator( menuViewZoomWidth ) ) )
				{
					nZoom = (int)CrystalZoomValues.PageWidth;
				}
				else if( strText.Equals( TextWithoutAccelerator( menuViewZoomWholePage ) ) )
				{
					nZoom = (int)CrystalZoomValues.WholePage;
				}
				else
				{
					// The combo text matched neither named zoom, so it is read as a percentage. A
					// FormatException here is caught below and falls back to the PageWidth
					// default.
					nZoom = ParseZoomPercent( strText );
					// Don't want repeated titles.
					if( nZoom == (int)CrystalZoomValues.PageWidth 
						|| nZoom == (int)CrystalZoomValues.WholePage )
					{	// Back to "minimum"
						// A typed "1" or "2" would collide with the PageWidth and WholePage codes.
						// It becomes 25, and the combo is rewritten so that neither title is
						// repeated.
						nZoom = (int)CrystalZoomValues.Minimum;
						bAdjustCombo = true;
					}
				}
			}
			catch( FormatException )
			{
				bAdjustCombo = true;
			}
			// Make sure it's between "Minimum" and "Maximum"
			if( bAdjustCombo || nZoom != GetZoomWithinMinMax( nZoom ) )
			{
				nZoom = GetZoomWithinMinMax( nZoom );
				SetZoomInCombo( nZoom );
			}
			return nZoom;
		}

		/// <summary>
		/// Gets a string, without accelerator character, from the toolbar menu chjoice. ("&&&Width (120px)" becomes "Width ")
		/// </summary>
		private string TextWithoutAccelerator( MenuItem oMenu )
		{
			// Drops everything from "(" onward, so "&Width (120px)" matches the combo text "Width
			// ".
			if( oMenu.Text.Contains("(") )
			{
				return TextWithoutAccelerator( oMenu.Text.Substring( 0, oMenu.Text.IndexOf("(") ) );
			}
			return TextWithoutAccelerator( oMenu.Text );
		}
		/// <summary>
		/// Gets a string, without accelerator character, from the toolbar combo developer textstring. ("&&&100%" becomes "100%")
		/// </summary>
		private string TextWithoutAccelerator( string strText )
		{	// Accelerators are "&"
			// Removes every "&". For example, "&&&100%" becomes "100%".
			return strText.Replace( "&", string.Empty );
		}

		/// <summary>
		/// Adjusts the combo, and the report, based on the zoom value.
		/// </summary>
		private void SetZoom( int nZoom )
		{
			SetZoomOnMenuAndViewer( nZoom );
			SetZoomInCombo( nZoom );
		}

		/// <summary>
		/// Adjusts the report, and the appropriate menu item.
		/// </summary>
		private void SetZoomOnMenuAndViewer( int nZoom )
		{
			foreach( MenuItem oItem in menuViewZoom.MenuItems )
			{	// Clear the checks
				oItem.Checked = false;
			}
			switch( nZoom )
			{
				case (int)CrystalZoomValues.PageWidth:
					menuViewZoomWidth.Checked = true;
					break;
				case (int)CrystalZoomValues.WholePage:
					menuViewZoomWholePage.Checked = true;
					break;
				default:
					menuViewZoomCustom.Checked = true;
					string strMenuText = GetZoomPercentString( nZoom );
					foreach( MenuItem oItem in menuViewZoom.MenuItems )
					{
						// Checks the preset zoom item whose text matches exactly, for example
						// "150%". A value with no preset leaves Custom checked.
						if( 0 == strMenuText.CompareTo( oItem.Text ) )
						{
							oItem.Checked = true;
							menuViewZoomCustom.Checked = false;
							break;
						}
					}
					break;
			}
			// CrystalViewer must exist here; it is null until InitializeViewer has run. The chosen
			// value is also saved so that the next InitializeViewer restores it.
			CrystalViewer.Zoom( nZoom );
			ReportViewerInfo info = new ReportViewerInfo();
			info.Zoom = nZoom;
		}

		/// <summary>
		/// Gets a zoom percent string, localized.
		/// </summary>
		private static string GetZoomPercentString(int nZoom)
		{
			// Under pattern 2 the percent symbol comes first, for example "%150". Any other
			// pattern gives "150%". ParseZoomPercent must accept both forms.
			if( 2 == NumberFormatInfo.CurrentInfo.PercentPositivePattern )
			{	// "%nnn"
				return NumberFormatInfo.CurrentInfo.PercentSymbol + nZoom.ToString();
			}
			else
			{	// "nnn%" or "nnn %"
				return nZoom.ToString() + NumberFormatInfo.CurrentInfo.PercentSymbol;
			}
		}

		/// <summary>
		/// Parses a zoom percent string, removing the percent symbol.
		/// </summary>
		private static int  ParseZoomPercent( string strZoomPercent )
		{	// Remove the percent char.
			char[] oChars = NumberFormatInfo.CurrentInfo.PercentSymbol.ToCharArray();
			// Trims every character of the current culture's percent symbol from both ends, so
			// both "150%" and "%150" parse to 150. Any other stray text makes int.Parse throw a
			// FormatException.
			string strValue = strZoomPercent.Trim().Trim(oChars);
			return int.Parse( strValue );
		}

		/// <summary>
		/// Adjusts the text in the comobo for a zoom value.
		/// </summary>
		private void SetZoomInCombo(int nZoom)
		{
			switch( nZoom )
			{
				case (int)CrystalZoomValues.PageWidth:
					cboZoom.Text = TextWithoutAccelerator( menuViewZoomWidth );
					break;
				case (int)CrystalZoomValues.WholePage:
					cboZoom.Text = TextWithoutAccelerator( menuViewZoomWholePage );
					break;
				default:
					cboZoom.Text = GetZoomPercentString( nZoom );
					break;
			}
		}

		/// <summary>
		/// Prompts the user to reinstall, and exits appropriately.
		/// </summary>
		private void PromptToInstall()
		{	// Prompt
			if( DialogResult.Yes == ReportViewerRes.ShowMissingComponentsQuestion() )
			{
				using( InsertInstallMediaForm oDialog = new InsertInstallMediaForm( 
						   ReportViewerRes.InsertCDTitle, ReportViewerRes.InsertCDMessage ) )
				{
					do
					{	// Loop until cancelled, also supporting a retry
						// Searches the server's install folder first, then the newly inserted
						// volume, then the other CD drives. The first Reports\Setup.exe found is
						// launched, and the application exits.
						string strSetupPath = GetInstallPath( oDialog.NewVolume, oDialog.GetCDDrives() );
						if( 0 < strSetupPath.Length )
						{	// Launch, and then exit the app.
							Process.Start( strSetupPath );
							Application.Exit();
						}
					} while( DialogResult.Retry == oDialog.ShowDialog( this ) );
				}
			}
		}

		/// <summary>
		/// Looks for the Setup program, and gets the path to it.
		/// </summary>
		private string GetInstallPath( string strNewVolume, string[] strCDDrives )
		{	// Look on the server first, then on the new volume, then on the other CD drives.
			// One extra slot holds the server path. Slots left unfilled stay null, and
			// Path.Combine rejects a null path.
			int nCount = strCDDrives.GetLength(0) + 1;
			string[] strPaths = new string[nCount];
			int nCurrent = 0;
			// The install folder on the server.
			strPaths[nCurrent++] = Path.Combine( AscentInfo.ServerPath, "WrkInst" );
			if( 0 < strNewVolume.Length )
			{	// Might be one, and if so, do it first
				strPaths[nCurrent++] = strNewVolume;
			}
			foreach( string strDrive in strCDDrives )
			{	// And, the rest of the drives that are CDs
				// Skips the new volume, since it has already been added ahead of the other drives.
				if( 0 != strDrive.CompareTo( strNewVolume ) )
				{
					strPaths[nCurrent++] = strDrive;
				}
			}
			foreach( string strDrive in strPaths )
			{
				string strPath = Path.Combine( strDrive, @"Reports\Setup.exe" );
				if( File.Exists( strPath ) )
				{
					return strPath;
				}
			}
			return string.Empty;
		}
		#endregion // Support Functions
	}
}
