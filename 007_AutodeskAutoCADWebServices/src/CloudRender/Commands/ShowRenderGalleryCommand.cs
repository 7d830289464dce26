using System;
using System.Diagnostics;
using System.Windows.Input;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.WebServices.Clients.Neon;

namespace Autodesk.AutoCAD.WebServices.CloudRender.Commands
{
    /// <summary>
    /// Opens the render gallery in the browser: the signed-in user's gallery, else the gallery's
    /// start page. The InfoCenter menu entry and the balloons run it.
    /// </summary>
    public class ShowRenderGalleryCommand : ICommand
    {
        public event EventHandler CanExecuteChanged
        {
            add { }
            remove { }
        }

        public bool CanExecute(object parameter)
        {
            return true;
        }

        public void Execute(object parameter)
        {
            string user = WSUtils.GetLoginUserName();
            Process.Start(user == null ? NeonClient.MyGalleryUrl : NeonClient.GetMyGalleryUrlForUser(user));
        }
    }
}
