// Stand-in for the CAD system: a ribbon button (the host's WPF ribbon library). A click hands the button
// to its command handler (ICommand.Execute); the runner's RIBBON clicks it with "<item> Click".
using System.Windows.Input;

namespace Autodesk.Windows
{
    public class RibbonButton : RibbonCommandItem
    {
        // Kept as object so that buttons load where WPF is missing (Mono).
        private object orientation;

        public ICommand CommandHandler { get; set; }

        public bool ShowText { get; set; }

        public System.Windows.Controls.Orientation Orientation
        {
            get { return orientation == null ? default(System.Windows.Controls.Orientation) : (System.Windows.Controls.Orientation)orientation; }
            set { orientation = value; }
        }

        /// <summary>The large image that the button shows; a button may give its own.</summary>
        protected virtual System.Windows.Media.ImageSource LargeImageOverride => LargeImage;

        public override void CopyFrom(RibbonItem source)
        {
            base.CopyFrom(source);
            if (source is RibbonButton button)
                ShowText = button.ShowText;
        }

        /// <summary>A click: the command handler runs with the button; false when the button is disabled.</summary>
        public bool Click()
        {
            if (!IsEnabled || CommandHandler == null || !CommandHandler.CanExecute(this))
                return false;
            CommandHandler.Execute(this);
            return true;
        }
    }
}
