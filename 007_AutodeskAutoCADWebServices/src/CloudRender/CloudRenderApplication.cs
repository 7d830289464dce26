/*
 * AutoCAD extension entry point. On load it configures the service clients before initializing
 * InfoCenterManager, and on unload it disposes that manager.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.WebServices.Clients;

namespace Autodesk.AutoCAD.WebServices.CloudRender
{
  public class CloudRenderApplication : IExtensionApplication
  {
    public void Initialize()
    {
      ServiceConfigurator.Configure();
      InfoCenterManager.Current.Initialize();
    }

    public void Terminate()
    {
      InfoCenterManager.Current.Dispose();
    }
  }
}
