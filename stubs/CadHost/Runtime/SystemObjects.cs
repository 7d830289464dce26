// Stand-in for the CAD system: the host's global objects.
namespace Autodesk.AutoCAD.Runtime
{
    public static class SystemObjects
    {
        public static DynamicLinker DynamicLinker { get; } = new DynamicLinker();

        public static Variables Variables { get; } = new Variables();

        /// <summary>The host's services by name: those of the modules loaded (the stand-in's table and data link modules are its own).</summary>
        public static System.Collections.Generic.HashSet<string> ServiceDictionary { get; } = new System.Collections.Generic.HashSet<string> { "AcadAcTable", "AcadDataLink" };
    }
}
