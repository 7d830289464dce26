// Stand-in for the CAD system: its tool palette namespace, which part 021 imports and takes nothing
// from; a namespace exists in an assembly only through a type, so it holds this one, which nothing uses.
namespace Autodesk.AutoCAD.Windows.ToolPalette
{
    internal static class Namespace
    {
    }
}
