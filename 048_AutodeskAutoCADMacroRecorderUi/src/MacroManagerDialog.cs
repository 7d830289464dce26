/*
 * Provides a modal WPF window for managing recorded action macros: it lists macro names, keeps
 * that list in step with macro-collection events, and offers copy, rename, modify, delete and
 * legacy import. The toolbar buttons hold the only implementation of each action. Context menu
 * items, F2 and Delete raise the matching button's Click event, and UpdateControls sets which
 * buttons are enabled from the selection count. Renaming happens in place: StartEdit swaps a list
 * item's TextBlock for a TextBox, EndEdit swaps it back, and m_ListBoxItemContent marks an edit in
 * progress. Legacy import picks .actm files, maps each to an .actmx destination, converts them on
 * background tasks with bounded parallelism, then loads the results.
 */
using System;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Linq;
using System.Collections;
using System.Reflection;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.AutoCAD.MacroRecorder;

using DrawingX = System.Drawing;
using WindowsX = System.Windows;
using WindowsX_Media = System.Windows.Media;
using WindowsX_Input = System.Windows.Input;
using WindowsX_Interop = System.Windows.Interop;
using WindowsX_Controls = System.Windows.Controls;
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Windows.Input;
using SysWinForms = System.Windows.Forms;
using AcWinForm = Autodesk.AutoCAD.Windows;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public partial class MacroManagerDialog : System.Windows.Window
    {
        /// <summary>
        /// Win32 window-style accessors used in OnLoaded to clear the caption bar's minimize and
        /// maximize bits; GWL_STYLE selects the style word.
        /// </summary>
        [DllImport("User32", EntryPoint="SetWindowLong")] static extern int SetWindowLong(nint hWnd, int nIndex, int dwNewLong);
        [DllImport("User32", EntryPoint="GetWindowLong")] static extern int GetWindowLong(nint hWnd, int nIndex);
        private const int GWL_STYLE = -16;
        private const int WS_MINIMIZEBOX = 0x00020000;
        private const int WS_MAXIMIZEBOX = 0x00010000;
        /// <summary>
        /// Fixed width, in device-independent units, given to the in-place rename TextBox; its
        /// MinWidth is set to the same value.
        /// </summary>
        private const double TextBoxWidth = 120.0;
        /// <summary>
        /// Macro names stored as strings. The add and rename helpers keep them in case-insensitive
        /// ordinal order, and every lookup here matches items by name.
        /// </summary>
        ObservableCollection<object> m_macros = new ObservableCollection<object>();
        Autodesk.AutoCAD.Internal.Forms.HelpProvider m_helpProvider;

        // Last item clicked, used to start a rename when the selected item is clicked again
        object m_ListBoxItemContent = null;
        /// <summary>
        /// Time and TextBlock of the previous left mouse-up. OnMouseUp compares against them to
        /// tell a slow second click, which starts a rename, from a double click; both are updated
        /// on every left mouse-up.
        /// </summary>
        System.DateTime m_lastClick = System.DateTime.MinValue;
        TextBlock? m_lastItem = null;
        /// <summary>
        /// Static guard set while TrimItemsAndSetTooltip forces a layout pass, so layout-triggered
        /// scroll or size events do not re-enter the trimming loop.
        /// </summary>
        static bool bInUpdateLayout = false;

        // Progress dialog for when loading .actm files
        private ProgressDialog? m_progressDialog;

        /// <summary>
        /// Builds the window, attaches its context menu and fills m_macros before the window is
        /// shown; the event subscription that keeps the list current is only made later in
        /// OnLoaded.
        /// </summary>
        public MacroManagerDialog()
        {
            // InitializeComponent must run first, because the context menu and the name list are
            // attached to controls it creates.
            InitializeComponent();
            InitializeContextMenu();

            // Populate the macro list
            BuildMacroList();

            // Set up the context sensitive help provider
            m_helpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            m_helpProvider.HelpTopic = "MacroManagerDialog";
        }
        /// <summary>
        /// Shows the window modally, owned by the application's main window; the call returns after
        /// the window closes.
        /// </summary>
        public void ShowModalDialog()
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowModalWindow(
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle, this, false);
        }
        /// <summary>
        /// Creates a fresh dialog on each call, so the list is rebuilt from the current macro names
        /// every time it opens.
        /// </summary>
        public static void ManageActionMacros()
        {
            // Open the settings dialog
            MacroManagerDialog dlg = new MacroManagerDialog();
            dlg.ShowModalDialog();
        }

        /* ---- Helper Methods ---- */
        public ObservableCollection<object> Macros
        {
            get { return m_macros; }
        }
        int SelectedCount
        {
            get
            {
                return m_list.SelectedItems.Count;
            }
        }
        /// <summary>
        /// Builds a new list on each access by looking up every selected list item by its name. An
        /// entry is null when GetMacro fails, and callers that run with one selection read index 0
        /// directly.
        /// </summary>
        IList<IMacroNode> SelectedMacros
        {
            get
            {
                List<IMacroNode> macros = new List<IMacroNode>();
                foreach (var item in m_list.SelectedItems)
                {
                    macros.Add(GetMacro(item.ToString()));
                }
                return macros;
            }
        }

        // Gets the IMacroNode associated with the given name.
        IMacroNode GetMacro(string name)
        {
            // Empty names fail verification and yield null instead of querying the macro
            // collection.
            if (!DebugUtil.Verify(!string.IsNullOrEmpty(name)))
                return null;

            // The macro is resolved through the recorder service on each call rather than cached,
            // so it reflects the collection as it stands now.
            IRecorderServices uiServices = RecorderServices.Instance();
            return uiServices.Macros.GetMacro(name, true);
        }
        /// <summary>
        /// Derives button states from the selection: copy, rename and modify need exactly one
        /// selected macro, and delete needs at least one. The context menu and shortcut keys read
        /// these IsEnabled values, so this is the one place that gates every action.
        /// </summary>
        void UpdateControls()
        {
            // Update controls (buttons)
            m_copy.IsEnabled = 1 == SelectedCount;
            m_rename.IsEnabled = 1 == SelectedCount;
            m_modify.IsEnabled = 1 == SelectedCount;
            m_delete.IsEnabled = SelectedCount > 0;

            // The description shows only for a single selection; with none or several selected, it
            // is cleared.
            if (1 != SelectedCount)
                m_description.Text = "";
            else
                m_description.Text = SelectedMacros[0].MacroDescription;

            // With no macros, the list is hidden and the instruction text is shown in its place.
            if (m_macros.Count > 0)
            {
                m_list.Visibility = Visibility.Visible;
                m_instruction.Visibility = Visibility.Hidden;
            }
            else
            {
                m_list.Visibility = Visibility.Hidden;
                m_instruction.Visibility = Visibility.Visible;
            }
        }

        /// <summary>
        /// For each realized list item, measures its TextBlock untrimmed and turns on word ellipsis
        /// plus a full-name tooltip when the text would not fit. Items without a generated
        /// container return null and are skipped, which is why this runs again on scroll and size
        /// changes.
        /// </summary>
        private void TrimItemsAndSetTooltip()
        {
            if (bInUpdateLayout)
                return;

            for (int i = 0; i < m_list.Items.Count; ++i)
            {
                if (m_list.ItemContainerGenerator.ContainerFromIndex(i) is ListBoxItem item)
                {
                    TextBlock? textBlock = FindVisualChild<TextBlock>(item);
                    if (textBlock != null)
                    {
                        // Trimming is reset first so ActualWidth reflects the full text, not the
                        // width of an already-trimmed string.
                        textBlock.TextTrimming = TextTrimming.None;

                        // prevent recursive calls to OnSettingChanged handler due to item update
                        bInUpdateLayout = true;
                        textBlock.UpdateLayout();
                        bInUpdateLayout = false;

                        // The 2-unit margin treats text that nearly fills the item as overflowing;
                        // for example, an item 200 wide trims text measuring 198 or more.
                        if (textBlock.ActualWidth >= (item.ActualWidth - 2))
                        {
                            textBlock.TextTrimming = TextTrimming.WordEllipsis;
                            textBlock.ToolTip = textBlock.Text;
                        }
                        else
                            textBlock.ToolTip = null;
                    }
                }
            }
        }

        /* ---- Context Menu Helper Methods ---- */
        void InitializeContextMenu()
        {
            // Builds the list's context menu from four resource entries; the order they are added
            // is the order they are shown.
            ContextMenu contextMenu = new ContextMenu();

            contextMenu.Items.Clear();
            contextMenu.Items.Add(CreateMenuItem("itemCopy"));
            contextMenu.Items.Add(CreateMenuItem("itemRename"));
            contextMenu.Items.Add(CreateMenuItem("itemModify"));
            contextMenu.Items.Add(CreateMenuItem("itemDelete"));

            // The handlers sit on the menu itself, so a Click from any item bubbles to
            // OnMenuItemClicked, and OnContextMenuOpened runs each time the menu opens.
            contextMenu.AddHandler(MenuItem.ClickEvent, new RoutedEventHandler(OnMenuItemClicked));
            contextMenu.AddHandler(ContextMenu.OpenedEvent, new RoutedEventHandler(OnContextMenuOpened));

            m_list.ContextMenu = contextMenu;
        }
        /// <summary>
        /// Copies Header, Tag and IsCheckable from the MenuItem stored under resourceKey into a new
        /// MenuItem, since a WPF element instance can have only one parent. Returns null when the
        /// resource is missing.
        /// </summary>
        System.Windows.Controls.MenuItem CreateMenuItem(string resourceKey)
        {
            System.Windows.Controls.MenuItem? refMenuItem = (System.Windows.Controls.MenuItem)Module.Resources[resourceKey];
            if (!DebugUtil.Verify(refMenuItem != null))
                return null;

            // Don't share (clone) the menu items, create new ones.
            System.Windows.Controls.MenuItem menuItem = new System.Windows.Controls.MenuItem();
            menuItem.Header = refMenuItem.Header;
            menuItem.Tag = refMenuItem.Tag;
            menuItem.IsCheckable = refMenuItem.IsCheckable;

            return menuItem;
        }
        private void OnMenuItemClicked(object sender, RoutedEventArgs args)
        {
            // OriginalSource is the item that was clicked, because the handler is attached to the
            // menu rather than to each item.
            System.Windows.Controls.MenuItem? menuItem = args.OriginalSource as System.Windows.Controls.MenuItem;
            if (null == menuItem)
                return;

            // The Tag copied from the resource decides the action; a Tag outside the four handled
            // strings does nothing.
            string? action = menuItem.Tag.ToString();

            // Each action raises the matching button's Click event, so the button handlers hold
            // the only implementation of each action.
            if ("Copy" == action)
                m_copy.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, this));
            else if ("Rename" == action)
                m_rename.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, this));
            else if ("Modify" == action)
                m_modify.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, this));
            else if ("Delete" == action)
                m_delete.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, this));
        }

        private void OnContextMenuOpened(object sender, RoutedEventArgs args)
        {
            // Gray out the context menu items based on the selection state.
            ContextMenu? contextMenu = sender as ContextMenu;
            if (null == contextMenu)
                return;

            // Each item copies the IsEnabled value of its matching button, which UpdateControls
            // keeps in step with the selection.
            for (int i = 0; i < contextMenu.Items.Count; ++i)
            {
                System.Windows.Controls.MenuItem? menuItem = contextMenu.Items[i] as System.Windows.Controls.MenuItem;
                if (null == menuItem)
                    continue;

                string? action = menuItem.Tag.ToString();

                if ("Copy" == action)
                    menuItem.IsEnabled = m_copy.IsEnabled;
                else if ("Rename" == action)
                    menuItem.IsEnabled = m_rename.IsEnabled;
                else if ("Modify" == action)
                    menuItem.IsEnabled = m_modify.IsEnabled;
                else if ("Delete" == action)
                    menuItem.IsEnabled = m_delete.IsEnabled;
            }
        }

        /* ---- Window Message Handlers ---- */
        private void OnLoaded(object sender, EventArgs args)
        {
            // Listen for internal events so that the controls can stay in sync.
            UiServices.Instance().MacroNameCollectionChanged += new MacroNameCollectionEventHandler(OnMacroCollectionChanged);

            // Disable the minimize and maximize boxes in the caption bar.
            WindowsX_Interop.WindowInteropHelper helper = new WindowsX_Interop.WindowInteropHelper(this);
            // The native handle exists by the time Loaded fires, which is why the style change is
            // made here and not in the constructor.
            IntPtr hWnd = helper.Handle;
            // Reads the current style word, clears the minimize and maximize bits, and writes it
            // back, leaving every other style bit unchanged.
            int windowStyle = GetWindowLong(hWnd, GWL_STYLE);
            windowStyle = windowStyle & ~(WS_MINIMIZEBOX);
            windowStyle = windowStyle & ~(WS_MAXIMIZEBOX);
            SetWindowLong(hWnd, GWL_STYLE, windowStyle);

            // Set control states
            UpdateControls();

            // The message is shown only when the system variable reads as a short equal to 0. It
            // is then set to 1, so later openings skip the message.
            object? ACTMXPROMPT = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("*ACTMXPROMPT");
            if (ACTMXPROMPT is short && 0 == ((short)ACTMXPROMPT))
            {
                WindowsX.MessageBox.Show(LocalResources.ACTMX_PROMT_MSG, LocalResources.ACTMX_PROMT_LABLE, MessageBoxButton.OK, MessageBoxImage.Information);
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("*ACTMXPROMPT", 1);
            }
        }
        private void OnUnloaded(object sender, EventArgs args)
        {
            // Removing a freshly built delegate works because delegates compare equal by target
            // and method; this undoes the subscription made in OnLoaded.
            UiServices.Instance().MacroNameCollectionChanged -= new MacroNameCollectionEventHandler(OnMacroCollectionChanged);
        }
        /// <summary>
        /// Window-level shortcuts: F1 opens help, F2 and Delete reuse the buttons' Click paths only
        /// when those buttons are enabled, and Escape closes the window. Each handled key is marked
        /// so it goes no further.
        /// </summary>
        private void OnKeyDown(object sender, System.Windows.Input.KeyEventArgs args)
        {
            switch (args.Key)
            {
                case Key.F1:
                    args.Handled = true;

                    // Launch help
                    m_helpProvider.InvokeHelp();
                    break;

                case Key.F2:
                    // Rename action mrco only if Rename button is enabled.
                    args.Handled = true;

                    if (m_rename.IsEnabled)
                        m_rename.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, this));
                    break;

                case Key.Delete:
                    // Delete action mrco only if Delete button is enabled.
                    args.Handled = true;
                    if (m_delete.IsEnabled)
                        m_delete.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, this));
                    break;

                case Key.Escape:
                    args.Handled = true;
                    Close();
                    break;
            }
        }
        /// <summary>
        /// Starts an in-place rename when the single selected item's text is clicked again after
        /// more than the system double-click time. A click on anything other than a TextBlock while
        /// an edit is open commits that edit.
        /// </summary>
        private void OnMouseUp(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // only care left button
            if (System.Windows.Input.MouseButton.Left != e.ChangedButton)
                return;

            DateTime now = DateTime.Now;
            TextBlock? item = e.OriginalSource as TextBlock;

            try
            {
                if (null == item)
                {
                    if (m_ListBoxItemContent != null)
                        EndEdit(true);

                    return;
                }
                // The click must land on the same TextBlock as the previous one, with exactly one
                // item selected; the first click on an item only records it.
                if (SelectedCount != 1 || item != m_lastItem)
                    return;

                // a double click does not start a rename, only a slower second click does
                TimeSpan ts = now - m_lastClick;
                // Example: with a 500 ms double-click time, a second click 300 ms after the first
                // is left to double-click handling, while one 800 ms after it starts the rename.
                if (ts.TotalMilliseconds <= SysWinForms.SystemInformation.DoubleClickTime)
                    return;

                StartEdit();
            }
            finally
            {
                // Runs on every left mouse-up, including the early returns, so the next click is
                // always compared with this one.
                m_lastItem = item;
                m_lastClick = now;
            }

        }
        private void OnScrollChanged(object sender, WindowsX_Controls.ScrollChangedEventArgs args)
        {
            TrimItemsAndSetTooltip();
        }
        private void OnSizeChanged(object sender, System.Windows.SizeChangedEventArgs args)
        {
            TrimItemsAndSetTooltip();
        }
        void OnSelectionChanged(object sender, EventArgs e)
        {
            UpdateControls();
        }

        /* ---- Macro Collection Modified Methods ---- */
        void OnMacroCollectionChanged(object senderNode, MacroProxyModifiedEventArgs ea)
        {
            // Applies one collection change to the local name list according to the event kind,
            // then refreshes the buttons; event kinds not listed here only trigger the refresh.
            if (!DebugUtil.Verify(ea != null))
                return;

            switch (ea.Id)
            {
                case MacroProxyModifiedEventArgs.EventId.macroDataChanged:
                    // A data change rebuilds the whole list, while the other kinds patch a single
                    // entry and move the selection to it.
                    BuildMacroList();
                    break;

                case MacroProxyModifiedEventArgs.EventId.macroFileUnloaded:
                    RemoveMacroFromList(ea.Proxy.Name);
                    break;

                case MacroProxyModifiedEventArgs.EventId.macroNameChanged:
                    RenameMacroInList(ea.OriginalMacroName, ea.Proxy.Name);
                    break;

                case MacroProxyModifiedEventArgs.EventId.macroFileSaved:
                    AddMacroToList(ea.Proxy.Name);
                    break;
            }

            // Set control states
            UpdateControls();
        }
        /// <summary>
        /// Clears and refills the list in the order the recorder service returns the names; the
        /// selection and scroll position are not restored.
        /// </summary>
        void BuildMacroList()
        {
            m_macros.Clear();
            foreach (string name in UiServices.Instance().RecorderServices.Macros.MacroNames)
            {
                m_macros.Add(name);
            }
        }
        /// <summary>
        /// Inserts the name before the first existing name that sorts after it, compared ordinally
        /// ignoring case, then selects it and scrolls to it. Example: adding "Beta" to [alpha,
        /// gamma] inserts at index 1; a name sorting after all others is appended. Empty names and
        /// names already listed are rejected.
        /// </summary>
        void AddMacroToList(string name)
        {
            if (!DebugUtil.Verify(!string.IsNullOrEmpty(name)))
                return;
            if (!DebugUtil.Verify(!m_macros.Contains(name)))
                return;

            // Insert new item in alphabetical order
            bool bInserted = false;
            for (int i = 0; i < m_macros.Count; ++i)
            {
                if (string.Compare(name, m_macros[i].ToString(), StringComparison.OrdinalIgnoreCase) < 0)
                {
                    m_macros.Insert(i, name);
                    bInserted = true;
                    break;
                }
            }

            // If we didn't insert it then it goes on the end.
            if (!bInserted)
                m_macros.Add(name);

            // Now select the new item.
            int j = m_macros.IndexOf(name);
            m_list.SelectedIndex = j;
            m_list.ScrollIntoView(m_list.SelectedItem);
        }
        /// <summary>
        /// Removes the name and keeps the selection at the same position, or on the new last item
        /// when the last one was removed. Example: removing index 2 from three items leaves two, so
        /// index 1 is selected; removing the only item leaves nothing to select.
        /// </summary>
        void RemoveMacroFromList(string name)
        {
            if (!DebugUtil.Verify(!string.IsNullOrEmpty(name)))
                return;
            if (!DebugUtil.Verify(m_macros.Contains(name)))
                return;

            // Remove the macro and figure out which to select next.
            int j = m_macros.IndexOf(name);
            m_macros.RemoveAt(j);

            // Select either the same item that was previously in the same index or
            // the last item in the list if the very last item was removed.
            if (m_macros.Count > 0)
            {
                if (j < m_macros.Count)
                    m_list.SelectedIndex = j;
                else
                    m_list.SelectedIndex = j - 1;
                m_list.ScrollIntoView(m_list.SelectedItem);
            }
        }

        /// <summary>
        /// Moves the renamed entry to its sorted place and overwrites it with the new name. A
        /// case-only change returns early without touching the list, and the new name must not
        /// already be listed.
        /// </summary>
        void RenameMacroInList(string oldName, string newName)
        {
            if (!DebugUtil.Verify(!string.IsNullOrEmpty(oldName)))
                return;
            if (!DebugUtil.Verify(!string.IsNullOrEmpty(newName)))
                return;

            if (string.Compare(oldName, newName, StringComparison.OrdinalIgnoreCase) == 0)
                return;
            if (!DebugUtil.Verify(m_macros.Contains(oldName)))
                return;
            if (!DebugUtil.Verify(!m_macros.Contains(newName)))
                return;

            // Remove old item and add new item.
            int iOld = m_macros.IndexOf(oldName);
            int iNew = 0;
            // Finds the insertion index while the old name is still in the list, so an index past
            // the old position is one too high once the old entry is taken out.
            for (iNew = 0; iNew < m_macros.Count; ++iNew)
            {
                if (string.Compare(newName, m_macros[iNew].ToString(), StringComparison.OrdinalIgnoreCase) < 0)
                    break;
            }

            // If adding to the same list, we need to adjust for
            // same list item compensation.
            if (iNew > iOld)
                --iNew;

            // Now we figure out how to reorder the list.
            if (iOld != iNew)
                m_macros.Move(iOld, iNew);
            // Worked example: renaming b to cc in [a, b, c, d] finds iNew 3, which is adjusted to
            // 2. Move(1, 2) gives [a, c, b, d], and this assignment turns it into [a, c, cc, d].
            m_macros[iNew] = newName;

            m_list.SelectedIndex = iNew;
            m_list.ScrollIntoView(m_list.SelectedItem);
        }

        #region -------------------------  Command Buttons ------------------------


        /* ---- Button Click Methods ---- */

        private void OnHelp(object sender, EventArgs e)
        {
            m_helpProvider.InvokeHelp();
        }
        private void OnClose(object sender, EventArgs e)
        {
            Close();
        }
        private void OnOptions(object sender, EventArgs e)
        {
            // Display options dialog
            Autodesk.AutoCAD.Internal.Utils.InvokeOptionsDialog("0", false, 7344, true);
        }

        // Returns ACTRECPATH system value.
        private static string? GetMacroDefaultPath()
        {
            // Returns null when the system variable does not read as a string.
            return Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("ACTRECPATH") as string;
        }

        // Open file dialog to select ACTM files.
        private List<string> GetSelectedACTMFiles()
        {
            // Allows several files to be picked and requires each one to exist at selection time.
            AcWinForm.OpenFileDialog.OpenFileDialogFlags openFileDialogFlags
                = AcWinForm.OpenFileDialog.OpenFileDialogFlags.NavigateToUrls |
                  AcWinForm.OpenFileDialog.OpenFileDialogFlags.AllowMultiple |
                  AcWinForm.OpenFileDialog.OpenFileDialogFlags.FileMustExist;

            string? macroDefaultPath = GetMacroDefaultPath();
            if (!macroDefaultPath.EndsWith("\\", StringComparison.Ordinal))
                macroDefaultPath += "\\";

            AcWinForm.OpenFileDialog openFileDialog = new AcWinForm.OpenFileDialog(
                                                            LocalResources.SELECT_ACTMX_DIALOG_TITLE,
                                                            macroDefaultPath,
                                                            "actm",
                                                            LocalResources.SELECT_ACTMX_DIALOG_TITLE,
                                                            openFileDialogFlags);
            // Cancelling the dialog returns an empty list, which OnLoadLegacyMacro treats as
            // nothing to do.
            if (SysWinForms.DialogResult.OK != openFileDialog.ShowDialog())
                return new List<string>();


            List<string> actmFilePaths = new List<string>();
            List<string> filePaths = openFileDialog.GetFilenames().ToList();
            foreach (string filePath in filePaths)
            {
                // Files that no longer exist are reported with one message each and dropped.
                if (!File.Exists(filePath))
                {
                    WindowsX.MessageBox.Show(string.Format(LocalResources.ACTM_MIGRATE_SELECT_FILE_NOT_EXIST, filePath), "AutoCAD Message", MessageBoxButton.OK, MessageBoxImage.Warning);
                    continue;
                }

                IRecorderServices uiServices = RecorderServices.Instance();
                // The file name without its extension is validated as a macro name. A name already
                // in use is still accepted because BuildACTMToACTMXMapping settles that conflict;
                // any other failing status is reported and the file is dropped.
                MacroNameStatus macroNameStatus = uiServices.Macros.ValidateMacroName(Path.GetFileNameWithoutExtension(filePath));
                if (macroNameStatus == MacroNameStatus.Valid || macroNameStatus == MacroNameStatus.NameAlreadyInUse)
                    actmFilePaths.Add(filePath);
                else
                    WindowsX.MessageBox.Show(string.Format(LocalResources.ACTM_MIGRATE_SELECTED_FILENAME_INVAILD, filePath), "AutoCAD Message", MessageBoxButton.OK, MessageBoxImage.Warning);
            }

            return actmFilePaths;
        }

        // Returns a source path-to-destination path mapping for the action recorder legacy .actm files.
        private Dictionary<string, string> BuildACTMToACTMXMapping(List<string> actmFilePaths, string macroDefaultPath)
        {
            // Maps each source to the macro folder joined with its name plus .actmx. When that
            // file exists, the conflict dialog chooses replace, keep both or skip. Once its
            // apply-to-all option is chosen, the last decision is reused for every later conflict
            // without asking. Skipped sources are absent from the result.
            Dictionary<string, string> mToNMapping = new Dictionary<string, string>();

            IRecorderServices uiServices = RecorderServices.Instance();
            // Starts as Skip, but is only read after the dialog has set it or apply-to-all has
            // carried an earlier choice forward.
            NameConflictDialog.ConflictAction conflictAction = NameConflictDialog.ConflictAction.Skip;
            bool bApplyToAll = false;
            foreach (string srcPath in actmFilePaths)
            {
                string actmXName = Path.GetFileNameWithoutExtension(srcPath);
                string dstPath = Path.Combine(macroDefaultPath, actmXName + ".actmx");
                if (File.Exists(dstPath))
                {
                    if (!bApplyToAll)
                    {
                        // Open conflict dialog, let users select what to do.
                        using (NameConflictDialog conflictDialog = new NameConflictDialog())
                        {
                            conflictDialog.setConfictInfo(actmXName, macroDefaultPath);
                            conflictDialog.ShowDialog();

                            conflictAction = conflictDialog.GetResult;
                            bApplyToAll = conflictDialog.ApplyToAll;
                        }
                    }

                    // Replace removes the existing macro by name and keeps the original
                    // destination path, so the conversion writes over it.
                    if (NameConflictDialog.ConflictAction.Replace == conflictAction)        // Replace existing macro
                        uiServices.Macros.RemoveMacro(Path.GetFileNameWithoutExtension(dstPath), true);
                    else if (NameConflictDialog.ConflictAction.KeepBoth == conflictAction) // Keep existing macro and translate .actm to .actm*
                    {
                        // Tries name_copy.actmx, then name_copy(2).actmx, name_copy(3).actmx and
                        // so on until no file exists; an n of 1 adds no number.
                        int n = 1;
                        while (true)
                        {
                            string sn = n == 1 ? "" : $"({n})";
                            string recoName = actmXName + "_copy" + sn + ".actmx";
                            dstPath = Path.Combine(macroDefaultPath, recoName);

                            if (!File.Exists(dstPath))      // Found an available file name.
                                break;

                            ++n;
                        }
                    }
                    else if (NameConflictDialog.ConflictAction.Skip == conflictAction)     // Skip this one
                        continue;
                }

                // Sources without a conflict, and conflicts resolved by replace or keep both, are
                // mapped here.
                mToNMapping.Add(srcPath, dstPath);
            }

            return mToNMapping;
        }

        // Translate legacy .actm files from src files (paths) to dst files.
        private async Task TranslateACTMFilesToACTMX(List<string> paths, List<string> translatedRECOFiles)
        {
            // Converts every mapped source on background tasks and collects the destinations that
            // converted successfully; translatedRECOFiles is filled by those tasks and is the
            // caller's result.
            Dictionary<string, string> mToACTMXFileMapping = BuildACTMToACTMXMapping(paths, GetMacroDefaultPath());

            int cpuCores = Environment.ProcessorCount;
            // Uses half the logical processors, but at least one: 8 gives 4, while 1 gives 0,
            // which is raised to 1.
            int maxParallelism = Math.Max(cpuCores / 2, 1);

            var semaphore = new SemaphoreSlim(maxParallelism);
            var tasks = new List<Task>();
            var failedPaths = new System.Collections.Concurrent.ConcurrentBag<string>();

            foreach (var path in mToACTMXFileMapping)
            {
                // The loop waits for a free slot before starting each task, so at most
                // maxParallelism conversions run at once. Each task releases its slot in finally,
                // even when it throws.
                await semaphore.WaitAsync();
                var task = Task.Run(() =>
                {
                    try
                    {
                        if (SeldaNorUtil.RunBFMigrator(path.Key, path.Value))
                        {
                            // Tasks finish concurrently, so adds to the shared list are locked;
                            // the list ends up in completion order, not input order.
                            lock (translatedRECOFiles)
                            {
                                translatedRECOFiles.Add(path.Value);
                            }
                        }
                        else
                            failedPaths.Add("-" + Path.GetFileName(path.Key));
                    }
                    catch
                    {
                        // An exception is recorded the same way as a false result, so one bad file
                        // does not fault the whole batch.
                        failedPaths.Add("-" + Path.GetFileName(path.Key));
                    }
                    finally
                    {
                        semaphore.Release();
                    }
                });
                tasks.Add(task);
                // The progress step is taken as each task is queued, once per mapped file.
                m_progressDialog?.completeOne();
            }

            // Waits for the conversions still running after the last task was queued.
            await Task.WhenAll(tasks);

            // Failures are reported once, after all tasks end, as a count followed by one "-name"
            // line per failed file.
            if (failedPaths.Count > 0)
            {
                WindowsX.MessageBox.Show(
                    string.Format(LocalResources.ACTM_MIGRATE_FAILED_MSG, failedPaths.Count) + "\n" + string.Join("\n", failedPaths),
                    "AutoCAD Message",
                    MessageBoxButton.OK,
                    MessageBoxImage.Error);
            }
        }

        // Load .actmx macros.
        private void LoadACTMXFiles(List<string> recoFiles)
        {
            // Loads each converted file and fires a data-changed collection event after each load;
            // a file that throws is passed over and the rest still load.
            IRecorderServices uiServices = RecorderServices.Instance();
            foreach (string recoFile in recoFiles)
            {
                try
                {
                    uiServices.Macros.LoadMacro(recoFile);
                    uiServices.Macros.FireMacroCollectionModified(uiServices.Macros, new MacroProxyModifiedEventArgs(null, MacroProxyModifiedEventArgs.EventId.macroDataChanged));
                }
                catch
                {
                }
            }
        }

        // Migrate .actm macro to .actmx (migrated action recorder format).
        // Select multiple .actm files from legacy macro folder, translate to .actmx, load .actmx to macro manager.
        private async void OnLoadLegacyMacro(object sender, EventArgs e)
        {
            // Runs on the UI thread and awaits the conversion, so the window keeps processing
            // messages but stays disabled, with a wait cursor, until the import ends.
            List<string> paths = GetSelectedACTMFiles();
            if (paths.Count == 0)
                return;

            var data = new Dictionary<string, string> { { "Action Recoder data format", ".actm" } };
            Autodesk.AutoCAD.Internal.ADPUtil.logData("WayPoint.ActionRecoder", data);
            m_progressDialog = new ProgressDialog();
            m_progressDialog.ShowNonBlocking();
            // One step per selected file for conversion, plus one final step for loading.
            m_progressDialog.setProgressRange(paths.Count + 1);

            // Force the managed UI services to initialize
            IRecorderServices uiServices = RecorderServices.Instance();

            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;
            IsEnabled = false;

            try
            {
                // Translate all .actm files selected from file dialog to .actmx, put translated files in 'translatedACTMXFiles' list.
                List<string> translatedACTMXFiles = new List<string>();
                await TranslateACTMFilesToACTMX(paths, translatedACTMXFiles);

                // Load .actmx files to macro manager
                LoadACTMXFiles(translatedACTMXFiles);
                // This final progress step marks loading as done; it is not reached if conversion
                // or loading throws.
                m_progressDialog.completeOne();
            }
            finally
            {
                // Runs on success or failure. It closes the progress dialog, clears the field so
                // later conversions see no dialog, restores the cursor and re-enables the window,
                // then fires a reset state change.
                m_progressDialog.CloseNonBlocking();
                m_progressDialog = null;
                System.Windows.Input.Mouse.OverrideCursor = null;
                IsEnabled = true;

                UiServices.Instance().FireStateChanged(StateChangeEvent.Reset);
            }
        }

        /// <summary>
        /// Clones the selected macro, opens the clone in the edit dialog, and removes the clone
        /// again if that dialog is cancelled. The button is enabled only with one selection, so
        /// index 0 exists.
        /// </summary>
        private void OnCopy(object sender, EventArgs e)
        {
            // Cannot clone a null macro.
            IMacroNode macro = SelectedMacros[0];
            if (!DebugUtil.Verify(macro != null))
                return;

            m_list.ScrollIntoView(m_list.SelectedItem);

            // Make a copy of the original action macro
            IRecorderServices uiServices = RecorderServices.Instance();
            IMacroNode cloneMacro = uiServices.Macros.CloneMacro(macro);

            // Put up the modifiable dialog
            ActionMacroDialog dlg = new ActionMacroDialog(cloneMacro);
            ActionMacroDialogResult result = dlg.ShowModalDialog(this);

            // Delete the macro if the user selected Cancel.
            if (ActionMacroDialogResult.CancelMacro == result)
                uiServices.Macros.RemoveMacro(cloneMacro.Name, true);

            // The reset state change is fired after the dialog closes, whether or not it was
            // cancelled.
            UiServices.Instance().FireStateChanged(StateChangeEvent.Reset);
        }
        private void OnRename(object sender, EventArgs e)
        {
            StartEdit();
        }
        /// <summary>
        /// Depth-first search of the visual tree: each child is tested, then its own subtree,
        /// before the next sibling, so the first match in that order is returned. Returns null when
        /// nothing matches.
        /// </summary>
        T? FindVisualChild<T>(DependencyObject obj) where T : DependencyObject
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(obj); i++)
            {
                DependencyObject? child = VisualTreeHelper.GetChild(obj, i);
                if (child != null && child is T)
                {
                    return (T?)child;
                }
                else
                {
                    T? childOfChild = FindVisualChild<T>(child);
                    if (childOfChild != null)
                        return childOfChild;
                }
            }
            return null;
        }

        /// <summary>
        /// Swaps the selected item's TextBlock for a TextBox holding the macro name.
        /// m_ListBoxItemContent keeps the TextBlock for EndEdit and, while it is set, blocks a
        /// second edit from starting.
        /// </summary>
        void StartEdit()
        {
            if (m_ListBoxItemContent != null)
                return;

            if (!DebugUtil.Verify(SelectedCount == 1)) return;

            ListBoxItem? item = m_list.ItemContainerGenerator.ContainerFromIndex(m_list.SelectedIndex) as ListBoxItem;
            if (!DebugUtil.Verify(item != null))
                return;

            ContentPresenter? cpControl = FindVisualChild<ContentPresenter>(item);
            if (!DebugUtil.Verify(cpControl != null))
                return;

            TextBlock? tbContent = FindVisualChild<TextBlock>(item);
            if (!DebugUtil.Verify(tbContent != null))
                return;

            // Stored before the presenter's content is replaced, because EndEdit puts this same
            // TextBlock back.
            m_ListBoxItemContent = tbContent;

            TextBox edit = new TextBox();
            edit.KeyDown += new KeyEventHandler(KeyDownWhenEdit);
            edit.LostFocus += new RoutedEventHandler(LostFocusWhenEdit);
            cpControl.Content = edit;
            edit.Width = edit.MinWidth = TextBoxWidth;
            edit.Text = SelectedMacros[0].Name;
            // All text is selected and the box is focused, so typing replaces the whole name, and
            // focus leaving the box commits through LostFocusWhenEdit.
            edit.SelectAll();
            edit.UpdateLayout();
            edit.Focus();
        }

        /// <summary>
        /// Ends an in-place rename: a bOk of true tries to apply the typed name, and false discards
        /// it. Either way, the TextBlock is put back showing the macro's current name.
        /// </summary>
        void EndEdit(bool bOk)
        {
            if (null == m_ListBoxItemContent)
                return;

            if (!DebugUtil.Verify(SelectedCount == 1)) return;

            ListBoxItem? item = m_list.ItemContainerGenerator.ContainerFromIndex(m_list.SelectedIndex) as ListBoxItem;
            if (!DebugUtil.Verify(item != null))
                return;

            ContentPresenter? cpControl = FindVisualChild<ContentPresenter>(item);
            if (!DebugUtil.Verify(cpControl != null))
                return;

            TextBox? edit = FindVisualChild<TextBox>(item);
            if (!DebugUtil.Verify(edit != null))
                return;

            TextBlock? tbContent = m_ListBoxItemContent as TextBlock;
            // Cleared before RenameMacro runs, so if its message boxes take focus and LostFocus
            // calls EndEdit again, that call returns at once.
            m_ListBoxItemContent = null;

            IMacroNode macro = SelectedMacros[0];
            if (bOk)
                bOk = RenameMacro(macro, edit.Text);
            // Shows the name the macro actually has: the new name after a successful rename, the
            // old one otherwise.
            tbContent.Text = macro.Name;

            edit.KeyDown -= new KeyEventHandler(KeyDownWhenEdit);
            edit.LostFocus -= new RoutedEventHandler(LostFocusWhenEdit);
            cpControl.Content = tbContent;
            // Only a successful rename reselects by name, since the list entry may have moved to a
            // new sorted position.
            if (bOk)
            {
                m_list.SelectedItem = macro.Name;
                m_list.ScrollIntoView(m_list.SelectedItem);
            }
        }

        /// <summary>
        /// Validates and applies a new name, then saves the macro and refreshes the recorder state.
        /// Returns false when nothing was renamed, showing a message for most rejected statuses. A
        /// change in letter case alone counts as unchanged.
        /// </summary>
        bool RenameMacro(IMacroNode? macro, string newName)
        {
            _ = DebugUtil.Verify(macro != null);
            if (macro == null)
                return false;

            // Make sure we have a name first.
            if (string.IsNullOrEmpty(newName))
                return false;

            // Do nothing if the name hasn't changed.
            if (string.Compare(macro.Name, newName, StringComparison.OrdinalIgnoreCase) == 0)
                return false;

            IRecorderServices uiServices = RecorderServices.Instance();
            MacroProxy? proxy = uiServices.Macros.GetProxy(macro);
            _ = DebugUtil.Verify(proxy != null);
            if (proxy == null)
                return false;

            // See if the new name is valid.
            MacroNameStatus status = proxy.ValidateMacroName(newName);
            // Each rejected status shows its own message; ContainsScript and any status not listed
            // reject without one.
            switch (status)
            {
                case MacroNameStatus.ContainsScript:
                    // do nothing
                    return false;

                case MacroNameStatus.ConflictWithCommandName:
                    uiServices.TaskDialogUtilities.ConflictWithCommandName(true, this);
                    return false;

                case MacroNameStatus.ContainsInvalidCharater:
                case MacroNameStatus.TooLong:
                    uiServices.TaskDialogUtilities.InvalidName(true, this, status);
                    return false;

                case MacroNameStatus.ConflictWithOsFileName:
                    uiServices.TaskDialogUtilities.Error(true, this, string.Format(Autodesk.AutoCAD.MacroRecorder.LocalResources.ERROR_FILE_OSRESERVED, newName + MacroManager.MacroFileExt));
                    return false;

                case MacroNameStatus.ConflictWithReadOnlyFile:
                    uiServices.TaskDialogUtilities.Error(true, this, string.Format(Autodesk.AutoCAD.MacroRecorder.LocalResources.ERROR_FILE_READONLY, newName + MacroManager.MacroFileExt));
                    return false;

                case MacroNameStatus.NameAlreadyInUse:
                    // The existing file comes from the macro already holding the name, or from the
                    // default save path for that name when no such macro is loaded.
                    FileInfo existingFile = new FileInfo(uiServices.Macros.GetProxy(newName)?.PathName ?? MacroManager.GetDefaultSavePath(newName));
                    uiServices.TaskDialogUtilities.FileNameAlreadyExists(true, this, existingFile.Name, existingFile.FullName);
                    return false;

                case MacroNameStatus.MacroInPlayback:
                    uiServices.TaskDialogUtilities.Error(true, this, string.Format(LocalResources.ACTMACRO_INPLAYBACK, newName));
                    return false;

                case MacroNameStatus.MacroInRecording:
                    uiServices.TaskDialogUtilities.Error(true, this, string.Format(LocalResources.ACTMACRO_INRECORDING, newName));
                    return false;

                case MacroNameStatus.Valid:
                    break;

                default:
                    return false;
            }

            // Rename
            proxy.Name = newName;

            // Save under the new name
            _ = DebugUtil.Verify(uiServices.Macros.SaveMacro(macro, SaveMacroFlag.AllowOverwrite));

            // Make sure the ActiveMacro field is current.
            UiServices.Instance().SetDisplayState(macro);
            UiServices.Instance().FireStateChanged(StateChangeEvent.Reset);

            return true;
        }

        /// <summary>
        /// Enter commits and Escape cancels the rename. Both are marked handled so they are not
        /// processed again as ordinary keys further up the element tree.
        /// </summary>
        private void KeyDownWhenEdit(object sender, System.Windows.Input.KeyEventArgs args)
        {
            switch (args.Key)
            {
                case Key.Enter:
                    args.Handled = true;
                    EndEdit(true);
                    break;

                case Key.Escape:
                    args.Handled = true;
                    EndEdit(false);
                    break;
            }
        }

        /// <summary>
        /// Leaving the box commits the typed name rather than discarding it.
        /// </summary>
        private void LostFocusWhenEdit(object sender, EventArgs args)
        {
            EndEdit(true);
        }

        /// <summary>
        /// Opens the edit dialog on the selected macro itself. After a close that is not a cancel,
        /// it reselects the macro by its current name and refreshes the buttons and recorder state.
        /// </summary>
        private void OnModify(object sender, EventArgs e)
        {
            // Cannot modify a null macro.
            IMacroNode macro = SelectedMacros[0];
            if (!DebugUtil.Verify(macro != null))
                return;

            m_list.ScrollIntoView(m_list.SelectedItem);

            // Put up the modifiable dialog for the original action macro
            ActionMacroDialog dlg = new ActionMacroDialog(macro, true);
            ActionMacroDialogResult result = dlg.ShowModalDialog(this);

            // Do nothing if the user selected cancel.
            if (ActionMacroDialogResult.CancelMacro == result)
                return;

            m_list.SelectedItem = macro.Name;
            m_list.ScrollIntoView(m_list.SelectedItem);

            // Set control states
            UpdateControls();

            UiServices.Instance().FireStateChanged(StateChangeEvent.Reset);
        }

        /// <summary>
        /// Confirms once, with a single-item or multi-item prompt, then removes each selected macro
        /// by name. Macros that are currently executing are reported and kept; the rest are
        /// removed.
        /// </summary>
        private void OnDelete(object sender, EventArgs e)
        {
            if (SelectedCount == 1)
            {
                m_list.ScrollIntoView(m_list.SelectedItem);
                if (TaskDialogUtil.ConfirmDeletionOfActionMacroChoice.Cancel == RecorderServices.Instance().TaskDialogUtilities.ConfirmDeletionOfActionMacro(
                                    true, SelectedMacros[0].Name, this))
                {
                    return;
                }
            }
            else if (SelectedCount > 1)
            {
                if (TaskDialogUtil.ConfirmDeletionOfActionMacroChoice.Cancel == RecorderServices.Instance().TaskDialogUtilities.ConfirmMultipleDeletion(
                                    true, this))
                {
                    return;
                }
            }

            // Remove all the selected macros.
            IRecorderServices recorderServices = RecorderServices.Instance();
            // SelectedMacros builds its list before the loop starts, so removals that change the
            // list box selection do not disturb this iteration.
            foreach (IMacroNode macroItem in SelectedMacros)
            {
                if (!DebugUtil.Verify(macroItem != null))
                    continue;

                MacroProxy proxy = recorderServices.Macros.GetProxy(macroItem);
                if (proxy.Status == MacroProxy.StatusFlag.Executing)
                {
                    recorderServices.TaskDialogUtilities.Error(true, this, string.Format(LocalResources.ACTMACRO_INPLAYBACK, macroItem.Name));
                    continue;
                }
                recorderServices.Macros.RemoveMacro(macroItem.Name, true);
            }

            UiServices.Instance().FireStateChanged(StateChangeEvent.Reset);
        }
        #endregion
    }
}
