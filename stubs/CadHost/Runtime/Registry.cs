// Stand-in for the CAD system: its wrapper of the registry's root keys. It hands on to the system
// registry (under Mono, the registry files in the user's profile).
namespace Autodesk.AutoCAD.Runtime
{
    public static class Registry
    {
        public static RegistryKey CurrentUser { get; } = new RegistryKey(Microsoft.Win32.Registry.CurrentUser);

        public static RegistryKey LocalMachine { get; } = new RegistryKey(Microsoft.Win32.Registry.LocalMachine);
    }
}
