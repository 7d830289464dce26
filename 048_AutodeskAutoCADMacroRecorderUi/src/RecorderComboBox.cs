using System;
using System.Windows.Controls;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.MacroRecorder;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// A combo box of saved macros. It switches the UI display state to match the selected macro.
    /// </summary>
    internal class RecorderComboBox: ComboBox
    {
        public RecorderComboBox()
        {
            MaxDropDownHeight = m_dropDownHeight;
            // The static field holds the most recently constructed combo box. Only that instance
            // reacts to selection changes.
            m_activeCombo = this;
        }

        /// <summary>
        /// Event handler of the context menu opening event
        /// </summary>
        /// <param name="e">event arguments</param>
        protected override void OnContextMenuOpening(ContextMenuEventArgs e)
        {
            base.OnContextMenuOpening(e);
            // Marking the event handled suppresses the context menu on the combo box.
            e.Handled = true;
        }

        /// <summary>
        /// Event handler of the Drop Down Opened event
        /// </summary>
        /// <param name="e">Event Arguments</param>
        protected override void OnDropDownOpened(EventArgs e)
        {
            base.OnDropDownOpened(e);
            UiServices.Instance();
        }

        /// <summary>
        /// event handler of the selection changed event
        /// </summary>
        /// <param name="e">event arguments</param>
        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);

            // We should only respond to the message if we have a valid combo box and 
            // the ribbon is still active.  Otherwise m_activeCombo will be the last item.
            if (m_activeCombo != this)
                return;
            if (!RibbonItemFactory.IsAcMrLoaded)
                return;
            OnSelectionChanged();    
        }        

        /// <summary>
        /// Event hander, which will be called when we have a different selection.
        /// </summary>
        private void OnSelectionChanged()
        {
            string selected = SelectedItem as string;
            
            // select Manage Keyboard Macros ..., show accordingly content
            if (RecorderComboBoxItem.IsManageDialogItem(selected))
            {
                // The manage entry is never left selected. The previous macro is restored if it
                // still exists; otherwise the selection is cleared. Either assignment re-enters
                // this handler as an ordinary selection.
                if (RibbonItemFactory.ComboboxItem.MacroList.Contains(m_preSelected))
                    SelectedItem = m_preSelected;
                else
                    SelectedItem = null;
                Document doc = Application.DocumentManager.MdiActiveDocument;
                if (doc != null)
                    RibbonItemCmdHelper.RibbonItemSendStringToExecute(doc, "'_ACTMANAGER" + "\n" ,true,false,true);                
                return;
            }
            else
                m_preSelected = selected;
            
            // normal selection on recorder box combo.
            string macroName = selected;
            UIDisplayState previousState = UiServices.Instance().GetCurrentDisplayState();
            // Previous and new state are the same. Only the macro name carries the change to
            // listeners.
            UiStateChangeEventArgs eventArgs = new UiStateChangeEventArgs(StateChangeEvent.ComboBoxSelectionChanged,
                                                                          previousState,
                                                                          previousState,
                                                                          macroName);
            UiServices.Instance().FireStateChanged(eventArgs);

            // While recording, the selection is announced but the display state is left unchanged.
            if (UiServices.Instance().GetDocData() != null &&
                UiServices.Instance().GetDocData().Mode == RecordingMode.Recording)
            {
                return;
            }
            else
            {
                if (string.IsNullOrEmpty(macroName))
                {
                    UiServices.Instance().SetDisplayState(UIDisplayState.NullState);
                }
                else
                {
                    // An empty name or an unknown macro both fall back to NullState.
                    IMacroNode node = RecorderServices.Instance().Macros.GetMacro(macroName, true);
                    if (node == null)
                        UiServices.Instance().SetDisplayState(UIDisplayState.NullState);
                    else
                        UiServices.Instance().SetDisplayState(node);
                }
            }           
        }

        private const double m_dropDownHeight = 224;

        private string m_preSelected = null;
       
       static private RecorderComboBox m_activeCombo;
    }
}
