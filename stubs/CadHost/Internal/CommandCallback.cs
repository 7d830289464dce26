// Stand-in for the CAD system: the code of a command that is added while the host runs (Utils.AddCommand).
namespace Autodesk.AutoCAD.Internal
{
    public delegate void CommandCallback();
}
