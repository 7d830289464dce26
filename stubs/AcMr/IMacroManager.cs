// Stand-in for the CAD system's action recorder module: the collection of macros as the user interface reaches it.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IMacroManager
    {
        bool HasMacro(string name);

        MacroProxy GetProxy(string name);
    }
}
