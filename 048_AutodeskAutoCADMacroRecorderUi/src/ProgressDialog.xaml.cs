/*
 * Shows a modeless progress window whose title-bar close box and system menu are removed once it
 * loads. The bar starts hidden at 0 of 100. setProgressRange sets the step count and reveals the
 * bar, completeOne advances it by one step, and CloseNonBlocking closes the window.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Interop;
using Autodesk.AutoCAD.Runtime;
using Microsoft.Win32;
using Autodesk.AutoCAD.Internal.Forms;

using System.Linq;
using Autodesk.AutoCAD.ApplicationServices.Core;
using System.Windows.Markup;
using Microsoft.Win32.SafeHandles;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public partial class ProgressDialog : Window, IComponentConnector
    {
        /// <summary>
        /// Win32 calls used to read and rewrite the window style bits.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        static extern int GetWindowLong(IntPtr hWnd, int nIndex);

        [DllImport("user32.dll")]
        static extern int SetWindowLong(IntPtr hWnd, int nIndex, int dwNewLong);

        private const int GWL_STYLE = -16;
        private const int WS_SYSMENU = 0x80000;

        /// <summary>
        /// Consturctor
        /// </summary>
        public ProgressDialog()
        {
            InitializeComponent();
            Loaded += new RoutedEventHandler(ToolWindow_Loaded);
            progressBar.Minimum = 0;
            progressBar.Maximum = 100;
            progressBar.Value = 0;
            // Stays hidden until setProgressRange supplies a real range.
            progressBar.Visibility = Visibility.Hidden;
        }

        private void ToolWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // disable close button from system menu
            IntPtr handle = new WindowInteropHelper(this).Handle;
            // The native handle exists only once the window has loaded. Clearing the WS_SYSMENU
            // bit removes the system menu along with its close box.
            SetWindowLong(handle, GWL_STYLE, GetWindowLong(handle, GWL_STYLE) & ~WS_SYSMENU);
        }

        /// <summary>
        /// Display Window in Non-Blocking Mode.
        /// </summary>
        public void ShowNonBlocking()
        {
            Show();
        }

        public void setProgressRange(int max)
        {   
            // Minimum stays 0, so max is the number of completeOne calls that fill the bar.
            progressBar.Maximum = max;
            progressBar.Visibility = Visibility.Visible;
        }
               
        public void CloseNonBlocking()
        {
            this.Close();
        }

        public void completeOne()
        {
            // Advances one step; the ProgressBar keeps Value from going past Maximum. UpdateLayout
            // runs a layout pass right away instead of waiting for the dispatcher.
            progressBar.Value++;
            progressBar.UpdateLayout();
        }
    }
}
