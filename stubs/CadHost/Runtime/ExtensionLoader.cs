// Stand-in for the CAD system: its plug-in loader. DeferredAssemblyLoad tells of each assembly that is
// loaded into the host after the listener was added.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    public static class ExtensionLoader
    {
        private static DeferredAssemblyLoadEventHandler handlers;

        public static event DeferredAssemblyLoadEventHandler DeferredAssemblyLoad
        {
            add
            {
                if (handlers == null)
                    AppDomain.CurrentDomain.AssemblyLoad += OnAssemblyLoad;
                handlers += value;
            }
            remove
            {
                handlers -= value;
                if (handlers == null)
                    AppDomain.CurrentDomain.AssemblyLoad -= OnAssemblyLoad;
            }
        }

        private static void OnAssemblyLoad(object sender, AssemblyLoadEventArgs e)
        {
            handlers?.Invoke(null, new DeferredAssemblyLoadEventArgs(e.LoadedAssembly));
        }
    }
}
