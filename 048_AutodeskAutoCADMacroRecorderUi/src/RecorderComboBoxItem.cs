/*
 * Fills the Action Recorder ribbon combo box with macro names laid out as MRU names, a Separator,
 * all macro names, another Separator, and the manage-macros entry last, with each Separator
 * present only when its section is non-empty. The constructor seeds the selection with the latest
 * MRU action read from the registry and registers the item with RibbonItemFactory.
 * SetupEventListener rebuilds the list and subscribes to UiServices events. MRU and collection
 * events then patch the list in place, using index arithmetic that depends on that layout, while
 * state-change events move the selection.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.Ribbon;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Windows;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public class RecorderComboBoxItem : RibbonItem
    {
        /// <summary>
        /// The manage entry is both the last list item and the marker that ManageDialogIndex and
        /// IsManageDialogItem look for with an ordinal comparison.
        /// </summary>
        protected static readonly string ManagerDialog = LocalResources.MANAGE_ACTION_MACROS;

        protected RecordingMode m_mode;

        public RecorderComboBoxItem()
        {
            // Without AcMr loaded, no handler is attached, so the list holds at most the MRU name
            // added below and nothing updates it.
            if (RibbonItemFactory.IsAcMrLoaded)
            {
                SetupEventListener();
            }

            ToolTip = LocalResources.TOOL_COMBOBOX_CONTENT;

            // Gets the last non-empty string value under the MRU registry key, or null when the
            // key is absent. The Contains check keeps the name from appearing twice if
            // SetupEventListener already built the list.
            string strMacroName = SeldaNorUtil.FindLatestActionInMRU();
            if (strMacroName != null)
            {
                if (!m_macrolist.Contains(strMacroName))
                {
                    m_macrolist.Add(strMacroName);
                }
                SelectedMacro = strMacroName;
            }
            RibbonItemFactory.m_comboboxItem = this;
        }

        public void SetupEventListener()
        {
            // The selection is saved before the rebuild and restored afterwards, so it survives
            // the Clear inside BuildMacroNameComboList.
            string strOldName = SelectedMacro;
            BuildMacroNameComboList();
            SelectedMacro = strOldName;
            UiServices.Instance().StateChanged += new UiStateChangeEventHandler(
                m_uiServices_StateChanged);
            UiServices.Instance().MacroMRUListChanged += new MacroMRUListEventHandler(
                macroMgr_MacroMRUListModified);
            UiServices.Instance().MacroNameCollectionChanged += new MacroNameCollectionEventHandler(
                macroMgr_MacroCollectionModified);
        }
        #region Properties

        private string mSelectedMacro;
        public string SelectedMacro
        {
            get
            {
                return mSelectedMacro;
            }
            set
            {
                // Change notification is raised only when the value really differs, using
                // case-sensitive string equality.
                if (mSelectedMacro != value)
                {
                    mSelectedMacro = value;
                    NotifyPropertyChanged("SelectedMacro");
                }
            }
        }

        /// <summary>
        /// Items are typed as object because the list mixes name strings with Separator controls.
        /// </summary>
        private ObservableCollection<Object> m_macrolist = new ObservableCollection<Object>();
        public ObservableCollection<Object> MacroList
        {
            get
            {
                return m_macrolist;
            }
        }
        #endregion

        protected void m_uiServices_StateChanged(object sender, UiStateChangeEventArgs ea)
        {
            if (!DebugUtil.Verify(ea != null, "Argument ea can not be null!"))
            {
                return;
            }
            RecordingMode mode = RecordingMode.Idle;
            UIDocData docData = UiServices.Instance().GetDocData();
            if (docData != null)
            {
                mode = docData.Mode;
            }

            // Only Switch and Reset move the selection, and never while recording. A node whose
            // label is not in the list leaves the selection as it is, while a null node clears it.
            if ((ea.Id == StateChangeEvent.Switch) || (ea.Id == StateChangeEvent.Reset))
            {
                if (mode != RecordingMode.Recording)
                {
                    UiMacroNode uiNode = ea.NewState.UiMacroNode;
                    if (uiNode != null)
                    {
                        if (MacroList.Contains(uiNode.Label))
                        {
                            SelectedMacro = uiNode.Label;
                        }
                    }
                    else
                    {
                        SelectedMacro = null;
                    }
                }
            }
        }

        /// <summary>
        /// Example: MRU [A, B] and names [A, C] give A, B, Separator, A, C, Separator, manage
        /// entry, so a name can appear in both sections. With both lists empty only the manage
        /// entry remains.
        /// </summary>
        private void BuildMacroNameComboList()
        {
            m_macrolist.Clear();
            foreach (string str in UiServices.Instance().RecorderServices.Macros.MRUList)
            {
                m_macrolist.Add(str);
            }

            if (UiServices.Instance().RecorderServices.Macros.MRUList.Count > 0)
            {
                m_macrolist.Add(new Separator());
            }

            foreach (string str in UiServices.Instance().RecorderServices.Macros.MacroNames)
            {
                m_macrolist.Add(str);
            }

            if (UiServices.Instance().RecorderServices.Macros.MacroNames.Count > 0)
            {
                m_macrolist.Add(new Separator());
            }

            m_macrolist.Add(ManagerDialog);
        }

        /// <summary>
        /// Inserts the name into the macro-name section in case-insensitive order without
        /// duplicates. The section starts after the MRU names plus their separator. Example: list
        /// A, B, Sep, C, E, Sep, Manage with MRU count 2 gives a start of 3; adding D passes C,
        /// stops at E and inserts at 4.
        /// </summary>
        private void AddMacroNameToCombo(string strMacroName)
        {
            if (!DebugUtil.Verify(!string.IsNullOrEmpty(strMacroName)))
            {
                return;
            }

            int iMgrIndex = ManageDialogIndex;
            int nFirstNodeIndex = UiServices.Instance().RecorderServices.Macros.MRUList.Count;
            if (nFirstNodeIndex > 0)
            {
                nFirstNodeIndex++;
            }

            int i = nFirstNodeIndex;
            for (; i < iMgrIndex; i++)
            {
                if (m_macrolist[i] is Separator)
                {
                    m_macrolist.Insert(i, strMacroName);
                    break;
                }
                string strCurrent = m_macrolist[i] as string;
                DebugUtil.Verify(!string.IsNullOrEmpty(strCurrent));
                int n = string.Compare(strMacroName, strCurrent, StringComparison.OrdinalIgnoreCase);
                if (n < 0)
                {
                    m_macrolist.Insert(i, strMacroName);
                    break;
                }
                else if (n == 0)
                {
                    // An equal name, ignoring case, is already present, so nothing is inserted.
                    return;
                }
            }
            // Reached when no separator or larger name ended the scan, as with an empty name
            // section, where the start index equals the manage index; the name then goes just
            // before the manage entry.
            if (i >= iMgrIndex)
            {
                m_macrolist.Insert(iMgrIndex, strMacroName);
            }
        }

        // This function will be called when a new Macro is added, removed or renamed from the Macro collection.
        private void macroMgr_MacroCollectionModified(object senderNode, MacroProxyModifiedEventArgs ea)
        {
            if (!DebugUtil.Verify(ea != null))
            {
                return;
            }

            // A whole-collection change rebuilds the list. Every other event needs a proxy.
            if (ea.Id == MacroProxyModifiedEventArgs.EventId.CollectionModified)
            {
                BuildMacroNameComboList();
                return;
            }

            if (!DebugUtil.Verify(ea.Proxy != null))
            {
                return;
            }

            switch (ea.Id)
            {
                case MacroProxyModifiedEventArgs.EventId.Deleted:
                    // Removal scans from the MRU count onward, so it skips the MRU names. When the
                    // last macro name goes, the separator just before the manage entry is dropped.
                    RemoveMacroNameFromCombo(ea.Proxy.Name, false);
                    if ((UiServices.Instance().RecorderServices.Macros.MacroNames.Count == 0) &&
                        DebugUtil.Verify(m_macrolist[m_macrolist.Count - 2] is Separator))
                    {
                        m_macrolist.RemoveAt(m_macrolist.Count - 2);
                    }
                    break;
                case MacroProxyModifiedEventArgs.EventId.Renamed:
                    // The new name is added only if the old one was found, and it is placed in
                    // sorted order rather than in the old slot.
                    if (RemoveMacroNameFromCombo(ea.OriginalMacroName, false))
                    {
                        AddMacroNameToCombo(ea.Proxy.Name);
                    }
                    break;
                case MacroProxyModifiedEventArgs.EventId.Added:
                    AddMacroNameToCombo(ea.Proxy.Name);
                    // The first macro name needs the separator that sits before the manage entry.
                    if (UiServices.Instance().RecorderServices.Macros.MacroNames.Count == 1)
                    {
                        m_macrolist.Insert(m_macrolist.Count - 1, new Separator());
                    }
                    break;
                case MacroProxyModifiedEventArgs.EventId.Opened:
                    // Pushes the selected macro's node to the display, or the null state when
                    // nothing is selected.
                    if (SelectedMacro != null)
                    {
                        IMacroNode macro = UiServices.Instance().RecorderServices.Macros.GetMacro(SelectedMacro, true);
                        UiServices.Instance().SetDisplayState(macro);
                    }
                    else
                    {
                        UiServices.Instance().SetDisplayState(UIDisplayState.NullState);
                    }
                    break;
            }
        }

        // This function is on the event of change of the MRU list, and will update the combo box with 
        // above action.
        // There are two cases:
        // 1. A new node is added to the list into MRU list.
        // 2. there is an existing node in MRU list changed into a new node.
        private void macroMgr_MacroMRUListModified(object sender, MacroMRUListEventArgs ea)
        {
            if (!DebugUtil.Verify(ea != null))
            {
                return;
            }
            int index;
            switch (ea.Id)
            {
                // add to mru list
                case MacroMRUListEventArgs.EventId.ActionAdded:
                    // The MRU section mirrors MRUList positions, so the name's MRUList index is
                    // its combo index. The first MRU entry also needs the separator after it, and
                    // an entry at the top becomes the default selection.
                    index = UiServices.Instance().RecorderServices.Macros.MRUList.IndexOf(ea.MacroName);
                    if (!DebugUtil.Verify(-1 != index))
                    {
                        return;
                    }

                    m_macrolist.Insert(index, ea.MacroName);
                    if (UiServices.Instance().RecorderServices.Macros.MRUList.Count == 1)
                    {
                        m_macrolist.Insert(index + 1, new Separator());
                    }
                    if (index == 0)
                    {
                        ActivateDefaultMarco();
                    }
                    break;

                // remove from mru list
                case MacroMRUListEventArgs.EventId.ActionRemoved:
                    // After a removal leaves the MRU list empty, the leading separator at index 0
                    // is dropped.
                    RemoveMacroNameFromCombo(ea.MacroName, true);
                    if ((UiServices.Instance().RecorderServices.Macros.MRUList.Count == 0) && DebugUtil.Verify(m_macrolist[0] is Separator))
                    {
                        m_macrolist.RemoveAt(0);
                    }
                    break;

                // re-execute
                case MacroMRUListEventArgs.EventId.ActionActivated:
                    if (!DebugUtil.Verify(m_macrolist.Contains(ea.MacroName), "Item not found!"))
                    {
                        return;
                    }

                    // The MRUList index is only used if the combo item at that index is this name.
                    // Otherwise the name's first occurrence is moved to the top and index 0 is
                    // selected.
                    index = UiServices.Instance().RecorderServices.Macros.MRUList.IndexOf(ea.MacroName);

                    // if MRUList doesn't match the content of this combo box. A work around for now.
                    if (m_macrolist[index] as string != ea.MacroName)
                    {
                        int nCurrentIndex = m_macrolist.IndexOf(ea.MacroName);
                        m_macrolist.Move(nCurrentIndex, 0);
                        index = 0;
                    }

                    SelectedMacro = m_macrolist[index] as string;

                    break;
            }
        }

        /// <summary>
        /// A manage index of 1 or less (list is just the manage entry, one item plus manage, or
        /// manage missing at -1) clears the selection. Otherwise item 0 is selected, which yields
        /// null if that item is a Separator. Example: A, Sep, Manage has manage index 2, so A is
        /// selected.
        /// </summary>
        internal void ActivateDefaultMarco()
        {
            if (m_macrolist.Count > 0)
            {
                if (ManageDialogIndex <= 1)
                {
                    SelectedMacro = null;
                }
                else
                {
                    SelectedMacro = m_macrolist[0] as string;
                }
            }
        }

        private bool RemoveMacroNameFromCombo(string strMacroName, bool bFromMRU)
        {
            if (!DebugUtil.Verify(!string.IsNullOrEmpty(strMacroName)))
            {
                return false;
            }

            // Searching the MRU names covers the indexes below the MRU count plus one, capped at
            // the list length. Otherwise the search starts at the MRU count; non-string items are
            // skipped.
            int nStartIndex = 0;
            int nEndIndex = m_macrolist.Count;
            if (bFromMRU)
            {
                nEndIndex = Math.Min(UiServices.Instance().RecorderServices.Macros.MRUList.Count + 1, nEndIndex);
            }
            else
            {
                nStartIndex = UiServices.Instance().RecorderServices.Macros.MRUList.Count;
            }

            for (int i = nStartIndex; i < nEndIndex; i++)
            {
                string pNode = m_macrolist[i] as string;
                if ((pNode != null) && (string.Compare(pNode, strMacroName, StringComparison.OrdinalIgnoreCase) == 0))
                {
                    m_macrolist.RemoveAt(i);
                    // The default is only re-chosen when nothing was selected, so a removed name
                    // that was the selection stays selected.
                    if (SelectedMacro == null)
                    {
                        ActivateDefaultMarco();
                    }
                    return true;
                }
            }

            return false;
        }

        public static bool IsManageDialogItem(object item)
        {
            if (item == null)
            {
                return false;
            }

            // Any item whose ToString text equals the manage entry counts, and a null item never
            // does.
            return string.Compare(item.ToString(), ManagerDialog, StringComparison.Ordinal) == 0;
        }
 
        protected int ManageDialogIndex
        {
            get
            {
                // Returns -1 when the list is empty or the last item is not the manage entry;
                // callers such as AddMacroNameToCombo use the result directly.
                if (m_macrolist.Count <= 0)
                {
                    return -1;
                }

                if (string.Compare(m_macrolist[m_macrolist.Count - 1].ToString(), ManagerDialog, StringComparison.Ordinal) == 0)
                {
                    return m_macrolist.Count - 1;
                }

                return -1;
            }
        }
     }
}
