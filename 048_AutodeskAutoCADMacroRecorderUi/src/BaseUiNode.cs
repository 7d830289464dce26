/*
 * Presents one recorder node (INode) as an item in a WPF tree, with label, tooltip, icon, expanded
 * and selected state, all announced through PropertyChanged for binding. Each item also runs its
 * own context menu. When the menu opens, each MenuItem's string Tag chooses an UpdateItem method
 * that sets its enabled or checked state. When an item is clicked, the same Tag chooses an On
 * handler that changes the underlying node, usually saves the whole macro through its root node,
 * and then fires a Reset state change. Icons load lazily through small caches keyed by IconKey and
 * the palette theme, and InvalidateIconCache clears them down the whole subtree. Subclasses
 * override the virtual label, key and capability properties and the handlers.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Ribbon;
using Autodesk.AutoCAD.MacroRecorder;
using System.Runtime.CompilerServices;
using Autodesk.AutoCAD.Windows;
using Autodesk.Windows.Themes;
using Autodesk.Windows.Media;
using Autodesk.AutoCAD.ApplicationServices;
using MenuItem = System.Windows.Controls.MenuItem;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public class BaseUiNode : IUiNode
    {
        /// <summary>
        /// Holds one bitmap for the last key it was asked for, so a binding that reads Icon again
        /// and again does not reload the resource each time. A null or empty key clears the cache
        /// and yields null.
        /// </summary>
        private class IconCache
        {
            private string          m_key;
            private object          m_icon;

            public object Get(string key)
            {
                if (m_key != key)
                {
                    if (string.IsNullOrEmpty(key))
                    {
                        m_key = null;
                        m_icon = null;
                    }
                    else
                    {
                        // In a dark palette theme the suffix "_dark" is added, so key
                        // "treeUserInputBadge" loads MR_treeUserInputBadge_dark.tif; in a light
                        // theme it loads MR_treeUserInputBadge.tif.
                        m_key = ThemeManager.Instance.CurrentPaletteTheme.IsDark ? key + "_dark" : key;
                        string path = FormattableString.Invariant($"pack://application:,,,/SeldaNor;component/Resources/MR_{m_key}.tif");
                        m_icon = new Autodesk.Windows.Media.AdaptiveBitmap(new Uri(path));
                    }
                }

                return m_icon;
            }

            /// <summary>
            /// Clearing the stored key makes the next Get rebuild the bitmap even for an unchanged
            /// key, so it picks up the theme that is current at that moment.
            /// </summary>
            public void Invalidate()
            {
                m_key = null;
                m_icon = null;
            }
        }
        /// <summary>
        /// Separate caches for the main icon and the overlay badge, so changing one never evicts
        /// the other.
        /// </summary>
        private readonly IconCache  m_icon = new();
        private readonly IconCache  m_overlayIcon = new();
        /// <summary>
        /// Key of the badge shown over the icon; it is only used while Paused is true, see
        /// OverlayIconKey.
        /// </summary>
        private string              m_overlayIconKey;

        /// <summary>
        /// The wrapped recorder node that every handler acts on; fixed at construction.
        /// </summary>
        protected INode m_iNode;
        protected IUiNode m_parent;
        protected ObservableCollection<IUiNode> m_children = new ObservableCollection<IUiNode>();
        protected String m_italicExtentedDescription = "";
        protected String m_extendedDescription = "";
        /// <summary>
        /// Nodes start expanded, so a new tree shows its children at once.
        /// </summary>
        protected bool m_expanded = true;
        protected bool m_selected;
 
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Any call throws, so instances can only be made through the constructor that takes a
        /// node.
        /// </summary>
        private BaseUiNode()
        {
            throw new System.Exception("Default constructor is disabled");
        }

        public BaseUiNode(INode node)
        {
            m_iNode = node;
            // Watches the child list so the expander glyph can be refreshed when the node gains or
            // loses children.
            m_children.CollectionChanged += new System.Collections.Specialized.NotifyCollectionChangedEventHandler(Children_CollectionChanged);
            m_overlayIconKey = "treeUserInputBadge";

            // A node created while the current document is in Recording mode starts selected. When
            // there is no document data, it starts unselected.
            UIDocData docData = UiServices.Instance().GetDocData();
            if (docData != null && docData.Mode == RecordingMode.Recording)
            {
                m_selected = true;
            }
        }

        /// <summary>
        /// Raised with an empty name by several handlers below; WPF treats an empty property name
        /// as "all properties changed" and re-reads every binding.
        /// </summary>
        public void FirePropertyChanged(string propName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propName));
            }
        }

        private void Children_CollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            // A count of 1 after a change means the first child was just added (0 to 1) or a
            // removal left one child (2 to 1).
            if (m_children.Count == 1)
            {
                // Refresh the expanded property to update the chevron glyph to/from dot glyph
                FirePropertyChanged("Expanded");
            }
        }

        public virtual IUiNode Parent 
        { 
            get { return m_parent; } 
 
            set { m_parent = value; } 
        }
        /// <summary>
        /// If the field is null, a new empty collection is created on first access, so callers
        /// never get null.
        /// </summary>
        public virtual ObservableCollection<IUiNode> Children 
        { 
            get 
            {
                if (m_children == null)
                    m_children = new ObservableCollection<IUiNode>();
                return m_children; 
            } 
        }
        /// <summary>
        /// The base class has no label. The setter ignores the value and only asks bindings to
        /// re-read every property; subclasses override both parts.
        /// </summary>
        public virtual string Label 
        { 
            get { return ""; }
            set {FirePropertyChanged(""); }
        }
        public virtual string Description 
        { 
            get { return ""; }
        }

        public virtual string ItalicExtendedToolTip
        {
            get { return m_italicExtentedDescription; }
            set { m_italicExtentedDescription = value; }
        }

        public virtual string ExtendedToolTip
        {
            get { return m_extendedDescription; }
            set { m_extendedDescription = value; }
        }

        /// <summary>
        /// Looked up through the cache on each read. Because the base IconKey is null, this stays
        /// null unless a subclass supplies a key.
        /// </summary>
        public object Icon
        {
            get { return m_icon.Get(IconKey); }
        }

        public virtual string IconKey
        {
            get { return null; }
        }

        public object OverlayIcon
        {
            get { return m_overlayIcon.Get(OverlayIconKey); }
        }

        /// <summary>
        /// The badge appears only while the node is paused; otherwise it returns null and
        /// OverlayIcon clears. The setter only changes the key used while paused and raises no
        /// change notification.
        /// </summary>
        public virtual string OverlayIconKey
        { 
            get
            {
                return Paused ? m_overlayIconKey : null;
            }
            set
            {
                m_overlayIconKey = value;
            }
        }

        /// <summary>
        /// Clears both caches and raises change notifications, so the bindings read Icon and
        /// OverlayIcon again and rebuild them for the current theme. It then recurses into every
        /// child that derives from BaseUiNode; other IUiNode children are skipped.
        /// </summary>
        internal void InvalidateIconCache()
        {
            m_icon.Invalidate();
            m_overlayIcon.Invalidate();
            FirePropertyChanged(nameof(Icon));
            FirePropertyChanged(nameof(OverlayIcon));

            foreach (var baseNode in Children.OfType<BaseUiNode>())
            {
                baseNode.InvalidateIconCache();
            }
        }

        /// <summary>
        /// False for any node that does not implement IPausable.
        /// </summary>
        public virtual bool Paused
        { 
            get 
            {
                IPausable pausable = m_iNode as IPausable;
                return pausable != null && pausable.Paused;
            } 
        }
        /// <summary>
        /// Notifies only on a real change, so setting the same value twice raises no event.
        /// </summary>
        public virtual bool Expanded
        {
            get { return m_expanded; }
            set
            {
                if (m_expanded != value)
                {
                    m_expanded = value;
                    FirePropertyChanged("Expanded");
                }
            }
        }
        /// <summary>
        /// Unlike Expanded, this always notifies, even when the value does not change.
        /// </summary>
        public virtual bool Selected 
        { 
            get { return m_selected; } 
            set {
                m_selected = value;
                FirePropertyChanged("Selected");
            } 
        }
 
        public virtual bool CanInsertUserMessage 
        { 
            get { return true; } 
        }
        /// <summary>
        /// True only for pausable nodes that report they can pause. This is the same rule
        /// UpdateItemRequestInput uses to enable its menu item.
        /// </summary>
        public virtual bool CanRequestUserInput
        {
            get
            {
                IPausable pausable = m_iNode as IPausable;
                return pausable != null && pausable.CanPause;
            }
        }
        public virtual bool CanInsertBasePoint
        {
            get { return false; }
        }

        public INode INode { get { return m_iNode; } }

        /// <summary>
        /// Copies only Header, Tag and IsCheckable. Keeping the Tag lets the copy go to the same
        /// handlers, while enabled and checked state are set later by the UpdateItem methods.
        /// </summary>
        protected MenuItem CopyMenuItem(MenuItem mi)
        {
            MenuItem copyItem = new MenuItem();
            copyItem.Header = mi.Header;
            copyItem.Tag = mi.Tag;
            copyItem.IsCheckable = mi.IsCheckable;
            return copyItem;
        }

        /// <summary>
        /// One routed Click handler on the menu catches clicks bubbling up from every MenuItem in
        /// it, so single items need no handlers of their own. Open and close hooks are added too.
        /// </summary>
        public virtual void PopulateContextMenu(ref ContextMenu contextMenu)
        {
            contextMenu.AddHandler(MenuItem.ClickEvent, new RoutedEventHandler(this.OnMenuItemClicked));

            contextMenu.Opened += OnContextMenuOpened;
            contextMenu.Closed += OnContextMenuClosed;
        }

        /// <summary>
        /// Refreshes the state of each top-level item just before the menu is shown. Entries that
        /// are not MenuItems, such as separators, and items with unknown or missing tags are left
        /// as they are. Items inside submenus are not visited.
        /// </summary>
        protected virtual void OnContextMenuOpened(object sender, RoutedEventArgs args)
        {
            if (RibbonServices.RibbonPaletteSet != null)
            {
                // Make sure that the MR palette doesn't lose focus
                ((PaletteSet)RibbonServices.RibbonPaletteSet).KeepFocus = true;
            }

            ContextMenu contextMenu = sender as ContextMenu;
            if (contextMenu == null)
                return;

            // Same Tag strings as in OnMenuItemClicked; a new menu command needs a matching case
            // in both switches.
            for (int i = 0; i < contextMenu.Items.Count; i++)
            {
                MenuItem item = contextMenu.Items[i] as MenuItem;
                if (item == null)
                    continue;

                string tag = item.Tag as string;
                switch (tag)
                {
                    case "Play":
                        UpdateItemPlay(item);
                        break;
                    case "Delete":
                        UpdateItemDelete(item);
                        break;
                    case "Copy":
                        UpdateItemCopy(item);
                        break;
                    case "InsertMessage":
                        UpdateItemInsertMessage(item);
                        break;
                    case "RequestInput":
                        UpdateItemRequestInput(item);
                        break;
                    case "Properties":
                        UpdateItemProperties(item);
                        break;
                    case "RelativePrevious":
                        UpdateItemRelativePrevious(item);
                        break;
                    case "InferredSelection":
                        UpdateItemInferredSelection(item);
                        break;
                    case "EditMessage":
                        UpdateItemEditMessage(item);
                        break;
                    case "SelectionRelative":
                        UpdateItemSelectionRelative(item);
                        break;
                    case "PickFirst":
                        UpdateItemPickFirst(item);
                        break;
                    case "NewSelection":
                        UpdateItemNewSelection(item);
                        break;
                    case "AllPointRelative":
                        UpdateItemAllPointRelative(item);
                        break;
                    case "EditValue":
                        UpdateItemEditValue(item);
                        break;
                    case "InsertBasePoint":
                        UpdateItemInsertBasePoint(item);
                        break;
                }
            }
        }

        protected virtual void OnContextMenuClosed(object sender, RoutedEventArgs e)
        {
            if (RibbonServices.RibbonPaletteSet != null)
            {
                // Revert the KeepFocus state
                ((PaletteSet)RibbonServices.RibbonPaletteSet).KeepFocus = false;
            }
        }

        /// <summary>
        /// OriginalSource is the MenuItem that was actually clicked, not the menu that holds the
        /// handler. A click whose source is not a MenuItem returns before the Reset below.
        /// </summary>
        protected virtual void OnMenuItemClicked(object sender, RoutedEventArgs args)
        {
            MenuItem source = args.OriginalSource as MenuItem;
            if (source == null)
                return;

            string tag = source.Tag as string;
            switch (tag)
            {
                case "Play":
                    OnPlay();
                    break;
                case "Delete":
                    OnDelete();
                    break;
                case "Copy":
                    OnCopy();
                    break;
                case "InsertMessage":
                    OnInsertMessage();
                    break;
                case "RequestInput":
                    OnRequestInput();
                    break;
                // "Rename" and "Properties" both open the macro properties dialog.
                case "Rename":
                case "Properties":
                    OnProperties();
                    break;
                case "RelativePrevious":
                    OnRelativePrevious();
                    break;
                case "InferredSelection":
                    OnInferredSelection();
                    break;
                case "EditMessage":
                    OnEditMessage();
                    break;
                case "SelectionRelative":
                    OnSelectionRelative();
                    break;
                case "PickFirst":
                    OnPickFirst();
                    break;
                case "NewSelection":
                    OnNewSelection();
                    break;
                case "AllPointRelative":
                    OnAllPointRelative();
                    break;
                case "EditValue":
                    OnEditValue(source);
                    break;
                case "InsertBasePoint":
                    OnInsertBasePoint(source);
                    break;
            }

            // Fired after every click from a MenuItem, even when the tag matched no case, so the
            // UI resets its state.
            UiServices.Instance().FireStateChanged(StateChangeEvent.Reset);
        }

        /// <summary>
        /// Runs the macro by sending its name and a newline to the active document's command line.
        /// If no document is active, nothing happens.
        /// </summary>
        protected virtual void OnPlay()
        {
            IMacroNode macroNode = m_iNode as IMacroNode;
            if (!DebugUtil.Verify(macroNode != null)) return;

            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc != null)
            {
                Util.SendStringToExecuteHelper(doc, macroNode.Name + '\n', true, false, true);
            }
        }

        /// <summary>
        /// A root node (no parent) deletes the whole macro. Any other node is removed from its
        /// parent's children, together with a linked partner node where there is one, and the macro
        /// is then saved.
        /// </summary>
        protected virtual void OnDelete()
        {
            // Do not delete if node is null
            if (!DebugUtil.Verify(m_iNode != null)) return;

            if (m_iNode.Parent == null)
            {
                IMacroNode node = m_iNode as IMacroNode;
                if (!DebugUtil.Verify(node != null)) return;

                // Goes on only when the confirmation dialog returns 1001; any other result leaves
                // the macro untouched.
                if ((int)RecorderServices.Instance().TaskDialogUtilities.ConfirmDeletionOfActionMacro(true, node.Name) == 1001)
                {
                    IRecorderServices svcs = RecorderServices.Instance();
                    // A macro that is playing cannot be removed: an error is shown and nothing is
                    // deleted.
                    if (svcs.Macros.GetProxy(node).Status == MacroProxy.StatusFlag.Running)
                    {
                        svcs.TaskDialogUtilities.Error(true,
                           string.Format(LocalResources.ACTMACRO_INPLAYBACK, node.Name));

                        return;
                    }
                    
                    svcs.Macros.RemoveMacro(node.Name, true);
                }
            }
            else
            {
                // Same 1001 rule as for macro deletion, with the node's Label shown in the prompt.
                if ((int)RecorderServices.Instance().TaskDialogUtilities.ConfirmDeletionOfItem(true, this.Label) == 1001)
                {
                    INode parent = m_iNode.Parent;
                    // Should never be null because m_iNode is not null and we have
                    // a macro node at the root.
                    if (!DebugUtil.Verify(parent != null)) return;

                    // A user message node asscoiated with a tool associates a
                    // CommandLine node following a ToolPaletteItem node. Or conversely an ToolPaletteItem node
                    // with a proceeded CommandLine node.
                    // If the node we are removing gets a CommandLine, its preceding
                    // ToolPaletteItem node should get removed too.
                    int index = 0;
                    // The partner is removed first, and the node's own index is looked up again
                    // below because that removal can shift it. Example: with ToolPaletteItem at 3
                    // and CommandLine at 4, deleting the CommandLine removes index 3, which moves
                    // the CommandLine to 3, and the second IndexOf then finds it there.
                    if (m_iNode is ToolPaletteItemNode)
                    {
                        INode nextSibling = Util.FindNextSibling(m_iNode);
                        if (nextSibling is CommandLineNode)
                        {
                            index = parent.Children.IndexOf(nextSibling);
                            parent.Children.RemoveAt(index);
                        }
                    }
                    else if (m_iNode is CommandLineNode)
                    {
                        INode prevSibling = Util.FindPreviousSibling(m_iNode);
                        if (prevSibling is ToolPaletteItemNode)
                        {
                            index = parent.Children.IndexOf(prevSibling);
                            parent.Children.RemoveAt(index);
                        }
                    }

                    index = parent.Children.IndexOf(m_iNode);
                    parent.Children.RemoveAt(index);

                    // Saved through the parent, because the removed node is no longer attached to
                    // the macro tree.
                    SaveMacroOnEdit(parent);
                }
            }
        }

        /// <summary>
        /// Saves the macro that contains this node.
        /// </summary>
        protected void SaveMacro()
        {
            SaveMacroOnEdit(m_iNode);
        }

        /// <summary>
        /// Walks up from any node to its root, which must be a macro node, and saves that macro
        /// silently. If the root is not a macro, nothing is saved.
        /// </summary>
        protected void SaveMacroOnEdit(INode node)
        {
            IMacroNode macroNode = Util.GetRootNode(node) as IMacroNode;
            if (!DebugUtil.Verify(macroNode != null)) return;

            var macros = RecorderServices.Instance().Macros;
            macros.SaveMacro(macroNode, 
                                            SaveMacroFlag.SaveMacro 
                                            | SaveMacroFlag.Silent);
        }

        /// <summary>
        /// Clones the macro and opens the properties dialog on the clone. If the dialog is
        /// cancelled, the clone is removed again; any other result keeps it as a new macro.
        /// </summary>
        protected virtual void OnCopy()
        {
            IMacroNode macroNode = m_iNode as IMacroNode;
            if (!DebugUtil.Verify(macroNode != null)) return;

            IRecorderServices svcs = RecorderServices.Instance();
            var copyNode = svcs.Macros.CloneMacro(macroNode);

            ActionMacroDialog dialog = new ActionMacroDialog(copyNode);
            ActionMacroDialogResult dlgResult = dialog.ShowModalDialog();
            if (ActionMacroDialogResult.CancelMacro == dlgResult)
            {
                svcs.Macros.RemoveMacro(copyNode.Name, true);
                return;
            }
        }

        /// <summary>
        /// The new message node goes before this node in its parent, so a node at index 2 moves to
        /// 3 and the message takes index 2. For a root macro node, the message becomes its first
        /// child.
        /// </summary>
        protected virtual void OnInsertMessage()
        {
            // Do not insert a message if node is null
            if (!DebugUtil.Verify(m_iNode != null)) return;

            MessageWindow window = new MessageWindow();
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowModalWindow(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle, window, true);

            // A cancelled or invalid dialog inserts nothing and saves nothing.
            if (window.IsValidContent)
            {
                // Add User Message to macro node children
                var m = new UserMessageNode();
                m.Message = window.contentText.Text;

                if (m_iNode.Parent != null)
                {
                    // Add before current node
                    var parentNode = m_iNode.Parent;
                    int index = parentNode.Children.IndexOf(m_iNode);
                    parentNode.Children.Insert(index, m);
                }
                else
                {
                    m_iNode.Children.Insert(0, m);
                }
                
                SaveMacro();
            }
        }

        /// <summary>
        /// Toggles pause. Turning it on only works when CanPause is true; otherwise Paused ends up
        /// false.
        /// </summary>
        protected virtual void OnRequestInput()
        {
            IPausable pausable = m_iNode as IPausable;
            if (!DebugUtil.Verify(pausable != null)) return;

            pausable.Paused = !pausable.Paused && pausable.CanPause;

            // Pausing a selection step turns off the playback pickfirst and inferred-selection
            // options. The inferred-selection and pickfirst handlers clear Paused in turn, so at
            // most one of the three stays on.
            if (pausable.Paused && m_iNode is ISelectObjectsNode)
            {
                ISelectObjectsNode selectNode = m_iNode as ISelectObjectsNode;
                if (selectNode == null) return;

                selectNode.UsePlaybackPickfirst = false;
                selectNode.UseInferredSelection = false;
            }

            // Empty name refreshes every binding, including OverlayIcon, so the pause badge
            // appears or disappears.
            FirePropertyChanged("");

            SaveMacro();
        }

        protected virtual void OnProperties()
        {
            IMacroNode macroNode = m_iNode as IMacroNode;
            if (!DebugUtil.Verify(macroNode != null)) return;

            // Opens the dialog on the macro itself; its result is not used and nothing is saved
            // here.
            ActionMacroDialog dialog = new ActionMacroDialog(macroNode, true);
            ActionMacroDialogResult dlgResult = dialog.ShowModalDialog();
        }

        protected virtual void OnRelativePrevious()
        {
            IGetPointNode getPointNode = m_iNode as IGetPointNode;
            if (!DebugUtil.Verify(getPointNode != null)) return;

            // Toggles the relative flag; it can only be turned on when CanBeRelative is true.
            getPointNode.Relative = !getPointNode.Relative && getPointNode.CanBeRelative;

            SaveMacro();
        }

        protected virtual void OnInferredSelection()
        {
            ISelectObjectsNode selectNode = m_iNode as ISelectObjectsNode;
            if (!DebugUtil.Verify(selectNode != null)) return;

            // Turning inferred selection on needs CanUseInferredSelection, and it clears pickfirst
            // and pause, which is the same exclusion OnRequestInput applies.
            selectNode.UseInferredSelection = !selectNode.UseInferredSelection && selectNode.CanUseInferredSelection;
            if (selectNode.UseInferredSelection)
            {
                selectNode.UsePlaybackPickfirst = false;
                selectNode.Paused = false;
            }

            FirePropertyChanged("");

            SaveMacro();
        }

        protected virtual void OnEditMessage()
        {
            UserMessageNode msg = m_iNode as UserMessageNode;
            if (!DebugUtil.Verify(msg != null)) return;

            MessageWindow window = new MessageWindow();
            window.contentText.Text = msg.Message;
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowModalWindow(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle, window, true);
            if (window.IsValidContent)
            {
                msg.Message = window.contentText.Text;
                SaveMacro();
            }
        }

        /// <summary>
        /// When every point is relative, all points are made absolute. In any other state, all
        /// points are made relative. When no point can be relative, nothing changes and nothing is
        /// saved.
        /// </summary>
        protected virtual void OnSelectionRelative()
        {
            SeldaNorUtil.RelativeState state = SeldaNorUtil.GetPointsRelativeState(m_iNode);
            if (state == SeldaNorUtil.RelativeState.NonePointsCanRelative)
                return;

            if (state == SeldaNorUtil.RelativeState.AllPointsAreRelative)
                SeldaNorUtil.SetPointsRelativeState(m_iNode, false);
            else
                SeldaNorUtil.SetPointsRelativeState(m_iNode, true);

            SaveMacro();
        }

        /// <summary>
        /// The capability check is made in UpdateItemPickFirst, which disables the item; enabling
        /// pickfirst clears inferred selection and pause.
        /// </summary>
        protected virtual void OnPickFirst()
        {
            ISelectObjectsNode selectNode = m_iNode as ISelectObjectsNode;
            if (selectNode == null) return;

            selectNode.UsePlaybackPickfirst = !selectNode.UsePlaybackPickfirst;
            if (selectNode.UsePlaybackPickfirst)
            {
                selectNode.UseInferredSelection = false;
                selectNode.Paused = false;
            }

            SaveMacro();
        }

        protected virtual void OnNewSelection()
        {
            ISelectObjectsNode selectNode = m_iNode as ISelectObjectsNode;
            if (selectNode == null) return;

            UIDocData docData = UiServices.Instance().GetDocData();
            if (!DebugUtil.Verify(docData != null)) return;

            // Works only when recording is stopped. The node is stored in Commands.ReselectNode
            // for the _ACMRRESELECT command, which is then sent to the document.
            if (docData.Mode == RecordingMode.Stopped)
            {
                Commands.ReselectNode = selectNode;
                
                Util.SendStringToExecuteHelper(RecorderServices.Instance().GetDocumentData().Doc, 
                                       "_ACMRRESELECT\n", true, false, false);
            }
        }

        /// <summary>
        /// Same toggle rule as OnSelectionRelative, applied to every point in the whole macro
        /// rather than one node.
        /// </summary>
        protected virtual void OnAllPointRelative()
        {
            IMacroNode node = m_iNode as IMacroNode;
            if (!DebugUtil.Verify(node != null)) return;

            SeldaNorUtil.RelativeState state = SeldaNorUtil.GetPointsRelativeState(node);
            if (state == SeldaNorUtil.RelativeState.NonePointsCanRelative)
                return;

            if (state == SeldaNorUtil.RelativeState.AllPointsAreRelative)
                SeldaNorUtil.SetPointsRelativeState(node, false);
            else
                SeldaNorUtil.SetPointsRelativeState(node, true);

            SaveMacroOnEdit(node);
        }

        /// <summary>
        /// Starts in-place editing. The clicked item's parent menu must carry the RecorderTreeView
        /// as its DataContext; otherwise the method quietly does nothing.
        /// </summary>
        protected virtual void OnEditValue(MenuItem item)
        {
            IEditable editable = m_iNode as IEditable;
            if (editable == null || editable.IsEditable == false)
                return;

            ContextMenu ctxMenu = item.Parent as ContextMenu;
            if (ctxMenu == null)
                return;

            RecorderTreeView treeView = ctxMenu.DataContext as RecorderTreeView;
            if (treeView == null)
                return;

            treeView.EditTreeViewItem();
        }

        /// <summary>
        /// Gives focus to the main application frame, then sends the _ACTBASEPOINT command to the
        /// active document. If no document is active, nothing happens.
        /// </summary>
        protected virtual void OnInsertBasePoint(MenuItem item)
        {
            if (!DebugUtil.Verify(m_iNode != null)) return;

            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc != null)
            {
                SeldaNorUtil.SetFocusToAcadMainFrame();
                Util.SendStringToExecuteHelper(doc, "_ACTBASEPOINT\n", true, false, true);
            }
        }

        /// <summary>
        /// Empty update hooks leave the item in its XAML state; subclasses override them to enable
        /// or check items.
        /// </summary>
        protected virtual void UpdateItemPlay(MenuItem item)
        {
        }

        protected virtual void UpdateItemDelete(MenuItem item)
        {
        }

        protected virtual void UpdateItemCopy(MenuItem item)
        {
        }

        protected virtual void UpdateItemInsertMessage(MenuItem item)
        {
        }

        /// <summary>
        /// Enabled only when the node can pause; checked while it is paused.
        /// </summary>
        protected virtual void UpdateItemRequestInput(MenuItem item)
        {
            IPausable pausable = m_iNode as IPausable;
            if (!DebugUtil.Verify(pausable != null)) return;

            item.IsEnabled = pausable.CanPause;
            item.IsChecked = pausable.Paused;
        }

        protected virtual void UpdateItemProperties(MenuItem item)
        {
        }

        protected virtual void UpdateItemRelativePrevious(MenuItem item)
        {
            IGetPointNode getPointNode = m_iNode as IGetPointNode;
            if (!DebugUtil.Verify(getPointNode != null)) return;

            item.IsEnabled = getPointNode.CanBeRelative;
            item.IsChecked = getPointNode.Relative;
        }
        
        protected virtual void UpdateItemInferredSelection(MenuItem item)
        {
            ISelectObjectsNode selectNode = m_iNode as ISelectObjectsNode;

            // A node that does not select objects gets a disabled, unchecked item rather than a
            // failed check.
            item.IsEnabled = selectNode != null && selectNode.CanUseInferredSelection;

            item.IsChecked = selectNode != null && selectNode.UseInferredSelection;
        }

        protected virtual void UpdateItemEditMessage(MenuItem item)
        {
        }

        /// <summary>
        /// Enabled only when neither inferred selection nor pickfirst is on and at least one point
        /// can be relative. For nodes that do not select objects, IsEnabled is left unchanged. The
        /// item is checked only when all points are relative.
        /// </summary>
        protected virtual void UpdateItemSelectionRelative(MenuItem item)
        {
            ISelectObjectsNode selectNode = m_iNode as ISelectObjectsNode;

            var state = SeldaNorUtil.GetPointsRelativeState(m_iNode);
            if (selectNode != null)
            {
                item.IsEnabled = !selectNode.UseInferredSelection &&
                                 !selectNode.UsePlaybackPickfirst &&
                                 state != SeldaNorUtil.RelativeState.NonePointsCanRelative;
            }

            item.IsChecked = state == SeldaNorUtil.RelativeState.AllPointsAreRelative;
        }

        protected virtual void UpdateItemPickFirst(MenuItem item)
        {
            ISelectObjectsNode selectNode = m_iNode as ISelectObjectsNode;

            item.IsChecked = selectNode != null && selectNode.UsePlaybackPickfirst;
            item.IsEnabled = selectNode != null && selectNode.CanUsePlaybackPickfirst;
        }

        /// <summary>
        /// Enabled only for selection nodes while the recorder's Recording flag is clear, which
        /// matches the stopped-only check in OnNewSelection.
        /// </summary>
        protected virtual void UpdateItemNewSelection(MenuItem item)
        {
            item.IsEnabled = (m_iNode is ISelectObjectsNode) && (RecorderServices.Instance().RecorderFlags & RecorderFlags.Recording) == 0;
        }

        protected virtual void UpdateItemAllPointRelative(MenuItem item)
        {
            // Non-macro nodes are passed as null here, since the as-cast yields null.
            var state = SeldaNorUtil.GetPointsRelativeState(m_iNode as IMacroNode);
            item.IsEnabled = state != SeldaNorUtil.RelativeState.NonePointsCanRelative;
            item.IsChecked = state == SeldaNorUtil.RelativeState.AllPointsAreRelative;
        }

        protected virtual void UpdateItemEditValue(MenuItem item)
        {
            IEditable editable = m_iNode as IEditable;
            item.IsEnabled = editable != null && editable.IsEditable == true;
        }

        protected virtual void UpdateItemInsertBasePoint(MenuItem item)
        {
            item.IsEnabled = CanInsertBasePoint;
        }

        /// <summary>
        /// Depth-first search by reference: it returns this node if it wraps the given INode,
        /// otherwise the first matching child, otherwise the first match found inside each child's
        /// subtree in order. It returns null when nothing matches.
        /// </summary>
        public IUiNode FindChildNode(INode node)
        {
            IUiNode iNode = null;
            if (INode == node)
                return this;
            foreach (var baseNode in Children)
            {
                if (baseNode.INode == node)
                    return baseNode;

                iNode = (baseNode as BaseUiNode).FindChildNode(node);
                if (iNode != null)
                    return iNode;
            }
            return iNode;
        }
    }
}
