// Stand-in for the CAD system: its wrapper of a registry key, handing on to the system registry.
namespace Autodesk.AutoCAD.Runtime
{
    public sealed class RegistryKey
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

        public RegistryKey OpenSubKey(string name) => OpenSubKey(name, false);

        public RegistryKey CreateSubKey(string name) => new RegistryKey(key.CreateSubKey(name));

        public void SetValue(string name, object value) => key.SetValue(name, value);
    }
}
