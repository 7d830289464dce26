// Stand-in for the CAD system's action recorder module: a line typed on the command line.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class CommandLineNode : Node
    {
    }
}
