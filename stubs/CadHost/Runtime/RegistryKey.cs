// Stand-in for the CAD system: its wrapper of a registry key, handing on to the system registry.
namespace Autodesk.AutoCAD.Runtime
{
    public sealed class RegistryKey : System.IDisposable
    {
        private readonly Microsoft.Win32.RegistryKey key;

        internal RegistryKey(Microsoft.Win32.RegistryKey key)
        {
            this.key = key;
        }

        /// <summary>The subkey, or null when it doesn't exist.</summary>
        public RegistryKey OpenSubKey(string name, bool writable)
        {
            Microsoft.Win32.RegistryKey sub = key.OpenSubKey(name, writable);
            return sub == null ? null : new RegistryKey(sub);
        }

        public object GetValue(string name, object defaultValue)
        {
            return key.GetValue(name, defaultValue);
        }

        public string[] GetValueNames()
        {
            return key.GetValueNames();
        }

        public Microsoft.Win32.RegistryValueKind GetValueKind(string name)
        {
            return key.GetValueKind(name);
        }

        public object GetValue(string name)
        {
            return key.GetValue(name);
        }

        public void Dispose()
        {
            key.Dispose();
        }
    }
}
