// Stand-in for the CAD system's drawing-indexing runtime: its application module. The stand-in runtime
// has nothing to load, so starting and ending it do nothing.
namespace Autodesk.AutoCAD.DwgIndx
{
    public class App : Autodesk.AutoCAD.Runtime.IExtensionApplication
    {
        public void Initialize()
        {
        }

        public void Terminate()
        {
        }
    }
}
