// Stand-in for the CAD system: its internal database namespace, which part 021 imports and takes nothing
// from; a namespace exists in an assembly only through a type, so it holds this one, which nothing uses.
namespace Autodesk.AutoCAD.Internal.Database
{
    internal static class Namespace
    {
    }
}
