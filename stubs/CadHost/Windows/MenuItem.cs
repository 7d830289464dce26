// Stand-in for the CAD system: an item of a context menu, with its submenu.
using System;

namespace Autodesk.AutoCAD.Windows
{
    public class MenuItem
    {
        public MenuItem(string text)
        {
            Text = text;
        }

        public string Text { get; }

        public bool Enabled { get; set; } = true;

        public MenuItemCollection MenuItems { get; } = new MenuItemCollection();

        public event EventHandler Click;

        /// <summary>The host's click on the item (a disabled item does nothing).</summary>
        internal void PerformClick()
        {
            if (Enabled)
                Click?.Invoke(this, EventArgs.Empty);
        }
    }
}
