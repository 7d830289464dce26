// Stand-in for the CAD system: a listener of its plug-in loader.
namespace Autodesk.AutoCAD.Runtime
{
    public delegate void DeferredAssemblyLoadEventHandler(object sender, DeferredAssemblyLoadEventArgs e);
}
