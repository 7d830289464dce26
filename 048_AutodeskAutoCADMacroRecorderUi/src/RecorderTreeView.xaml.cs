using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Data;
using System.Windows.Controls.Primitives;
using System.Collections.ObjectModel;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.AutoCAD.Internal;
using Autodesk.Windows.Themes;
using System.ComponentModel;
using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.Runtime;

using static Autodesk.AutoCAD.MacroRecorderUi.RibbonItemFactory;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// Interaction logic for RecorderTreeView.xaml
    /// </summary>
    public partial class RecorderTreeView : Border
    {
        /// <summary>
        /// While true, OnItemSelected ignores selection events, so selection changes caused by
        /// refreshing the ItemsSource binding are not written back into the display state or
        /// broadcast.
        /// </summary>
        private bool m_updateBinding = false;
        private UiServices m_uiServices = UiServices.Instance();
        private ObservableCollection<IUiNode> m_uiNodes = new ObservableCollection<IUiNode>();
        HelpProvider m_helpProvider;
        /// <summary>
        /// The text block and time of the previous left click. OnMouseUp compares against them to
        /// tell a slow second click, which starts a rename, from a double click.
        /// </summary>
        TextBlock m_lastItem = null;
        DateTime m_lastClick = DateTime.MinValue;

        public RecorderTreeView()
        {
            InitializeComponent();
            // The task dialog flag is raised only around this call and cleared again right after
            // it.
            SafeActivateDefaultMarcoOnLoading();

            m_helpProvider = new HelpProvider();
            m_helpProvider.HelpTopic = "ActionNodeIcons";
        }

        private void SafeActivateDefaultMarcoOnLoading()
        {
            // This flag is true only for the duration of ActivateDefaultMarco, which runs inside
            // the constructor while WPF is still building the control.
            RecorderServices.Instance().TaskDialogUtilities.DuringWPFLayoutUpdating = true;
            RibbonItemFactory.ComboboxItem.ActivateDefaultMarco();
            RecorderServices.Instance().TaskDialogUtilities.DuringWPFLayoutUpdating = false;
        }

        public ObservableCollection<IUiNode> UiNodes { get { return m_uiNodes; } }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            m_uiServices.IsTreePanelExpanded = true;
            // The binding must exist before the Reset event is fired, so the handler below can
            // repopulate m_uiNodes and the tree will show them.
            SetDataBinding();
            m_uiServices.StateChanged += new UiStateChangeEventHandler(UiStates_StateChanged);
            m_uiServices.FireStateChanged(StateChangeEvent.Reset);

            // Switch to the current display state if any.
            // Used when PALETTESET is closed and reopened by user.
            UIDocData docData = UiServices.Instance().GetDocData();
            // The nodes are only non-empty when the Reset handler found a macro. Passing NullState
            // as the old state means SaveStatus does nothing and only the new state is restored.
            if (m_uiNodes.Count != 0 && docData != null)
            {
                // Toggle Show All button state in case it's toggled while PALETTESET is closed
                SwitchMacro(this, new UiStateChangeEventArgs(StateChangeEvent.Reset, docData.DisplayState, UIDisplayState.NullState));
            }

            m_uiServices.TreePanel = this;

            // Disable palette when Action Base Point command is running
            // Enable the palette when it is not.
            if (docData != null && (docData.Mode == RecordingMode.Idle && Autodesk.AutoCAD.Internal.Utils.IsCommandActive("ACTBASEPOINT")))
            {
                IsEnabled = false;
            }
            else
            {
                IsEnabled = true;
            }

            // Listen for colors changes
            ThemeManager.PaletteSettings.PropertyChanged += new PropertyChangedEventHandler(PaletteSettings_PropertyChanged);
        }

        private void OnUnload(object sender, RoutedEventArgs e)
        {
            // Stop listening for removing from memory leaks
            ThemeManager.PaletteSettings.PropertyChanged -= new PropertyChangedEventHandler(PaletteSettings_PropertyChanged);

            m_uiServices.IsTreePanelExpanded = false;
            m_uiServices.TreePanel = null;
            // Unsubscribe before the binding is removed and Reset is fired, so this panel does not
            // react to its own teardown event.
            m_uiServices.StateChanged -= UiStates_StateChanged;
            RemoveDataBinding();
            m_uiServices.FireStateChanged(StateChangeEvent.Reset);
        }

        private void PaletteSettings_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // On theme change flush the cache containing icons of action nodes
            if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == "CurrentTheme")
            {
                foreach (BaseUiNode node in UiNodes.OfType<BaseUiNode>())
                {
                    node.InvalidateIconCache();
                }
            }
        }

        void UiStates_StateChanged(object sender, UiStateChangeEventArgs ea)
        {
            if (ea.Id == StateChangeEvent.Reset || ea.Id == StateChangeEvent.Switch)
            {
                // Selection and scroll are saved and restored only when the display state really
                // changes. Firing Reset again for the same state leaves them alone.
                if (!ea.OldState.Equals(ea.NewState))
                {
                    SwitchMacro(sender, ea);
                }

                // make macro currently displayed the 1st item in the tree view.
                if (m_uiNodes.Count == 0 ||
                    m_uiNodes[0] != ea.NewState.UiMacroNode)
                {
                    m_uiNodes.Clear();
                    m_uiNodes.Add(ea.NewState.UiMacroNode);
                }
            }

        }

        protected override void OnContextMenuOpening(ContextMenuEventArgs e)
        {
            // Stop the context menu from appearing over the tree view.
            e.Handled = true;
        }

        public void OnItemSelected(object sender, RoutedEventArgs args)
        {
            // This is a programmatic refresh from UpdateBinding, not a user selection.
            if (m_updateBinding)
            {
                return;
            }

            // This is the item selection handling function that takes care of selection
            // initiated by keyboard, such as up/down key selection of tree view item.
            if (args.OriginalSource is TreeViewItem item)
            {
                UIDocData uiDoc = UiServices.Instance().GetDocData();
                // Outside idle mode the selected item is scrolled into view, so the step being
                // recorded or played stays visible. While idle, the user's scroll position is left
                // alone.
                if (uiDoc == null || uiDoc.Mode != RecordingMode.Idle)
                {
                    item.BringIntoView();
                }
                IUiNode node = item.Header as IUiNode; // Header stores UiNode
                if (uiDoc != null)
                {
                    uiDoc.DisplayState.SelectedNode = node;
                }
                UiServices.Instance().FireSelectedNodeChanged(node);
            }
        }

        public void OnKeyDown(object sender, KeyEventArgs args)
        {
            if (args.Key == Key.Delete)
            {
                // Delete focused tree item
                UIDocData doc = m_uiServices.GetDocData();
                if (doc == null || doc.Mode != RecordingMode.Idle)
                {
                    return;
                }
                TreeViewItem item = args.OriginalSource as TreeViewItem;
                if (item != null)
                {
                    // Delete acts only on an item that is both selected as a container and marked
                    // Selected in its node. Pressing the key on a merely focused item does
                    // nothing.
                    if (item.IsSelected) // explicitly only delete selected item.
                    {
                        IUiNode node = item.Header as IUiNode; // Header stores UiNode
                        if (node != null)
                        {
                            if (node.Selected)
                            {
                                // The node's own context menu is built and its Delete entry is
                                // clicked. This way the key runs exactly the same delete logic and
                                // checks as the menu.
                                ContextMenu menu = new ContextMenu();
                                MenuItem deleteItem = null;
                                node.PopulateContextMenu(ref menu);
                                deleteItem = SeldaNorUtil.FindContextMenuItem(menu, Module.Resources["itemDelete"] as MenuItem);
                                if (deleteItem != null)
                                {
                                    deleteItem.RaiseEvent(new RoutedEventArgs(MenuItem.ClickEvent, deleteItem));
                                }
                            }
                        }
                    }
                }
            }
            else if (args.Key == Key.F1)
            {
                args.Handled = true;
                // Marked handled so the key does not also reach the host application's own help.
                m_helpProvider.InvokeHelp();
            }
            else if (args.Key == Key.F2)
            {
                // Edit the selected node.
                TreeViewItem treeItem = args.OriginalSource as TreeViewItem;
                if (treeItem == null)
                {
                    return;
                }

                EditTreeViewItem(treeItem);
            }
        }

        private void OnMouseUp(object sender, MouseButtonEventArgs e)
        {
            // The first time click selects the node
            // and the 2nd click enters the editing
            // only when the time between 2 clicks is bigger than double click timeout
            // and on the same action node
            DateTime now = DateTime.Now;
            TextBlock tb = e.OriginalSource as TextBlock;
            try
            {
                // A rename starts only on a second click on the same label that comes later than
                // the system double click time. A first click, or a click on another label, only
                // records the click.
                if (tb != null && tb == m_lastItem)
                {
                    // For example, with a 500 ms double click time, a second click after 300 ms is
                    // treated as a double click and ignored, while one after 800 ms starts
                    // editing.
                    if ((now - m_lastClick).TotalMilliseconds <= System.Windows.Forms.SystemInformation.DoubleClickTime)
                    {
                        return;
                    }

                    StartEdit(tb);
                }
            }
            finally
            {
                m_lastItem = tb;
                m_lastClick = now;
            }
        }

        private void txt_KeyDown(object sender, KeyEventArgs e)
        {
            TextBox txt = sender as TextBox;
            if (txt == null)
            {
                return;
            }

            switch (e.Key)
            {
                case Key.Escape:
                    // Escape puts the bound name back into the box first, so the source update
                    // when the box loses focus writes the old name back.
                    BindingOperations.GetBindingExpression(txt, TextBox.TextProperty)?.UpdateTarget();
                    EndEdit(txt);
                    break;
                case Key.Enter:
                    // On Enter, the text box is refreshed from the bound name before it is hidden.
                    BindingExpression be = BindingOperations.GetBindingExpression(txt, TextBox.TextProperty);
                    if (be != null)
                    {
                        be.UpdateTarget();
                    }
                    EndEdit(txt);
                    break;
                default:
                    break;
            }
        }

        private void txt_LostFocus(object sender, RoutedEventArgs e)
        {
            EndEdit(sender as TextBox);
        }

        private void txt_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            TextBox txt = sender as TextBox;
            if (txt == null)
            {
                return;
            }

            // Focus leaving the box ends the edit. The source update below then writes the box
            // text back to DisplayName.
            EndEdit(txt);

            // update source to restore the displayed text back to the original
            BindingExpression be = BindingOperations.GetBindingExpression(txt, TextBox.TextProperty);
            if (be != null)
            {
                be.UpdateSource();
            }
        }

        public void OnMouseDown(object sender, MouseButtonEventArgs args)
        {
            UIDocData doc = m_uiServices.GetDocData();
            if (doc == null || doc.Mode != RecordingMode.Idle)
            {
                // Outside idle mode every mouse button is swallowed, so the tree cannot be clicked
                // during recording or playback.
                args.Handled = true;
                return;
            }
            if (args.ChangedButton == MouseButton.Right)
            {
                // When right mouse button pressed, the formerly selected node will
                // lose focus and the node under the mouse cursor gains the focus
                args.Handled = true;
                // explicitly select the "tregview" item that's being right-clicked on

                // right mouse button is pressed
                FrameworkElement element = args.OriginalSource as FrameworkElement;
                if (element == null) // should never happen
                {
                    return;
                }
                IUiNode node = element.DataContext as IUiNode;
                // A right click on empty space opens the macro root's menu.
                if (node == null) // empty area is right clicked
                {
                    node = doc.DisplayState.UiMacroNode;
                }
                if (node == null) // should never happen.
                {
                    return;
                }

                // Change selection
                if (doc.Mode != RecordingMode.Idle)
                {
                    return;
                }
                node.Selected = true;
                ContextMenu menu = new ContextMenu();
                node.PopulateContextMenu(ref menu);
                if (menu.HasItems)
                {
                    menu.Placement = PlacementMode.MousePoint;
                    menu.IsOpen = true;
                    // The menu opens only if the node added items to it, so an empty popup never
                    // appears.
                    menu.DataContext = this;
                }
            }
        }

        private void SetDataBinding()
        {
            Binding b = new Binding();
            b.Source = this;
            b.Path = new PropertyPath("UiNodes");

            // Set treeview and the binding
            treeView.SetBinding(TreeView.ItemsSourceProperty, b);
        }

        private void RemoveDataBinding()
        {
            if (BindingOperations.IsDataBound(treeView, TreeView.ItemsSourceProperty))
            {
                BindingOperations.ClearBinding(treeView, TreeView.ItemsSourceProperty);
            }
        }

        /// <summary>
        /// Refreshes any bindings that have changed.
        /// This is used to update control values to match their underlying model object.
        /// </summary>
        /// <remarks>
        /// This forces the bindings to update the ui.  One alternative is the we could
        /// update all the elements on the ui via a visual tree walk.
        /// </remarks>
        internal void UpdateBinding()
        {
            // Set around UpdateTarget so the selection events that regenerating containers may
            // raise are ignored by OnItemSelected.
            m_updateBinding = true;
            BindingExpression be =
                BindingOperations.GetBindingExpression(treeView, TreeView.ItemsSourceProperty);
            if (be != null)
            {
                be.UpdateTarget();
            }
            m_updateBinding = false;
        }

        /// <summary>
        /// Handles switching the display states.
        /// </summary>
        internal void SwitchMacro(object sender, UiStateChangeEventArgs args)
        {
            // save states of current displaystate
            SaveStatus(args.OldState);
            // Force binding restart since the old binding is incorrect
            // if tree view is brought from other document.
            UpdateBinding();
            // Restore states of new display state.
            RestoreStatus(args.NewState);
        }

        /// <summary>
        /// Stores the current vertical offset into the state and clears its node's Selected flag,
        /// so that node is not still highlighted when its macro is shown again. A null state or one
        /// without a macro is skipped.
        /// </summary>
        private void SaveStatus(UIDisplayState state)
        {
            if (!DebugUtil.Verify(state != null)) { return; }
            if (state.UiMacroNode == null)
            {
                return;
            }
            ScrollViewer sv = GetScrollViewerFromTreeView();
            if (sv == null)
            {
                return;
            }
            // If no scroll viewer is found, the offset is not saved and the selection flag stays
            // set.
            state.ScrollPosition = sv.VerticalOffset;

            if (state.SelectedNode != null)
            {
                state.SelectedNode.Selected = false;
            }
        }

        private void RestoreStatus(UIDisplayState state)
        {
            if (!DebugUtil.Verify(state != null)) { return; }
            // A state without a macro clears listeners of the selection.
            if (state.UiMacroNode == null)
            {
                UiServices.Instance().FireSelectedNodeChanged(null);
                return;
            }
            // With nothing selected before, the macro root becomes the selection.
            if (state.SelectedNode == null)
            {
                state.SelectedNode = state.UiMacroNode;
            }
            // set current selected node to the SelectedNode, thus update properties panel.
            state.SelectedNode.Selected = true;

            ScrollViewer sv = GetScrollViewerFromTreeView();
            if (sv == null)
            {
                return;
            }
            // The scroll offset is reapplied after the selection, so selecting the node does not
            // undo the restored position.
            if (DebugUtil.Verify(state != null))
            {
                sv.ScrollToVerticalOffset(state.ScrollPosition);
            }
        }

        /// <summary>
        /// Find the scroll viewer from the treeViewItem
        /// NOTE: Should set treeViewItem's ScrollIntoView before using this function
        /// </summary>
        private ScrollViewer GetScrollViewerFromTreeView()
        {
            ScrollViewer sv = null;
            // Hit testing at the centre of the tree finds a visual inside it. The walk then goes
            // up toward this border until it reaches a ScrollViewer. If the centre hits nothing,
            // the result is null.
            double x = treeView.ActualWidth / 2;
            double y = treeView.ActualHeight / 2;
            for (DependencyObject depObj = treeView.InputHitTest(new Point(x, y)) as DependencyObject;
                    depObj != null && depObj != this;
                    depObj = VisualTreeHelper.GetParent(depObj))
            {
                // When the tree view becomes too long to be displayed as a whole,
                // only partial tree view is displayed and a scroll viewer appears.
                sv = depObj as ScrollViewer;

                if (sv != null)
                {
                    break;
                }
            }

            return sv;
        }

        /// <summary>
        /// Finds the container for item at any depth. Collapsed ancestors are briefly expanded so
        /// their containers get generated, then collapsed again. Returns null if containers still
        /// cannot be generated.
        /// </summary>
        protected TreeViewItem FindTreeViewItem(ItemsControl control, object item)
        {
            if (control == null || item == null)
            {
                return null;
            }
            TreeViewItem tvItem = item as TreeViewItem;
            if (tvItem == null)
            {
                bool isExpanded = false;
                if (control.ItemContainerGenerator.Status != GeneratorStatus.ContainersGenerated)
                {
                    tvItem = control as TreeViewItem;
                    isExpanded = false;
                    if (tvItem != null)
                    {
                        // First expand the treeViewItem for UpdateLayout() to fully construct
                        // the visual container before finding the inner most item.
                        isExpanded = tvItem.IsExpanded;
                        if (!isExpanded)
                        {
                            tvItem.IsExpanded = true;
                        }
                    }

                    // MSDN Recommendation: (but it is very slow)
                    control.UpdateLayout();
                    // If containers are still not ready, this returns here without restoring the
                    // expanded state.
                    if (control.ItemContainerGenerator.Status != GeneratorStatus.ContainersGenerated)
                    {
                        return null;
                    }

                    if (tvItem != null)
                    {
                        // Recover expand state
                        tvItem.IsExpanded = isExpanded;
                    }

                }

                tvItem = control.ItemContainerGenerator.ContainerFromItem(item) as TreeViewItem;
                if (tvItem == null)
                {
                    // The item is not a direct child, so each child container is searched
                    // recursively, depth first.
                    foreach (var uiNode in control.Items)
                    {

                        TreeViewItem childControl = control.ItemContainerGenerator.ContainerFromItem(uiNode) as TreeViewItem;
                        tvItem = FindTreeViewItem(childControl, item);
                        if (tvItem != null)
                        {
                            break;
                        }
                    }
                }
            }

            return tvItem;
        }

        public void EditTreeViewItem()
        {           
            TreeViewItem treeItem = FindTreeViewItem(treeView, treeView.SelectedItem);
            if (treeItem != null)
            {
                EditTreeViewItem(treeItem);
            }
        }

        private void EditTreeViewItem(TreeViewItem treeItem)
        {
            if (treeItem == null)
            {
                // Callers pass only non-null items. A null item here is a programming error.
                throw new ArgumentNullException("treeItem");
            }
            
            ContentPresenter cp = this.FindVisualChild<ContentPresenter>(treeItem);
            if (cp == null)
            {
                return;
            }
            
            FrameworkElement fe = this.FindVisualChild<FrameworkElement>(cp);
            if (fe == null)
            {
                return;
            }

            // The label is looked up by name in the item template's namescope, not by its type.
            TextBlock tb = (TextBlock)fe.FindName("labelTextBlock");
            if (tb == null)
            {
                return;
            }

            StartEdit(tb);
        }

        /// <summary>
        /// Depth-first search that returns the first descendant of type T. The node itself is not
        /// checked.
        /// </summary>
        private T FindVisualChild<T>(DependencyObject obj) where T : DependencyObject
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(obj); i++)
            {
                DependencyObject depObj = VisualTreeHelper.GetChild(obj, i);
                if (depObj != null && depObj is T)
                {
                    return (T)depObj;
                }

                // recursive call
                T result = FindVisualChild<T>(depObj);
                if (result != null)
                {
                    return result;
                }
            }

            return null;
        }

        /// <summary>
        /// Renaming is allowed only while idle, and only for nodes whose INode reports itself as
        /// editable.
        /// </summary>
        private void StartEdit(TextBlock tb)
        {
            if (tb == null)
            {
                return;
            }

            // Do not allow renaming when macro is being recorded.
            UIDocData doc = UiServices.Instance().GetDocData();
            if (doc == null || doc.Mode != RecordingMode.Idle)
            {
                return;
            }

            // Find the UI node.
            IUiNode node = tb.DataContext as IUiNode;
            if (node == null)
            {
                return;
            }

            // Find related INode
            IEditable inode = node.INode as IEditable;
            if (inode == null || !inode.IsEditable)
            {
                return;
            }

            // The parent of TextBlock should be a Grid
            Grid grid = tb.Parent as Grid;
            if (grid == null)
            {
                return;
            }
            TextBox txt = grid.FindName("labelTextBox") as TextBox;
            if (txt == null)
            {
                return;
            }
            // The box is 10 units wider than the label and at least 20 wide. For example, a
            // 42-unit label gives a 52-unit box, and an empty label gives 20.
            double width = Math.Max(tb.ActualWidth + 10, 20);
            txt.Width = width;
            txt.MinWidth = width;
            txt.SelectAll();

            txt.Visibility = Visibility.Visible;
            tb.Visibility = Visibility.Collapsed;

            // Layout is updated before Focus, because a box that was collapsed until now cannot
            // take focus.
            txt.UpdateLayout();
            txt.Focus();
        }

        private void EndEdit(TextBox txt)
        {
            if (txt == null)
            {
                return;
            }

            // Find TextBlock
            Grid grid = txt.Parent as Grid;
            if (grid == null)
            {
                return;
            }
            TextBlock tb = grid.FindName("labelTextBlock") as TextBlock;
            if (tb == null)
            {
                return;
            }

            // switch visibility
            txt.Visibility = Visibility.Collapsed;
            tb.Visibility = Visibility.Visible;
        }
    }
}
