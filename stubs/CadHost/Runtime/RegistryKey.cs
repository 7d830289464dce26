// Stand-in for the CAD system: its wrapper of a registry key, handing on to the system registry.
namespace Autodesk.AutoCAD.Runtime
{
    /// <summary>
    /// Wraps a Microsoft.Win32.RegistryKey and hands every call on to it, putting each subkey it
    /// opens or creates in a new wrapper; a missing subkey gives null.
    /// </summary>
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

        public RegistryKey OpenSubKey(string name, Microsoft.Win32.RegistryKeyPermissionCheck permissionCheck, System.Security.AccessControl.RegistryRights rights)
        {
            Microsoft.Win32.RegistryKey sub = key.OpenSubKey(name, permissionCheck, rights);
            return sub == null ? null : new RegistryKey(sub);
        }

        public object GetValue(string name)
        {
            return key.GetValue(name);
        }

        public object GetValue(string name, object defaultValue)
        {
            return key.GetValue(name, defaultValue);
        }

        public RegistryKey OpenSubKey(string name) => OpenSubKey(name, false);

        public RegistryKey CreateSubKey(string name) => new RegistryKey(key.CreateSubKey(name));

        public string[] GetSubKeyNames() => key.GetSubKeyNames();

        public string[] GetValueNames() => key.GetValueNames();

        public void SetValue(string name, object value) => key.SetValue(name, value);

        public void DeleteValue(string name) => key.DeleteValue(name);

        public void Dispose() => key.Dispose();

        public Microsoft.Win32.RegistryValueKind GetValueKind(string name) => key.GetValueKind(name);
    }
}
