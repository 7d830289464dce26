// Stand-in for the CAD system: the assembly that its loader has just loaded.
namespace Autodesk.AutoCAD.Runtime
{
    public class DeferredAssemblyLoadEventArgs : System.EventArgs
    {
        internal DeferredAssemblyLoadEventArgs(System.Reflection.Assembly assembly)
        {
            LoadedAssembly = assembly;
        }

        public System.Reflection.Assembly LoadedAssembly { get; }
    }
}
