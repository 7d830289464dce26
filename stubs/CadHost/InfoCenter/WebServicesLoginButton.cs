// Stand-in for the CAD system: the InfoCenter's sign-in button (no window): its drop-down menu items,
// opened by the INFOCENTER command (see InfoCenterToolBar), and its animation, written to the command line.
using System;
using System.Collections.ObjectModel;
using Autodesk.Windows;

namespace Autodesk.Internal.InfoCenter
{
    public class WebServicesLoginButton
    {
        public bool IsLoggedIn => Autodesk.AutoCAD.Internal.WSUtils.IsLoggedIn();

        public Collection<RibbonItem> Items { get; } = new Collection<RibbonItem>();

        public event EventHandler DropDownOpened;

        internal void OpenDropDown()
        {
            DropDownOpened?.Invoke(this, EventArgs.Empty);
        }

        public void StartAnimation(WebServicesAnimationType type)
        {
            InfoCenterToolBar.Show("[sign-in button: " + type + " animation on]");
        }

        public void StopAnimation(WebServicesAnimationType type)
        {
            InfoCenterToolBar.Show("[sign-in button: " + type + " animation off]");
        }
    }
}
