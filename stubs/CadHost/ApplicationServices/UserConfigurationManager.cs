// Stand-in for the CAD system: the user's profile, kept in the registry under the host's key
// (HKEY_CURRENT_USER\Software\CadHost\Profile); a dialog's section is named after the dialog's type.
using Microsoft.Win32;

namespace Autodesk.AutoCAD.ApplicationServices
{
    /// <summary>
    /// Profile sections are registry keys under the current user. Each section keeps only its key
    /// path, and each call opens the key again, so Dispose has nothing to release. Values are
    /// stored as ints or invariant text and converted back to the default's type when read.
    /// </summary>
    public sealed class UserConfigurationManager
    {
        internal const string ProfileKey = @"Software\CadHost\Profile";

        public IConfigurationSection OpenCurrentProfile()
        {
            return new ConfigurationSection(ProfileKey);
        }

        public IConfigurationSection OpenDialogSection(object dialog)
        {
            return new ConfigurationSection(ProfileKey + @"\Dialogs\" + dialog.GetType().FullName);
        }

        private sealed class ConfigurationSection : IConfigurationSection
        {
            private readonly string path;

            public ConfigurationSection(string path)
            {
                this.path = path;
            }

            public bool ContainsSubsection(string name)
            {
                using (RegistryKey key = Registry.CurrentUser.OpenSubKey(path + @"\" + name))
                    return key != null;
            }

            public IConfigurationSection CreateSubsection(string name)
            {
                Registry.CurrentUser.CreateSubKey(path + @"\" + name).Close();
                return new ConfigurationSection(path + @"\" + name);
            }

            public IConfigurationSection OpenSubsection(string name)
            {
                return new ConfigurationSection(path + @"\" + name);
            }

            public object ReadProperty(string name, object defaultValue)
            {
                using (RegistryKey key = Registry.CurrentUser.OpenSubKey(path))
                {
                    object value = key?.GetValue(name);
                    return value == null || defaultValue == null ? value ?? defaultValue
                        : System.Convert.ChangeType(value, defaultValue.GetType(), System.Globalization.CultureInfo.InvariantCulture);
                }
            }

            public void WriteProperty(string name, object value)
            {
                using (RegistryKey key = Registry.CurrentUser.CreateSubKey(path))
                    key.SetValue(name, value is int ? value : System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
            }

            public void Dispose()
            {
            }

            public bool Contains(string name)
            {
                using (RegistryKey key = Registry.CurrentUser.OpenSubKey(path))
                    return key?.GetValue(name) != null;
            }

            public void Delete(string name)
            {
                using (RegistryKey key = Registry.CurrentUser.OpenSubKey(path, true))
                    key?.DeleteValue(name, false);
            }
        }
    }
}
