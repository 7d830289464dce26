// Stand-in for the CAD system: its internal scripts namespace, which part 045 imports (nothing in it is called).
namespace Autodesk.AutoCAD.Internal.Scripts
{
    public static class ScriptServices
    {
    }
}
