// Stand-in for the CAD system's action recorder module: its start in the host: the macros of the folder become commands.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class RecorderModule : Autodesk.AutoCAD.Runtime.IExtensionApplication
    {
        public void Initialize()
        {
            RecorderServices.Instance().Macros.Load();
        }

        public void Terminate()
        {
        }
    }
}
