using System;
using System.Windows;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using acaddoc = Autodesk.AutoCAD.ApplicationServices.Document;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// Ribbon button that also acts as its own ICommand, so the command's enabled state follows the
    /// recorder mode.
    /// </summary>
    public class PreferenceButtonItem : MrRibbonButton, System.Windows.Input.ICommand
    {
        #region ICommand Members

        // Fields
        private bool mbExecute = true;  // Enabled. Disabled when in playback/recording mode.

        public event EventHandler CanExecuteChanged;

        /// <summary>
        /// This function will return whether the preferences dialog should be enabled or not.
        /// </summary>
        /// <param name="parameter">ICommand interface parameter</param>
        /// <returns>true is enabled.</returns>
        public bool CanExecute(object parameter)
        {
            // Changed only through SetCanExecute, which follows the recorder mode, so the button
            // is usable only while idle.
            return mbExecute;
        }

        /// <summary>
        /// This function will execute the preferences dialog.
        /// </summary>
        /// <param name="parameter">ICommand interface parameter</param>
        public void Execute(object parameter)
        {
            // The dialog is modal and owned by the AutoCAD main window, so this call returns only
            // after the dialog closes.
            PreferenceWindow window = new PreferenceWindow();
            Application.ShowModalWindow(Application.MainWindow.Handle, window, true);
        }
        #region Helpers

        /// <summary>
        /// This function will set whether the preferences dialog should be enabled or not.
        /// </summary>
        /// <param name="bExecute">true to enable the preferences dialog.</param>
        private void SetCanExecute(bool bExecute)
        {
            // CanExecuteChanged is raised only on a real change, so command sources don't requery
            // on every state event.
            if (mbExecute == bExecute)
            {
                return;
            }

            mbExecute = bExecute;

            // Update the state of the menu item.
            if (CanExecuteChanged != null)
            {
                CanExecuteChanged(this, new EventArgs());
            }
        }
        #endregion
        #endregion

        #region Constructor

        /// <summary>
        /// Initialize the Preferences button.
        /// </summary>
        public PreferenceButtonItem()
        {
            ToolTip = SeldaNorUtil.GetToolTip("preferenceToolTip");

            // Registers this instance with the factory and makes it its own command handler, so
            // its CanExecute and Execute back the ribbon button.
            RibbonItemFactory.m_preferenceItem = this;
            CommandHandler = this;
        }
        #endregion

        /// <summary>
        /// This event will be fired whenever there is a change to the current state.
        /// </summary>
        /// <param name="sender">The object that sends this event.</param>
        /// <param name="ea">The event arguments. Contains the newly updated state.</param>
        protected override void m_uiServices_StateChanged(object sender, UiStateChangeEventArgs ea)
        {
            // Filter out selection and combobox selection changes.
            if ((ea.Id == StateChangeEvent.SelectedNodeChanged) ||
                (ea.Id == StateChangeEvent.ComboBoxSelectionChanged) ||
                (ea.Id == StateChangeEvent.UserInputButtonChanged))
            {
                return;
            }
            // With no document data the mode counts as Idle, which keeps the button enabled.
            RecordingMode mode = RecordingMode.Idle;
            UIDocData docData = UiServices.Instance().GetDocData();
            if (docData != null)
            {
                mode = docData.Mode;
            }


            // A repeated event with an unchanged mode is ignored, so the enabled state changes
            // only on a real mode switch.
            if (m_mode == mode)
            {
                return;
            }

            m_mode = mode;

            SetCanExecute(mode == RecordingMode.Idle);
        }

    }
}
