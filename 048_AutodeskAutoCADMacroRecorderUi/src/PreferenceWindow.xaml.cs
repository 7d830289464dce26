using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interop;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;
using Microsoft.Win32;
using Autodesk.AutoCAD.Internal.Forms;

using System.Linq;
using Autodesk.AutoCAD.ApplicationServices.Core;
using System.Windows.Markup;
using Microsoft.Win32.SafeHandles;
using Autodesk.AutoCAD.MacroRecorder;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public partial class PreferenceWindow : Window, IComponentConnector
    {
        private HelpProvider m_helpProvider;

        /// <summary>
        /// Constructor
        /// </summary>
        public PreferenceWindow()
        {
            this.InitializeComponent();
            m_helpProvider = new HelpProvider();
            m_helpProvider.HelpTopic = "ActionRecorderPreferencesDialog";
            LoadPreference();
            this.ShowInTaskbar = false;
        }

        /// <summary>
        /// Event handler for OK button
        /// </summary>
        /// <param name="sender">Event Sender</param>
        /// <param name="e">Event Arguments</param>
        private void OnOK(Object sender, RoutedEventArgs e)
        {
            // Preferences are written only on OK. Cancel and Escape leave ACTUI unchanged.
            StorePreference();
            this.Close();
        }

        /// <summary>
        /// Event handler for cancel button
        /// </summary>
        /// <param name="sender">Event Sender</param>
        /// <param name="e">Event Arguments</param>
        private void OnCancel(Object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Event handler for help button
        /// </summary>
        /// <param name="sender">event sender</param>
        /// <param name="e">event arguments</param>
        private void OnHelp(object sender,RoutedEventArgs e)
        {
            m_helpProvider.InvokeHelp();
        }


        /// <summary>
        /// Event handler for key-down
        /// </summary>
        /// <param name="sender">event sender</param>
        /// <param name="args">KeyEventArgs</param>
        public void OnKeyDown(object sender, KeyEventArgs args)
        {
            // Handled stops the key from routing further. Escape closes without storing.
            if (args.Key == Key.F1)
            {
                args.Handled = true;
                m_helpProvider.InvokeHelp();
                
            }
            if (args.Key == Key.Escape)
            {
                args.Handled = true;
                OnCancel(sender, args);
            }
        }
        /// <summary>
        /// Load preference from data store.
        /// </summary>
        private void LoadPreference()
        {
            // ACTUI holds the Preference flags as a bit mask. Each check box reflects one bit.
            SeldaNorUtil.Preference userPreference = (SeldaNorUtil.Preference)System.Convert.ToInt16(Application.GetSystemVariable("ACTUI"));
            ExpandOnPlayback.IsChecked = Convert.ToBoolean(userPreference & SeldaNorUtil.Preference.ExpandOnPlayback);
            ExpandOnRecording.IsChecked = Convert.ToBoolean(userPreference & SeldaNorUtil.Preference.ExpandOnRecording);
            PromptForName.IsChecked = Convert.ToBoolean(userPreference & SeldaNorUtil.Preference.PromptForName);
        }
        /// <summary>
        /// Store preference to data store.
        /// </summary>
        private void StorePreference()
        {
            // The mask is rebuilt from zero, so unchecked boxes clear their bit. Any ACTUI bits
            // beyond these three flags are also cleared on save.
            SeldaNorUtil.Preference userPreference = 0;
            // Comparing to true treats a null (indeterminate) check box as unchecked.
            if (ExpandOnPlayback.IsChecked == true)
                userPreference |= SeldaNorUtil.Preference.ExpandOnPlayback;
            if (ExpandOnRecording.IsChecked == true)
                userPreference |= SeldaNorUtil.Preference.ExpandOnRecording;
            if (PromptForName.IsChecked == true)
                userPreference |= SeldaNorUtil.Preference.PromptForName;
            Application.SetSystemVariable("ACTUI", (int)userPreference);
        }
        /// <summary>
        /// Show as modal window.
        /// </summary>
        public void ShowModalWindow()
        {
            // Application.ShowModalWindow shows the window modally over the AutoCAD main window.
            Application.ShowModalWindow(this);
        }
    }
}
