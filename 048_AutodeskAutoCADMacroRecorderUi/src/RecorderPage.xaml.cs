/*
 * Provides a DockPanel of recorder buttons. Each click handler looks up a named item in the page's
 * resources and calls Execute on it with the item itself as the argument. While the page is loaded
 * it listens to UiServices state changes and enables b2, b6 and b7 based on the recording mode. A
 * tooltip handler can block a tooltip from opening when its placeholder already belongs to another
 * logical tree.
 */
using System.Windows.Controls;
using System.Windows;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Windows;
using System.Windows.Markup;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public partial class RecorderPage : DockPanel, IComponentConnector    
    {
        /// <summary>
        /// The UiServices instance is obtained once, when the page is constructed.
        /// </summary>
        private UiServices m_uiServices = UiServices.Instance();

        public RecorderPage()
        {
            InitializeComponent();
        }

        /// <summary>Playing back and the other actions are offered only while the recorder is idle.</summary>
        private void m_uiServices_StateChanged(object sender, UiStateChangeEventArgs ea)
        {
            UIDocData docData = m_uiServices.GetDocData();
            // No document data counts as not idle, so the buttons are also disabled when there is
            // no data to act on.
            bool idle = docData != null && docData.Mode == RecordingMode.Idle;
            b2.IsEnabled = idle;
            b6.IsEnabled = idle;
            b7.IsEnabled = idle;
        }


        private void OnUnload(object sender, RoutedEventArgs e)
        {
            // Delegates compare by target and method, so this new delegate removes the one added
            // in OnLoaded, and an unloaded page stops reacting to state changes.
            m_uiServices.StateChanged -= new UiStateChangeEventHandler(m_uiServices_StateChanged);
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // Each load adds a handler, and each unload removes one, so reloading the page does
            // not stack duplicate handlers.
            m_uiServices.StateChanged += new UiStateChangeEventHandler(m_uiServices_StateChanged);
        }

        #region Private Methods

        private void CreateButtonClicked(object sender, RoutedEventArgs e)
        {
            // The item is looked up by key in this page's resources and passed to its own Execute
            // call.
            RecorderButtonItem button = Resources["RecorderButtonItem"] as RecorderButtonItem;
            button.Execute(button);            
        }

        private void PlaybackButtonClicked(object sender, RoutedEventArgs e)
        {
            PlaybackButtonItem button = Resources["PlaybackButtonItem"] as PlaybackButtonItem;
            button.Execute(button);
        }

        private void UserInputButtonClicked(object sender, RoutedEventArgs e)
        {
            UserInputButtonItem button = Resources["UserInputButtonItem"] as UserInputButtonItem;
            button.Execute(button);
            
        }

        private void UserMessageButtonClicked(object sender, RoutedEventArgs e)
        {
            UserMessageButtonItem button = Resources["UserMessageButtonItem"] as UserMessageButtonItem;
            button.Execute(button);
        }

        private void PreferenceButtonClicked(object sender, RoutedEventArgs e)
        {
            PreferenceButtonItem button = Resources["PreferenceButtonItem"] as PreferenceButtonItem;
            button.Execute(button);
        }

        private void BasePointButtonClicked(object sender, RoutedEventArgs e)
        {
            BasePointButtonItem button = Resources["BasePointButtonItem"] as BasePointButtonItem;
            button.Execute(button);
        }

        private void ManageMacrosButtonClicked(object sender, RoutedEventArgs e)
        {
            ManageMacrosButtonItem button = Resources["ManageMacrosButtonItem"] as ManageMacrosButtonItem;
            button.Execute(button);
        }

        /// <summary>
        /// Event handler of the ButtonToolTipOpening event
        /// </summary>
        /// <param name="sender">event sender</param>
        /// <param name="e">event arguments</param>
        private void ButtonToolTipOpening(object sender, RoutedEventArgs e)
        {
            FrameworkElement element = sender as FrameworkElement;
            if (element == null)
                return;
            
            // If the ToolTip is already configured we don't want to setup a new one
            if (ToolTipService.GetToolTip(element) is ToolTip)
                return;
            
            // If the button is just a placeholder for the original one (which is disabled to show in palettes)
            DependencyObject placeHolder = ToolTipService.GetToolTip(element) as DependencyObject;
            // Only tooltip values that are dependency objects are examined further.
            if (placeHolder == null)
                return;

            // We found a tool tip obsolete conditions (like menus) - disable the original ribbon tooltip
            if (LogicalTreeHelper.GetParent(placeHolder) != null)
                e.Handled = true;
            
        }
        #endregion

    }
}
