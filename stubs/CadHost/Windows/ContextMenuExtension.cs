// Stand-in for the CAD system: the items that a plug-in adds to the context menu of a kind of object.
using System;

namespace Autodesk.AutoCAD.Windows
{
    public class ContextMenuExtension
    {
        public string Title { get; set; } = "";

        public MenuItemCollection MenuItems { get; } = new MenuItemCollection();

        /// <summary>Raised when the menu is about to show.</summary>
        public event EventHandler Popup;

        internal void OnPopup()
        {
            Popup?.Invoke(this, EventArgs.Empty);
        }
    }
}
