// Stand-in for the CAD system: its internal runtime namespace, which part 026 imports (nothing in it is called).
namespace Autodesk.AutoCAD.Internal.Runtime
{
    public static class RuntimeServices
    {
    }
}
