/*
 * Manages a single WPF window that hosts a RecorderPage, reached through the lazily created
 * instance from Instance(). m_window is null whenever no window exists. Show creates the window on
 * demand and hands it to AutoCAD as a modeless child of the main window. Closing, whether through
 * CloseWindow or by the user, clears m_window so that the next Show builds a fresh window.
 */
using System;
using System.Windows;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Microsoft.Win32;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Autodesk.AutoCAD.MacroRecorderUi
{    
    public class RecorderModalessWindow
    {
        private Window m_window = null;

        private static RecorderModalessWindow m_this = null;

        public RecorderModalessWindow()
        {
        }

        public bool Visible
        {
            get
            {
                // Counts as visible only when a window exists and its Visibility is Visible, so
                // hidden or collapsed counts as not visible.
                if (m_window == null || m_window.Visibility != Visibility.Visible)
                    return false;
                return true;
            }
            set
            {
                if (value)
                    Show();
                else
                    CloseWindow();
            }
        }

        internal void ToggleWindow()
        {
            if (m_window == null)
            {
                Show();
                return;
            }
            
            // An existing window that is not visible is shown again rather than recreated.
            if (m_window.Visibility == Visibility.Visible)
                CloseWindow();
            else
                Show();
        }

        private void OnClosed(Object sender, EventArgs e)
        {
            // A closed WPF Window cannot be shown again, so the reference is dropped and Show will
            // create a new one.
            m_window = null;
        }

        public void Show()
        {
            if (m_window == null)
            {
                m_window = new Window();
                m_window.ShowInTaskbar = false;
                m_window.Content = new RecorderPage();
                m_window.Closed += new EventHandler(OnClosed);
                m_window.Visibility = System.Windows.Visibility.Visible;

                m_window.MinHeight = 290;
                m_window.MinWidth = 260;
                m_window.Height = 430;
                m_window.Width = 260;
            }
            // Runs on every call, even for an existing window, and focus is then handed back to
            // the AutoCAD main frame.
            Application.ShowModelessWindow(Application.MainWindow.Handle, m_window, true);
            SeldaNorUtil.SetFocusToAcadMainFrame();
        }

        public void CloseWindow()
        {
            if (m_window != null)
            {
                m_window.Close();
                m_window = null;
            }
        }

        public static RecorderModalessWindow Instance()
        {
            if (m_this == null)
                m_this = new RecorderModalessWindow();
            return m_this;
        }            
    }
}
