/*
 * Shows a COM-creatable modal dialog that lists one version row per file found in a versions log
 * folder under the server path. On Load, it restores the last sort column and direction from the
 * registry. It then starts a loader thread that reads the first line of each file and marshals it
 * onto the UI thread as a list row. Clicking a column header flips or sets the sort held in
 * ListViewColumnSorter, draws the native header sort arrow through SendMessage, and saves the
 * setting back. A context menu copies selected rows as tab- or comma-separated text and prints
 * through ListViewPrinter. Closing the form aborts a loader that is still running.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Galtarix.AscentCapture.UserInterface.Properties;

namespace Galtarix.AscentCapture.UserInterface
{
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("18096ED8-6BBE-4755-876E-633006628215")]
    [ProgId("ACUI.StationVersionDlg")]
    public class StationVersionDlg : HelpForm, IStationVersionDlg
    {
        #region SORT ICON
        /// <summary>
        /// Win32 header control constants. HDI_FORMAT tells the get and set item messages to read
        /// or write only the fmt field. The HDF_SORTUP and HDF_SORTDOWN bits in fmt draw the arrow
        /// on a header column.
        /// </summary>
        private const int HDI_FORMAT = 0x0004;

        private const int HDF_LEFT = 0x0000;
        private const int HDF_STRING = 0x4000;
        private const int HDF_SORTUP = 0x0400;
        private const int HDF_SORTDOWN = 0x0200;
        /// <summary>
        /// LVM_GETHEADER returns the list view's header control handle; the +11 and +12 offsets
        /// from the header message base are the Unicode get and set item messages, matching HDITEM
        /// marshalled with CharSet.Auto.
        /// </summary>
        private const int LVM_GETHEADER = 0x1000 + 31;
        private const int HDM_GETITEM = 0x1200 + 11;
        private const int HDM_SETITEM = HDM_GETITEM + 1;

        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        private static extern IntPtr SendMessage(IntPtr hWnd, UInt32 Msg,
        IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// This SendMessage overload passes HDITEM by reference, so the header can fill it on a get
        /// and read it on a set.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        private static extern IntPtr SendMessageITEM(IntPtr Handle, int msg, IntPtr wParam, ref HDITEM lParam);

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        public struct HDITEM
        {
            public int mask;
            public int cxy;
            [MarshalAs(UnmanagedType.LPTStr)]
            public string pszText;
            public IntPtr hbm;
            public int cchTextMax;
            public int fmt;
            public int lParam;
            public int iImage;
            public int iOrder;
        }
        #endregion

        /// <summary>
        /// Delegates used with Control.Invoke so a method can re-enter itself on the UI thread.
        /// </summary>
        private delegate void AddRowThreadSafeDelegate(string strItems);
        private delegate void ReportBackgroundThreadErrorDelegate(Exception oException);

        /// <summary>
        /// Shared sort state. The list view's comparer reads it, while header clicks and
        /// LoadSortSetting change it, and SaveSortSettingToReg persists it.
        /// </summary>
        private ListViewColumnSorter m_lvwColumnSorter;
        private ListViewPrinter m_oListViewPrinter;
        /// <summary>
        /// Kept so FormClosing can abort the loader if files are still being read.
        /// </summary>
        private Thread m_threadLoadVersionInfor = null;

        #region Constant
        /// <summary>
        /// Registry subkey and value names for the saved sort column and direction.
        /// </summary>
        private const string cm_strRegStationVersion = "Station Versions";
        private const string cm_strRegSortKey = "SortKey";
        private const string cm_strRegSortDirection = "SortDirection";
        #endregion

        private System.ComponentModel.IContainer components;
        private ListView lstViewVersions;
        private Button cmdClose;
        private Button cmdHelp;
        private ColumnHeader clmnHdrSiteName;
        private ColumnHeader clmnHdrMachineName;
        private ColumnHeader clmnHdrVersion;
        private ColumnHeader clmnHdrDate;
        private ContextMenuStrip ctxMenuStrip;
        private ToolStripMenuItem selectAllToolStripMenuItem;
        private ToolStripMenuItem copyToolStripMenuItem;
        private ToolStripMenuItem copyTextInCSVFormatToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem1;
        private ToolStripMenuItem printPreviewToolStripMenuItem;
        private ToolStripMenuItem printToolStripMenuItem;
        private ToolStripMenuItem pageSetupToolStripMenuItem;

        public StationVersionDlg()
            : base(135316)
        {
            // Runs before InitializeComponent, whose ApplyResources calls load culture-specific
            // resources on this thread.
            Galtarix.RENLETEC.Configuration.AscentInfo.SetThreadUILanguage(Thread.CurrentThread);

            m_lvwColumnSorter = new ListViewColumnSorter();

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // The custom sorter takes over from the designer's Ascending text sort; while its
            // Order is None, it compares every pair of rows as equal.
            lstViewVersions.ListViewItemSorter = m_lvwColumnSorter;

            // The printout uses the dialog title, with product tokens replaced, as its title and
            // the page-number resource as its footer.
            m_oListViewPrinter = new ListViewPrinter(lstViewVersions, DorvolinResourceManager.ReplaceProductTokens(Resources.strStationVersion));
            m_oListViewPrinter.FitToPage = true;
            m_oListViewPrinter.EnableWordWrap = true;
            m_oListViewPrinter.Footer = Resources.strPageNum;  
        }

        public int ShowStationVersions()
        {
            // Returns the DialogResult as an int for COM callers: the Close button gives OK, and
            // closing the dialog any other way gives Cancel.
            return (int)ShowDialog();
        }

        protected override void Dispose(bool disposing)
        {
            m_oListViewPrinter.Dispose();
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #region Delegate methods
        /// <summary>
        /// Called from the loader thread. Off the UI thread, it re-invokes itself synchronously on
        /// the control's thread, so rows are added one at a time in file order.
        /// </summary>
        private void AddRowThreadSafe(string strItems)
        {
            if (lstViewVersions.InvokeRequired)
            {
                lstViewVersions.Invoke(new AddRowThreadSafeDelegate(AddRowThreadSafe), strItems);
            }
            else
            {
                // A null line (an empty file) or an empty line adds no row.
                if (!string.IsNullOrEmpty(strItems))
                {
                    // A row needs at least four comma-separated fields; fewer are dropped. Fields
                    // beyond the fourth are re-joined into the fourth column, so A,B,C,D,E becomes
                    // the columns A, B, C and D,E.
                    var parts = strItems.Trim().Split(',');
                    if (parts.Length >= 4)
                    {
                        // combine extra parts into part 3
                        string[] fourPart = new string[4];
                        Array.Copy(parts, fourPart, 4);
                        if (parts.Length > 4)
                        {
                            string version = string.Join(",", parts, 3, parts.Length - 3);
                            fourPart[3] = version;
                        }
                        ListViewItem lvItems = new ListViewItem(fourPart);
                        lstViewVersions.Items.Add(lvItems);
                    }
                }
            }
        }

        /// <summary>
        /// Shows a loader exception as a warning box; when called from the loader thread, it
        /// marshals to the UI thread first.
        /// </summary>
        private void ReportBackgroundThreadError(Exception oException)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new ReportBackgroundThreadErrorDelegate(ReportBackgroundThreadError), oException);
                }
                catch (ObjectDisposedException)
                {
                    // this can happen if user quit dialog while error
                    // was pending.  We just exit gracefully...
                }
            }
            else
            {
                string strCaption = DorvolinResourceManager.ReplaceProductTokens(Resources.strStationVersion);
                MessageBox.Show(oException.Message, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        #endregion

        #region ButtonClicks
        private void cmdClose_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            this.Close();
        }
        private void cmdHelp_Click(object sender, EventArgs e)
        {
            ShowHelp();
        }
        #endregion

        #region Print

        private void pageSetupToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                m_oListViewPrinter.PageSetup();
            }
            catch (Exception oPrintEx)
            {
                HandlePrintingException(oPrintEx);
            }
        }

        private void printPreviewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                m_oListViewPrinter.PrintPreview();
            }
            catch (Exception oPrintEx)
            {
                HandlePrintingException(oPrintEx);
            }
        }
        private void printToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                m_oListViewPrinter.Print();
            }
            catch (Exception oPrintEx)
            {
                HandlePrintingException(oPrintEx);
            }
        }

        /// <summary>
        /// Maps a print failure to one of three localized messages: one for InvalidPrinterException
        /// (no printer found), one for ArgumentException (printing cannot start), and one for any
        /// other exception (aborted or failed).
        /// </summary>
        private void HandlePrintingException(Exception oPrintEx)
        {
            string strError = "";
            if (oPrintEx is System.Drawing.Printing.InvalidPrinterException)
            {
                strError = Resources.strNoPrinterWereFound;
            }
            else if (oPrintEx is ArgumentException)
            {
                strError = Resources.strCannotStartPrinting;
            }
            else
            {
                strError = Resources.strPrintingAbortedOrError;
            }
            string strCaption = DorvolinResourceManager.ReplaceProductTokens(Resources.strStationVersion);
            MessageBox.Show(strError, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }
        #endregion Print

        #region Column sort
        private void lstViewVersions_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // Determine if clicked column is already the column that is being sorted.
            if (e.Column == m_lvwColumnSorter.SortColumn)
            {
                // Reverse the current sort direction for this column.
                if (m_lvwColumnSorter.Order == SortOrder.Ascending)
                {
                    m_lvwColumnSorter.Order = SortOrder.Descending;
                }
                else
                {
                    m_lvwColumnSorter.Order = SortOrder.Ascending;
                }
            }
            else
            {
                // Set the column number that is to be sorted; default to ascending.
                m_lvwColumnSorter.SortColumn = e.Column;
                m_lvwColumnSorter.Order = SortOrder.Ascending;
            }

            // Sort reruns the comparer with the new column and order.
            lstViewVersions.Sort();

            // Fetches the native header handle, then updates every column, so only the sorted
            // column keeps an arrow and any arrow left on the previous column is cleared.
            IntPtr ptrHeader = SendMessage(lstViewVersions.Handle, LVM_GETHEADER, IntPtr.Zero, IntPtr.Zero);
            if (ptrHeader != IntPtr.Zero)
            {
                for (int i = 0; i < lstViewVersions.Columns.Count; i++)
                {
                    if (i == m_lvwColumnSorter.SortColumn)
                    {
                        SetSortIcon(i, ptrHeader, m_lvwColumnSorter.Order);
                    }
                    else
                    {
                        SetSortIcon(i, ptrHeader, SortOrder.None);
                    }
                }
            }

            // Saved on every click, so the next time the dialog opens it restores this sort.
            SaveSortSettingToReg();
        }

        /// <summary>
        /// Reads the column's current format flags first, so alignment and text flags survive, then
        /// swaps only the arrow bits and writes them back. For example, fmt 0x4000
        /// (HDF_STRING|HDF_LEFT) becomes 0x4400 for Ascending, 0x4200 for Descending, and 0x4000
        /// again for None.
        /// </summary>
        private void SetSortIcon(int colIndex, IntPtr hColHeader, SortOrder order)
        {
            HDITEM hdi = new HDITEM();
            IntPtr ptrColIndex = new IntPtr(colIndex);

            hdi.mask = HDI_FORMAT;
            IntPtr result = SendMessageITEM(hColHeader, HDM_GETITEM, ptrColIndex, ref hdi);

            if (order == SortOrder.Ascending)
            {
                hdi.fmt &= ~HDF_SORTDOWN;
                hdi.fmt |= HDF_SORTUP;
            }
            else if (order == SortOrder.Descending)
            {
                hdi.fmt &= ~HDF_SORTUP;
                hdi.fmt |= HDF_SORTDOWN;
            }
            else if (order == SortOrder.None)
            {
                hdi.fmt &= ~(HDF_SORTUP | HDF_SORTDOWN);
            }

            result = SendMessageITEM(hColHeader, HDM_SETITEM, ptrColIndex, ref hdi);
        }
        #endregion

        /// <summary>
        /// Applies the saved sort to the sorter and header before the loader thread begins adding
        /// rows.
        /// </summary>
        private void StationVersionDlg_Load(object sender, EventArgs e)
        {
            LoadSortSetting();
            LoadVersionInfo();
        }

        private void LoadVersionInfo()
        {
            // Reading on another thread keeps the dialog responsive while the files are read.
            m_threadLoadVersionInfor = new Thread(LoadVersionInfoThread);
            m_threadLoadVersionInfor.Start();
        }

        private void LoadVersionInfoThread()
        {
            try
            {
                // If this folder does not exist, the list stays empty and no message is shown.
                string strVersionsDirectory = AscentInfo.ServerPath + "\\Customization Deployment\\Logs\\Versions"; 

                if (Directory.Exists(strVersionsDirectory))
                {
                    string[] lstFiles = Directory.GetFiles(strVersionsDirectory);

                    // Files are read in the order Directory.GetFiles returns them. Any exception
                    // stops the loop, skips the remaining files and produces a single warning.
                    foreach (string strFilePath in lstFiles)
                    {
                        ReadVersionInfoFromFile(strFilePath);
                    }
                }
            }
            catch (Exception ex)
            {
                ReportBackgroundThreadError(ex);
            }
        }

        /// <summary>
        /// Only the first line of each file becomes a row; detectEncoding true lets the reader pick
        /// the encoding from a byte-order mark.
        /// </summary>
        private void ReadVersionInfoFromFile(string strFilePath)
        {
            if (File.Exists(strFilePath))
            {
                using (StreamReader reader = new StreamReader(strFilePath, true))
                {
                    string strRows = reader.ReadLine();
                    AddRowThreadSafe(strRows);
                }
            }
        }

        /// <summary>
        /// Select All is disabled when every row is selected, which includes an empty list (0
        /// equals 0). Both copy items need at least one selected row, and the print items are
        /// always enabled.
        /// </summary>
        private void ctxMenuStrip_Opening(object sender, CancelEventArgs e)
        {
            var hasSelected = lstViewVersions.SelectedItems.Count > 0;
            var allSelected = lstViewVersions.SelectedItems.Count == lstViewVersions.Items.Count;
            selectAllToolStripMenuItem.Enabled = !allSelected;

            copyToolStripMenuItem.Enabled = copyTextInCSVFormatToolStripMenuItem.Enabled = hasSelected;
        }

        private void selectAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem item in lstViewVersions.Items)
            {
                item.Selected = true;
            }
        }

        private void copyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string content = GetSelectContent("\t");
            if (!string.IsNullOrEmpty(content))
            {
                Clipboard.SetText(content);
            }
        }

        private void copyTextInCSVFormatToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string content = GetSelectContent(",");
            if (!string.IsNullOrEmpty(content))
            {
                Clipboard.SetText(content);
            }
        }

        /// <summary>
        /// Builds a header line of the column titles, then one line per selected row, in
        /// SelectedItems order. Fields are joined by columnSep and each line ends with rowSep. With
        /// a tab separator, four columns give Title1, tab, Title2, tab, Title3, tab, Title4, CRLF,
        /// followed by the rows.
        /// </summary>
        private string GetSelectContent(string columnSep, string rowSep = "\r\n")
        {
            StringBuilder content = new StringBuilder();

            foreach (ColumnHeader col in lstViewVersions.Columns)
            {
                content.Append(col.Text);
                if (col.Index < lstViewVersions.Columns.Count - 1)
                {
                    content.Append(columnSep);
                }
            }

            content.Append(rowSep);

            foreach (ListViewItem item in lstViewVersions.SelectedItems)
            {
                for (int i = 0; i < item.SubItems.Count; i++)
                {
                    // Column 0 is the item's own text; later columns come from its sub-items.
                    string str = i == 0 ? item.Text : item.SubItems[i].Text;
                    content.Append(str);
                    if (i < item.SubItems.Count - 1)
                    {
                        content.Append(columnSep);
                    }
                }
                content.Append(rowSep);
            }

            return content.ToString();
        }

        /// <summary>
        /// The registry stores the direction as the SortOrder value minus one, so one is added
        /// back: stored 0 gives Ascending (1), 1 gives Descending (2) and -1 gives None (0). If
        /// either value is missing, or any read or conversion fails, the sort stays at its
        /// defaults.
        /// </summary>
        private void LoadSortSetting()
        {
            try
            {
                var regSortKey = AscentInfo.GetSubKeyValue(cm_strRegStationVersion, cm_strRegSortKey, true);
                var regSortDirection = AscentInfo.GetSubKeyValue(cm_strRegStationVersion, cm_strRegSortDirection, true);
                if ((regSortKey != null) && (regSortDirection != null))
                {
                    int columnIndex = Convert.ToInt32(regSortKey);
                    int compareResult = Convert.ToInt32(regSortDirection) + 1;

                    m_lvwColumnSorter.SortColumn = columnIndex;
                    m_lvwColumnSorter.Order = (SortOrder)compareResult;

                    lstViewVersions.Sort();

                    // Here only the restored column is given an arrow.
                    IntPtr ptrHeader = SendMessage(lstViewVersions.Handle, LVM_GETHEADER, IntPtr.Zero, IntPtr.Zero);
                    if (ptrHeader != IntPtr.Zero)
                    {
                        SetSortIcon(m_lvwColumnSorter.SortColumn, ptrHeader, m_lvwColumnSorter.Order);                       
                    }
                }
            }
            catch { }
        }

        private void SaveSortSettingToReg()
        {
            // Saves the direction as (int)Order - 1, the inverse of LoadSortSetting: Ascending (1)
            // is stored as 0 and Descending (2) as 1.
            AscentInfo.SetSubKeyValue(cm_strRegStationVersion, cm_strRegSortKey, m_lvwColumnSorter.SortColumn, true);
            AscentInfo.SetSubKeyValue(cm_strRegStationVersion, cm_strRegSortDirection, (int)m_lvwColumnSorter.Order - 1, true);
        }

        /// <summary>
        /// Aborts a loader that is still reading, so it adds no more rows to a closing form; any
        /// exception from Abort is ignored.
        /// </summary>
        private void StationVersionDlg_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                if (m_threadLoadVersionInfor != null && m_threadLoadVersionInfor.IsAlive)
                {
                    m_threadLoadVersionInfor.Abort();
                    m_threadLoadVersionInfor = null;
                }
            }
            catch { }
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StationVersionDlg));
            lstViewVersions = new ListView();
            clmnHdrSiteName = new ColumnHeader();
            clmnHdrMachineName = new ColumnHeader();
            clmnHdrVersion = new ColumnHeader();
            clmnHdrDate = new ColumnHeader();
            ctxMenuStrip = new ContextMenuStrip(components);
            selectAllToolStripMenuItem = new ToolStripMenuItem();
            copyToolStripMenuItem = new ToolStripMenuItem();
            copyTextInCSVFormatToolStripMenuItem = new ToolStripMenuItem();
            toolStripMenuItem1 = new ToolStripSeparator();
            pageSetupToolStripMenuItem = new ToolStripMenuItem();
            printPreviewToolStripMenuItem = new ToolStripMenuItem();
            printToolStripMenuItem = new ToolStripMenuItem();
            cmdClose = new Button();
            cmdHelp = new Button();
            ctxMenuStrip.SuspendLayout();
            SuspendLayout();
            // 
            // lstViewVersions
            // 
            resources.ApplyResources(lstViewVersions, "lstViewVersions");
            lstViewVersions.Columns.AddRange(new ColumnHeader[] { clmnHdrSiteName, clmnHdrMachineName, clmnHdrVersion, clmnHdrDate });
            lstViewVersions.ContextMenuStrip = ctxMenuStrip;
            lstViewVersions.FullRowSelect = true;
            lstViewVersions.HideSelection = false;
            lstViewVersions.Name = "lstViewVersions";
            lstViewVersions.Sorting = SortOrder.Ascending;
            lstViewVersions.UseCompatibleStateImageBehavior = false;
            lstViewVersions.View = View.Details;
            lstViewVersions.ColumnClick += lstViewVersions_ColumnClick;
            // 
            // clmnHdrSiteName
            // 
            resources.ApplyResources(clmnHdrSiteName, "clmnHdrSiteName");
            // 
            // clmnHdrMachineName
            // 
            resources.ApplyResources(clmnHdrMachineName, "clmnHdrMachineName");
            // 
            // clmnHdrVersion
            // 
            resources.ApplyResources(clmnHdrVersion, "clmnHdrVersion");
            // 
            // clmnHdrDate
            // 
            resources.ApplyResources(clmnHdrDate, "clmnHdrDate");
            // 
            // ctxMenuStrip
            // 
            ctxMenuStrip.Items.AddRange(new ToolStripItem[] { selectAllToolStripMenuItem, copyToolStripMenuItem, copyTextInCSVFormatToolStripMenuItem, toolStripMenuItem1, pageSetupToolStripMenuItem, printPreviewToolStripMenuItem, printToolStripMenuItem });
            ctxMenuStrip.Name = "ctxMenuStrip";
            resources.ApplyResources(ctxMenuStrip, "ctxMenuStrip");
            ctxMenuStrip.Opening += ctxMenuStrip_Opening;
            // 
            // selectAllToolStripMenuItem
            // 
            selectAllToolStripMenuItem.Name = "selectAllToolStripMenuItem";
            resources.ApplyResources(selectAllToolStripMenuItem, "selectAllToolStripMenuItem");
            selectAllToolStripMenuItem.Click += selectAllToolStripMenuItem_Click;
            // 
            // copyToolStripMenuItem
            // 
            copyToolStripMenuItem.Name = "copyToolStripMenuItem";
            resources.ApplyResources(copyToolStripMenuItem, "copyToolStripMenuItem");
            copyToolStripMenuItem.Click += copyToolStripMenuItem_Click;
            // 
            // copyTextInCSVFormatToolStripMenuItem
            // 
            copyTextInCSVFormatToolStripMenuItem.Name = "copyTextInCSVFormatToolStripMenuItem";
            resources.ApplyResources(copyTextInCSVFormatToolStripMenuItem, "copyTextInCSVFormatToolStripMenuItem");
            copyTextInCSVFormatToolStripMenuItem.Click += copyTextInCSVFormatToolStripMenuItem_Click;
            // 
            // toolStripMenuItem1
            // 
            toolStripMenuItem1.Name = "toolStripMenuItem1";
            resources.ApplyResources(toolStripMenuItem1, "toolStripMenuItem1");
            // 
            // pageSetupToolStripMenuItem
            // 
            pageSetupToolStripMenuItem.Name = "pageSetupToolStripMenuItem";
            resources.ApplyResources(pageSetupToolStripMenuItem, "pageSetupToolStripMenuItem");
            pageSetupToolStripMenuItem.Click += pageSetupToolStripMenuItem_Click;
            // 
            // printPreviewToolStripMenuItem
            // 
            printPreviewToolStripMenuItem.Name = "printPreviewToolStripMenuItem";
            resources.ApplyResources(printPreviewToolStripMenuItem, "printPreviewToolStripMenuItem");
            printPreviewToolStripMenuItem.Click += printPreviewToolStripMenuItem_Click;
            // 
            // printToolStripMenuItem
            // 
            printToolStripMenuItem.Name = "printToolStripMenuItem";
            resources.ApplyResources(printToolStripMenuItem, "printToolStripMenuItem");
            printToolStripMenuItem.Click += printToolStripMenuItem_Click;
            // 
            // cmdClose
            // 
            resources.ApplyResources(cmdClose, "cmdClose");
            cmdClose.Name = "cmdClose";
            cmdClose.UseVisualStyleBackColor = true;
            cmdClose.Click += cmdClose_Click;
            // 
            // cmdHelp
            // 
            resources.ApplyResources(cmdHelp, "cmdHelp");
            cmdHelp.Name = "cmdHelp";
            cmdHelp.UseVisualStyleBackColor = true;
            cmdHelp.Click += cmdHelp_Click;
            // 
            // StationVersionDlg
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(cmdHelp);
            Controls.Add(cmdClose);
            Controls.Add(lstViewVersions);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "StationVersionDlg";
            ShowIcon = false;
            ShowInTaskbar = false;
            FormClosing += StationVersionDlg_FormClosing;
            Load += StationVersionDlg_Load;
            ctxMenuStrip.ResumeLayout(false);
            ResumeLayout(false);
        }
        #endregion
    }


    /// <summary>
    /// This class is an implementation of the 'IComparer' interface.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class ListViewColumnSorter : IComparer
    {
        /// <summary>
        /// Specifies the column to be sorted
        /// </summary>
        private int m_nColumnToSort;
        /// <summary>
        /// Specifies the order in which to sort (i.e. 'Ascending').
        /// </summary>
        private SortOrder m_eSortOrder;
        /// <summary>
        /// Case insensitive comparer object
        /// </summary>
        private CaseInsensitiveComparer m_oObjectCompare;

        /// <summary>
        /// Class constructor.  Initializes various elements
        /// </summary>
        public ListViewColumnSorter()
        {
            // Initialize the column to '0'
            m_nColumnToSort = 0;

            // Initialize the sort order to 'none'
            m_eSortOrder = SortOrder.None;

            // Initialize the CaseInsensitiveComparer object
            m_oObjectCompare = new CaseInsensitiveComparer();
        }

        /// <summary>	
        /// This method is inherited from the IComparer interface.  It compares the two objects passed using a case insensitive comparison.	
        /// </summary>	
        /// <param name="x">First object to be compared</param>	
        /// <param name="y">Second object to be compared</param>	
        /// <returns>The result of the comparison. "0" if equal, negative if 'x' is less than 'y' and positive if 'x' is greater than 'y'</returns>	
        public int Compare(Object x, Object y)
        {
            // The list view calls this with its items; the casts route the call to the typed
            // overload.
            return Compare((ListViewItem)x, (ListViewItem)y);
        }

        /// <summary>
        /// Tries to read both cells as dates first, so a date column sorts chronologically. If
        /// either cell fails to convert, it compares the raw texts case-insensitively instead, so
        /// abc comes before ABD.
        /// </summary>
        public int Compare(ListViewItem x, ListViewItem y)
        {
            int compareResult;

            try
            {
                DateTime xDate = Convert.ToDateTime(x.SubItems[m_nColumnToSort].Text);
                DateTime yDate = Convert.ToDateTime(y.SubItems[m_nColumnToSort].Text);
                compareResult = m_oObjectCompare.Compare(xDate, yDate);
            }
            catch
            {
                compareResult = m_oObjectCompare.Compare(x.SubItems[m_nColumnToSort].Text, y.SubItems[m_nColumnToSort].Text);
            }

            // Calculate correct return value based on object comparison
            if (m_eSortOrder == SortOrder.Descending)
            {
                // Descending sort is selected, return negative result of compare operation
                compareResult = (0 - compareResult);
            }
            else if (m_eSortOrder == SortOrder.None)
            {
                // With Order None, every pair compares as equal, so Sort imposes no order.
                compareResult = 0;
            }

            return compareResult;
        }

        /// <summary>
        /// Gets or sets the number of the column to which to apply the sorting operation (Defaults to '0').
        /// </summary>
        public int SortColumn
        {
            set
            {
                m_nColumnToSort = value;
            }
            get
            {
                return m_nColumnToSort;
            }
        }

        /// <summary>
        /// Gets or sets the order of sorting to apply (for example, 'Ascending' or 'Descending').
        /// </summary>
        public SortOrder Order
        {
            set
            {
                m_eSortOrder = value;
            }
            get
            {
                return m_eSortOrder;
            }
        }
    }
}
