/*
 * Collects a short message of at most ten lines in a dialog. OK and Cancel both close it, setting
 * IsValidContent to true or false, while F1 opens the "InsertMessageDialog" help topic and Escape
 * takes the Cancel path. Module loads a resource dictionary on first use and caches it in a static
 * field. NameConflictDialog asks whether to skip, replace or keep both for a name conflict and
 * holds the choice in m_action. It forces an arrow cursor while it exists, and only Dispose puts
 * the previous cursor back.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Markup;
using Autodesk.AutoCAD.Internal.Forms;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    ///<summary>
    /// Interaction logic for MessageWindow.xaml
    ///</summary>
    public partial class MessageWindow : Window, IComponentConnector
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public MessageWindow()
        {
        
            this.InitializeComponent();
            // Starts invalid so that a window closed without pressing OK reports no valid content.
            IsValidContent = false;
            this.contentText.Focus();
            ShowInTaskbar = false;
            this.InvalidateArrange();
            this.SizeToContent = SizeToContent.Manual;
            // Selecting everything on Loaded means that typing replaces any text already in the
            // box instead of adding to it.
            this.Loaded += (object e, RoutedEventArgs w) => { this.contentText.SelectAll(); };
            // One provider serves both F1 and the Help button, so the topic only has to be set
            // here.
            m_helpProvider = new HelpProvider();
            m_helpProvider.HelpTopic = "InsertMessageDialog";
        }

        /// <summary>
        /// Event handler for key-up
        /// </summary>
        /// <param name="sender">event sender</param>
        /// <param name="args">KeyEventArgs</param>
        public void OnKeyUp(object sender, KeyEventArgs args)
        {
            if (args.Key == Key.F1)
            {
                args.Handled = true;
                m_helpProvider.InvokeHelp();
            }
            else if (args.Key == Key.Escape)
            {
                args.Handled = true;
                // Escape is routed through OnCancel, so it has exactly the Cancel button's effect:
                // IsValidContent becomes false and the window closes.
                OnCancel(sender, args);
            }
        }
        /// <summary>
        /// Event handler for help button
        /// </summary>
        /// <param name="sender">event sender</param>
        /// <param name="args">event arguments</param>
        public void OnHelp(object sender, EventArgs args)
        {
            m_helpProvider.InvokeHelp();
        }

        /// <summary>
        /// Event handler for cancel button
        /// </summary>
        /// <param name="sender">event sender</param>
        /// <param name="args">event arguments</param>
        public void OnCancel(object sender, EventArgs args)
        {
            m_IsValidContent = false;
            this.Close();
        }

        /// <summary>
        /// Event handler for OK button
        /// </summary>
        /// <param name="sender">event sender</param>
        /// <param name="args">event arguments</param>
        public void OnOk(object sender, EventArgs args)
        {
            m_IsValidContent = true;
            Close();
        }

        /// <summary>
        /// Event handler for content change
        /// </summary>
        /// <param name="sender">event sender</param>
        /// <param name="args">event arguments</param>
        public void OnInput(object sender, EventArgs args)
        {
            // An empty box disables OK, so empty content cannot be accepted through the button.
            if (this.contentText.Text != "")
            {
                okButton.IsEnabled = true;
                // Trimming only runs once the box exceeds m_limitedLineCount lines. For example,
                // pasting 12 lines gives LineCount 12 > 10, and only the first 10 lines are kept.
                if (contentText.LineCount > m_limitedLineCount)
                    TrimContentText(contentText.CaretIndex);
            }
            else
            {
                okButton.IsEnabled = false;
            }
        }

        /// <summary>
        /// Property: IsValid
        /// </summary>
        public bool IsValidContent
        {
            get { return m_IsValidContent; }
            set { m_IsValidContent = value; }
        }

        /// <summary>
        /// Trim text to keep content within a limited lines.
        /// </summary>
        private void TrimContentText(int caretIndex)
        {
            int length = contentText.GetCharacterIndexFromLineIndex(m_limitedLineCount);            
            // Drops the line break that ends the tenth line, so the kept text does not end in an
            // empty eleventh line. In the example, characters 28 and 29 are "\r\n", so length
            // becomes 28.
            if (contentText.Text.Substring(length-2, 2) == "\r\n")
                length -= 2;
            contentText.Text= contentText.Text.Substring(0, length);
            // Replacing Text moves the caret, so it is put back at the position it had before
            // trimming.
            contentText.CaretIndex = caretIndex;
        }

        private const int m_limitedLineCount = 10;
        private bool m_IsValidContent;
        private HelpProvider m_helpProvider;
    }

    internal class Module
    {
        internal static ResourceDictionary Resources
        {
            get
            {
                // The dictionary is loaded once on first access and returned from the static field
                // on every later call.
                if (m_resourceDictionary == null)
                {
                    var uri = new Uri("/SeldaNor;component/Resources/Resources.xaml", UriKind.Relative);
                    m_resourceDictionary = (ResourceDictionary) Application.LoadComponent(uri);
                }
                return m_resourceDictionary;
            }
        }

        private static ResourceDictionary m_resourceDictionary = null;
    }

    public partial class NameConflictDialog : Window, IDisposable
    {
        public enum ConflictAction
        {
            Skip = 0,
            Replace = 1,
            KeepBoth = 2
        };

        private ConflictAction m_action;
        private System.Windows.Input.Cursor m_savedCursor;
        
        /// <summary>
        /// Holds Skip unless the Replace or Keep Both button was pressed, so a window closed any
        /// other way reports Skip.
        /// </summary>
        public ConflictAction GetResult
        {
            get
            {
                return m_action;
            }
        }

        public bool ApplyToAll
        {
            get
            {
                // IsChecked is a nullable bool, and the indeterminate state (null) counts as not
                // applying to all.
                if (applyToAllCheckBox.IsChecked== null)
                    return false;
                return applyToAllCheckBox.IsChecked.Value;
            }
        }

        public NameConflictDialog()
        {
            this.InitializeComponent();     
            m_action = ConflictAction.Skip;
            // The current override cursor is saved before the arrow is forced. Dispose is the only
            // place that restores it, so it must be called once the dialog is done.
            m_savedCursor = Mouse.OverrideCursor;
            Mouse.OverrideCursor = System.Windows.Input.Cursors.Arrow;            
        }

        public void setConfictInfo(string Filename, string dictName)
        {
            // dictName is the first format argument and Filename the second.
            string info = string.Format(LocalResources.ACTM_MIGRATE_NAME_CONFLICT_MSG, dictName, Filename);
            reportMsg.Text = info;
        }

        private void OnSkip(object sender, RoutedEventArgs e)
        {
            m_action = ConflictAction.Skip;
            this.Close();
        }

        private void OnReplace(object sender, RoutedEventArgs e)
        {                
            m_action = ConflictAction.Replace;
            this.Close();
        }

        private void OnKeepBoth(object sender, RoutedEventArgs e)
        {
            m_action = ConflictAction.KeepBoth;
            this.Close();
        }

        public void Dispose()
        {
            System.Windows.Input.Mouse.OverrideCursor = m_savedCursor;
        }        
    }
}
