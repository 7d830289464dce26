/*
 * Declares a dual-interface COM contract for a splash window that can be shown or hidden and set
 * to close itself after a delay.
 */
using System;
using System.Runtime.InteropServices;


namespace Galtarix.AscentCapture.UserInterface
{
    [Guid("92EAD49C-B812-41bd-978F-E59D63B39FD6")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ISplashForm
    {
        void Hide();
        void Show();
        bool EnableAutoClose { get; set; }
        int AutoCloseDelay { get; set; }
    }
}
