/*
 * A WPF dialog for editing a recorded macro's name, description and three playback options, which
 * checks the typed name and saves the macro. The constructor fills the controls from the macro and
 * its proxy. The change handlers keep the OK button, the file name box and the description length
 * in step. OnOK turns the name check into either a task dialog with the focus back on the name, or
 * a write-back and save that closes the window. ShowModalDialog shows the window modally, keeps
 * the expander state in per-document data and returns the result that the handlers left in
 * m_optResult.
 */
#nullable disable
using System;
using System.IO;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.MacroRecorder;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public partial class ActionMacroDialog : System.Windows.Window
    {
        #region Member Variables

        /// <summary>
        /// The macro being edited; its fields are only written back on the OK save path.
        /// </summary>
        private IMacroNode m_macro;

        /// <summary>
        /// Returned by ShowModalDialog; it stays CancelMacro unless an OK path sets RecordMacro, so
        /// closing the window any other way reports a cancel.
        /// </summary>
        private ActionMacroDialogResult m_optResult = ActionMacroDialogResult.CancelMacro;

        private HelpProvider m_helpProvider;

        /// <summary>
        /// When true, saves use NoPlayMacro, and a name owned by another macro is refused instead
        /// of being offered for replacement.
        /// </summary>
        private bool m_bForProperties = false;

        /// <summary>
        /// The largest number of lines the description box keeps.
        /// </summary>
        private const int m_limitedLineCount = 10;
        #endregion

        #region Constructor / Destructor

        public ActionMacroDialog(IMacroNode macro)
        {
            InitializeComponent();

            m_macro = macro;
            // The proxy supplies the saved path and the display name; the other settings come from
            // the macro itself.
            MacroProxy proxy = RecorderServices.Instance().Macros.GetProxy(m_macro);

            // Prepare data for the file name box.
            var fileInf = new FileInfo(proxy.PathName);
            // FileInfo splits the proxy path so that the directory goes to the path box and the
            // bare file name with its extension goes to the file name box.
            m_tbFilePath.Text = fileInf.DirectoryName;
            m_tbFileName.Text = fileInf.Name;

            m_tbName.Text = proxy.Name;
            m_tbDesc.Text = macro.MacroDescription;
            m_cbRestoreViewAtInput.IsChecked = macro.RestoreViewAtInput;
            m_cbRestoreViewAfterPlayback.IsChecked = macro.RestoreViewAfterPlayback;
            m_cbCheckInconsistency.IsChecked = macro.CheckInconsistency;

            // Create help object.
            m_helpProvider = new HelpProvider();
            // The topic opened by both F1 and the Help button.
            m_helpProvider.HelpTopic = "ActionMacroDialog";

        }
        /// <summary>
        /// Runs the main constructor first, then switches the dialog to properties mode.
        /// </summary>
        public ActionMacroDialog(IMacroNode macro, bool bForProperties)
            : this(macro)
        {
            m_bForProperties = bForProperties;
        }


        #endregion ////

        #region Public Functions

        /// <summary>
        /// Called after every rejected OK so the whole name is selected and ready to retype.
        /// </summary>
        private void FocusName()
        {
            m_tbName.Focus();
            m_tbName.SelectAll();
        }

        /// <summary>
        /// Did not want to take an arbitrary text length truncation because of internationalization. We are essentially
        /// removing the rest of the content starting from the
        /// text starting from the newline character belonging to the 10th line.
        /// </summary>
        private void TrimContentText(int caretIndex)
        {
            // Line indexes start at zero, so index 10 gives the first character of the eleventh
            // line, which is the first character to drop.
            int lineCharIndex = m_tbDesc.GetCharacterIndexFromLineIndex(m_limitedLineCount);

            // If that character follows a CRLF, the cut moves back two characters so the tenth
            // line's line break is dropped too; for "a\r\nb", the index 3 becomes 1 and "a" is
            // kept.
            if (m_tbDesc.Text.Substring(lineCharIndex - 2, 2) == "\r\n")
                lineCharIndex -= 2;

            // Setting Text raises TextChanged again, but the box then has at most ten lines, so it
            // does not trim a second time. Setting Text also moves the caret, which is why the
            // next line puts it back.
            m_tbDesc.Text = m_tbDesc.Text.Substring(0, lineCharIndex);

            // we are inserting or removing a new character so to preserve the cursor position
            m_tbDesc.CaretIndex = caretIndex;
        }

        #endregion ////

        #region Event Handlers

        private void OnLoad(object sender, RoutedEventArgs e)
        {
            FocusName();

            // only show the tooltip if there is not enough space to show the truncated path
            m_tbFilePath.UpdateLayout();
            // An extent wider than the rendered width means the directory text is clipped, so only
            // then does the tooltip with the full path appear.
            if (m_tbFilePath.RenderSize.Width < m_tbFilePath.ExtentWidth)
            {
                m_ttFilePath.Visibility = Visibility.Visible;
            }
        }

        /// <summary>
        /// Keeps the OK button and the file name preview in step with the name; the name "Door"
        /// shows as "Door" plus MacroFileExt.
        /// </summary>
        private void OnNameChanged(object sender, TextChangedEventArgs e)
        {
            // Disable Ok button when name text box is empty.
            if (string.IsNullOrEmpty(m_tbName.Text))
            {
                m_btOk.IsEnabled = false;
                m_tbFileName.Text = "";
            }
            else
            {
                m_btOk.IsEnabled = true;
                m_tbFileName.Text = m_tbName.Text + MacroRecorder.MacroManager.MacroFileExt;
            }
        }

        // On changing the content text limit the length to limitedLineCount
        public void OnDescriptionChanged(object sender, TextChangedEventArgs args)
        {
            // Trims only once the box wraps or breaks past ten lines, passing the caret position
            // from before the trim.
            if (m_tbDesc.Text != "" && m_tbDesc.LineCount > m_limitedLineCount)
            {
                TrimContentText(m_tbDesc.CaretIndex);
            }
        }

        /// <summary>
        /// Looks up two proxies, one for the macro being edited and one for any macro that already
        /// uses the typed name, and compares them to tell a rename from a clash.
        /// </summary>
        private void OnOK(object sender, EventArgs e)
        {
            IRecorderServices recService = RecorderServices.Instance();
            SaveMacroFlag flags = SaveMacroFlag.None;

            MacroProxy oldMacroProxy = recService.Macros.GetProxy(m_macro);

            // Without a proxy for the edited macro, nothing is checked or saved and the dialog
            // stays open.
            if (!DebugUtil.Verify(oldMacroProxy != null)) return;

            MacroProxy macroProxyForName = recService.Macros.GetProxy(m_tbName.Text);

            MacroNameStatus status = oldMacroProxy.ValidateMacroName(m_tbName.Text);

            // In properties mode the save skips playback; the duplicate-name branch can still
            // replace this flag with OverwriteMacro.
            if (m_bForProperties)
                flags = SaveMacroFlag.NoPlayMacro;

            switch (status)
            {
                case MacroNameStatus.InValidChar:
                    FocusName();
                    break;

                case MacroNameStatus.RestrictName:
                case MacroNameStatus.OSReserveName:
                    recService.TaskDialogUtilities.InvalidName(true, this, status);
                    FocusName();
                    break;

                case MacroNameStatus.NameDuplicatedWithDefaultPath:
                    {
                        // The typed name belongs to this same macro, so there is no conflict and
                        // it goes straight to the save.
                        if (macroProxyForName == oldMacroProxy)
                        {
                            m_optResult = ActionMacroDialogResult.RecordMacro;  // m_macro not changed
                            goto case MacroNameStatus.OK;
                        }

                        if (m_bForProperties)
                        {
                            // The path shown comes from the existing macro if there is one,
                            // otherwise from the default save location for the typed name.
                            var fileInf = new FileInfo(macroProxyForName != null ? macroProxyForName.PathName : MacroManager.GetDefaultSavePath(m_tbName.Text));
                            recService.TaskDialogUtilities.FileNameAlreadyExists(true, this, fileInf.Name, fileInf.FullName);
                            FocusName();
                            break;
                        }

                        // Outside properties mode the user may choose to replace the other macro;
                        // declining sends the focus back to the name.
                        var result = recService.TaskDialogUtilities.NameAlreadyExists(true, this, m_tbName.Text);
                        if (TaskDialogUtil.NameAlreadyExistsChoice.DoNotReplaceMacro == result)
                        {
                            FocusName();
                            break;
                        }

                        // if it is a new macro or it already exists and the user agrees to overwrite it
                        if (macroProxyForName != null)
                        {
                            // When replacing an existing macro, its file at the default save path
                            // is checked; a read-only file stops the save before anything is
                            // removed.
                            String fileName = MacroManager.GetDefaultSavePath(m_tbName.Text);
                            var file = new FileInfo(fileName);
                            if (file.Exists && file.IsReadOnly)
                            {
                                recService.TaskDialogUtilities.Error(true, this, String.Format(MacroRecorder.LocalResources.ERROR_FILE_READONLY, m_tbFileName.Text));
                                FocusName();
                                break;
                            }
                        }

                        // Tells the OK branch to remove the other macro and tells the save to
                        // overwrite.
                        flags = SaveMacroFlag.OverwriteMacro;   // set to Replace.
                    }
                    goto case MacroNameStatus.OK;

                case MacroNameStatus.NameDuplicateWithExistingCommand:
                    recService.TaskDialogUtilities.ConflictWithCommandName(true, this);
                    FocusName();
                    break;

                case MacroNameStatus.InPlayback:
                    if (DebugUtil.Verify(macroProxyForName != null))
                        recService.TaskDialogUtilities.Error(true, this, String.Format(LocalResources.ACTMACRO_INPLAYBACK, m_tbName.Text));
                    FocusName();
                    break;

                case MacroNameStatus.InRecording:
                    // A recording macro's name is accepted only if it is this macro's own name,
                    // compared without regard to case.
                    if (String.Compare(m_macro.Name, m_tbName.Text, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_optResult = ActionMacroDialogResult.RecordMacro; // m_macro not changed
                        goto case MacroNameStatus.OK;
                    }

                    if (DebugUtil.Verify(macroProxyForName != null))
                        recService.TaskDialogUtilities.Error(true, this, String.Format(LocalResources.ACTMACRO_INRECORDING, m_tbName.Text));
                    FocusName();
                    break;

                case MacroNameStatus.OSReservedFile:
                    recService.TaskDialogUtilities.Error(true, this, String.Format(MacroRecorder.LocalResources.ERROR_FILE_OSRESERVED, m_tbFileName.Text));
                    FocusName();
                    break;

                case MacroNameStatus.ReadOnlyFile:
                    recService.TaskDialogUtilities.Error(true, this, String.Format(MacroRecorder.LocalResources.ERROR_FILE_READONLY, m_tbFileName.Text));
                    FocusName();
                    break;

                // Any other status just puts the focus back on the name, without a message.
                default:
                    FocusName();
                    break;
                case MacroNameStatus.OK:
                    {
                        // The clashing macro is removed only when replacing; passing false leaves
                        // its file on disk.
                        if (macroProxyForName != null && macroProxyForName != oldMacroProxy)
                        {
                            // Delete the old macro that will be replaced if necessary
                            if (flags == SaveMacroFlag.OverwriteMacro)
                            {
                                recService.Macros.RemoveMacro(macroProxyForName.Name, false);  // keep file until finishing all steps
                            }
                        }

                        // The name, description and options are written to the live macro before
                        // saving, so they stay applied even if the save fails and the dialog stays
                        // open.
                        oldMacroProxy.Name = m_tbName.Text;
                        m_macro.MacroDescription = m_tbDesc.Text;

                        // IsChecked.Value throws if a checkbox is in the indeterminate state.
                        m_macro.RestoreViewAtInput = m_cbRestoreViewAtInput.IsChecked.Value;
                        m_macro.RestoreViewAfterPlayback = m_cbRestoreViewAfterPlayback.IsChecked.Value;
                        m_macro.CheckInconsistency = m_cbCheckInconsistency.IsChecked.Value;

                        // The dialog stays open only when the save fails and the macro is not
                        // read-only; a read-only macro goes on to close with RecordMacro.
                        if (!recService.Macros.SaveMacro(m_macro, flags) && !oldMacroProxy.ReadOnly)
                        {
                            FocusName();
                            break;
                        }

                        m_optResult = ActionMacroDialogResult.RecordMacro;

                        // Refreshes how the saved macro is shown in the rest of the UI.
                        UiServices.Instance().SetDisplayState(m_macro);

                        Close();
                        break;
                    }
            }
        }

        private void OnCancel(object sender, EventArgs e)
        {
            m_optResult = ActionMacroDialogResult.CancelMacro;
            Close();
        }

        /// <summary>
        /// Marking the key handled stops it from reaching other handlers; Escape acts like the
        /// Cancel button.
        /// </summary>
        private void OnKeyDown(object sender, KeyEventArgs args)
        {
            if (Key.F1 == args.Key)       // helpkey
            {
                args.Handled = true;
                // Show help
                m_helpProvider.InvokeHelp();
                return;
            }

            if (Key.Escape == args.Key)
            {
                args.Handled = true;
                m_optResult = ActionMacroDialogResult.CancelMacro;
                Close();
            }
        }

        private void OnHelp(object sender, EventArgs e)
        {
            // Invoke help.
            m_helpProvider.InvokeHelp();
        }
        #endregion ////



        #region Public Functions

        // Return value of the dialog.
        public ActionMacroDialogResult ShowModalDialog()
        {
            // Without document data the window is never shown and the call reports a cancel.
            UIDocData docData = UiServices.Instance().GetDocData();
            if (!DebugUtil.Verify(docData != null))
                return ActionMacroDialogResult.CancelMacro;

            m_expander.IsExpanded = docData.IsDialogExpanded;

            // Blocks until one of the handlers calls Close, after which the expander state is
            // stored for the next time the dialog opens.
            Application.ShowModalWindow(Application.MainWindow.Handle, this, false);

            docData.IsDialogExpanded = m_expander.IsExpanded;

            return m_optResult;
        }

        // Return value of the dialog.
        public ActionMacroDialogResult ShowModalDialog(System.Windows.Window owner)
        {
            // The same as the overload above, but owned by and centred over the given window
            // instead of the main application window.
            UIDocData docData = UiServices.Instance().GetDocData();
            if (!DebugUtil.Verify(docData != null))
                return ActionMacroDialogResult.CancelMacro;

            Owner = owner;

            m_expander.IsExpanded = docData.IsDialogExpanded;

            // The expander state is loaded before this call and written back after it, exactly as
            // in the other overload.
            Application.ShowModalWindow(owner, this, false);

            docData.IsDialogExpanded = m_expander.IsExpanded;

            return m_optResult;
        }

        #endregion ////
    }
}
