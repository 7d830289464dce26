using System;
using System.Globalization;
using System.IO;
using System.Xml;
using Microsoft.Win32;

namespace DorvolinConfigIO
{
    /// <summary>
    /// Reads and writes configuration parameters by category and name. A category that starts with
    /// KFXREGISTRY\Registry\ names a registry key (for example
    /// KFXREGISTRY\Registry\HKEY_LOCAL_MACHINE\Software\Galtarix\Condor) and the parameter is a value
    /// of that key; any other category (for example VRSSETTINGS\VRSINPUT\VRSInput) is a section of the
    /// machine-wide settings file ConfigParam.xml.
    /// </summary>
    public static class KCIOConfigParam
    {
        private const string c_RegistryPrefix = @"KFXREGISTRY\Registry\";
        private const string c_CurrentUser = "HKEY_CURRENT_USER";

        /// <summary>
        /// The settings file for the non-registry categories.
        /// </summary>
        private static string ConfigParamFile
        {
            get { return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"Galtarix\VRS"), "ConfigParam.xml"); }
        }

        /// <summary>
        /// The value as text, or null when the parameter does not exist.
        /// </summary>
        public static string GetConfigParamStr(string category, string name)
        {
            string subKey;
            RegistryKey hive = GetRegistryHive(category, out subKey);
            if (hive != null)
            {
                using (RegistryKey key = hive.OpenSubKey(subKey))
                {
                    object value = key == null ? null : key.GetValue(name);
                    return value == null ? null : Convert.ToString(value, CultureInfo.InvariantCulture);
                }
            }

            XmlElement param = FindParam(LoadFile(), category, name, false);
            return param == null ? null : param.InnerText;
        }

        public static void SetConfigParamStr(string category, string name, string value)
        {
            SetValue(category, name, value);
        }

        /// <summary>
        /// Gives defaultValue when the parameter does not exist or is not a number.
        /// </summary>
        public static void GetConfigParamInt(string category, string name, out int value, int defaultValue)
        {
            if (!int.TryParse(GetConfigParamStr(category, name), NumberStyles.Integer, CultureInfo.InvariantCulture, out value))
            {
                value = defaultValue;
            }
        }

        public static void SetConfigParamInt(string category, string name, int value)
        {
            SetValue(category, name, value);
        }

        private static void SetValue(string category, string name, object value)
        {
            string subKey;
            RegistryKey hive = GetRegistryHive(category, out subKey);
            if (hive != null)
            {
                using (RegistryKey key = hive.CreateSubKey(subKey))
                {
                    key.SetValue(name, value);
                }
                return;
            }

            XmlDocument document = LoadFile();
            FindParam(document, category, name, true).InnerText = Convert.ToString(value, CultureInfo.InvariantCulture);
            Directory.CreateDirectory(Path.GetDirectoryName(ConfigParamFile));
            document.Save(ConfigParamFile);
        }

        /// <summary>
        /// The hive of a registry category with the key path below it, or null for a file category.
        /// </summary>
        private static RegistryKey GetRegistryHive(string category, out string subKey)
        {
            subKey = null;
            if (!category.StartsWith(c_RegistryPrefix, StringComparison.OrdinalIgnoreCase))
            {
                return null;
            }

            string[] parts = category.Substring(c_RegistryPrefix.Length).Split(new char[] { '\\' }, 2);
            subKey = parts.Length > 1 ? parts[1] : string.Empty;
            return parts[0].Equals(c_CurrentUser, StringComparison.OrdinalIgnoreCase) ? Registry.CurrentUser : Registry.LocalMachine;
        }

        private static XmlDocument LoadFile()
        {
            XmlDocument document = new XmlDocument();
            if (File.Exists(ConfigParamFile))
            {
                document.Load(ConfigParamFile);
            }
            else
            {
                document.AppendChild(document.CreateElement("ConfigParams"));
            }
            return document;
        }

        /// <summary>
        /// The Param element of category and name; with create, missing elements are added.
        /// </summary>
        private static XmlElement FindParam(XmlDocument document, string category, string name, bool create)
        {
            XmlElement section = FindChild(document.DocumentElement, "Category", category, create);
            return section == null ? null : FindChild(section, "Param", name, create);
        }

        private static XmlElement FindChild(XmlElement parent, string elementName, string nameAttribute, bool create)
        {
            foreach (XmlNode node in parent.ChildNodes)
            {
                XmlElement element = node as XmlElement;
                if (element != null && element.Name == elementName && element.GetAttribute("Name") == nameAttribute)
                {
                    return element;
                }
            }

            if (!create)
            {
                return null;
            }

            XmlElement child = parent.OwnerDocument.CreateElement(elementName);
            child.SetAttribute("Name", nameAttribute);
            return (XmlElement)parent.AppendChild(child);
        }
    }
}
