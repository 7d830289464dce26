// Stand-in for the CAD system: the internal window namespace of its user interface library, which part 021 imports and takes nothing
// from; a namespace exists in an assembly only through a type, so it holds this one, which nothing uses.
namespace Autodesk.Internal.Windows
{
    internal static class Namespace
    {
    }
}
