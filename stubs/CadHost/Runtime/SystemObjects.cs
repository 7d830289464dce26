// Stand-in for the CAD system: the host's global objects.
namespace Autodesk.AutoCAD.Runtime
{
    public static class SystemObjects
    {
        public static DynamicLinker DynamicLinker { get; } = new DynamicLinker();

        public static Variables Variables { get; } = new Variables();
    }
}
