/*
 * Provides registry and profile helpers: reading a help base URL from the product key in the local
 * machine hive, locating or creating subsections of the current user profile, and reading or
 * writing numbered MRU properties. An MRU list is stored as properties named by a base string plus
 * an index. Reading skips empty slots, so the returned list is compacted. GetRootFolder looks up a
 * workspace path in the current user's registry.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace CollaborationInterop
{
    public static class RegistryUtils
    {
        private static readonly string REG_GENERAL = "General";
        private static readonly string REG_HELPBASEURL = "HelpBaseURL";

        public static string GetHelpBaseUrl()
        {
            try
            {
                // A missing product key makes the GetValue call throw, and that case falls through
                // to the same default that a missing value returns.
                return GetProductVersionKey().GetValue(REG_HELPBASEURL, "https://help.example/view/")!.ToString()!;
            }
            catch (System.Exception)
            {
            }
            return "https://help.example/view/";
        }

        #region Registry Access for User Settings (MRU)

        /// <summary>
        /// Returns null only when General itself is missing. General is never created here; only
        /// the named subsection inside it is.
        /// </summary>
        internal static IConfigurationSection? GetOrCreateUserSection(string sectionName)
        {
            IConfigurationSection? generalSection = GetUsersGeneralSection();
            if (generalSection == null)
            {
                return null;
            }

            if (!generalSection.ContainsSubsection(sectionName))
            {
                return generalSection.CreateSubsection(sectionName);
            }

            return generalSection.OpenSubsection(sectionName);
        }

        internal static IConfigurationSection? GetUsersGeneralSection()
        {
            IConfigurationSection userConfig = Application.UserConfigurationManager.OpenCurrentProfile();

            if (!userConfig.ContainsSubsection(REG_GENERAL))
            {
                return null;
            }
            return userConfig.OpenSubsection(REG_GENERAL);
        }

        /// <summary>
        /// Returns null unless both Dialogs and its Select template subsection already exist;
        /// nothing is created.
        /// </summary>
        internal static IConfigurationSection? GetUsersDialogsSelectTemplateSection()
        {
            IConfigurationSection userConfig = Application.UserConfigurationManager.OpenCurrentProfile();

            string regSectionDialogs = "Dialogs";
            if (userConfig.ContainsSubsection(regSectionDialogs))
            {
                IConfigurationSection dialogsSection = userConfig.OpenSubsection(regSectionDialogs);
                string regSectionSelectTemplate = "Select template";
                if (dialogsSection.ContainsSubsection(regSectionSelectTemplate))
                {
                    return dialogsSection.OpenSubsection(regSectionSelectTemplate);
                }
            }

            return null;
        }

        internal static Microsoft.Win32.RegistryKey GetProductVersionKey()
        {
            string userKeyName = HostApplicationServices.Current.UserRegistryProductRootKey;
            return Microsoft.Win32.Registry.LocalMachine.OpenSubKey(userKeyName)!;
        }

        /// <summary>
        /// Reads indices startIndex through maxMruSize inclusive. The default start of 1 with size
        /// 5 reads five slots, and a start of 0 reads six. Empty values are skipped, so the list
        /// can be shorter and does not keep slot positions.
        /// </summary>
        internal static List<string> ReadMRUFromRegistry(
            IConfigurationSection mruSection,
            string itemBaseString,
            int maxMruSize,
            int startIndex = 1)
        {
            List<string> items = new();
            for (int i = startIndex; i <= maxMruSize; i++)
            {
                string str = $"{itemBaseString}{i.ToString()}";
                string value = mruSection.ReadProperty(str, "")!.ToString()!;
                if (!string.IsNullOrEmpty(value))
                {
                    items.Add(value);
                }
            }

            return items;
        }

        internal static void WriteMRUIntoRegistry(
            IConfigurationSection mruSection,
            string itemBaseString,
            int maxMruSize,
            List<string> items)
        {
            // Always writes from slot 1: slot i gets items[i - 1], and slots past items.Count are
            // deleted if present. For example, two items with size 5 write slots 1 and 2 and clear
            // slots 3 to 5. Items beyond maxMruSize are not written.
            for (int i = 1; i <= maxMruSize; i++)
            {
                string str = $"{itemBaseString}{i.ToString()}";
                if (i <= items.Count)
                {
                    mruSection.WriteProperty(str, items[i - 1]);
                }
                else if (mruSection.Contains(str))
                {
                    mruSection.Delete(str);
                }
            }
        }
        #endregion

        /// <summary>
        /// Returns the first string in the Workspaces multi-string value that contains a fixed
        /// marker. The result is empty when the key is missing or Workspaces is not a string array,
        /// and null when no entry contains the marker.
        /// </summary>
        internal static string GetRootFolder()
        {
            var appDataFolder = string.Empty;
            using (RegistryKey? key = Registry.CurrentUser.OpenSubKey(@"Software\Autodesk\Autodesk Drive"))
            {
                if (key is not null)
                {
                    if (key.GetValue(@"Workspaces") is string[] workspaces)
                    {
                        appDataFolder = System.Linq.Enumerable.FirstOrDefault(workspaces, i => i.Contains(@"BIM 360"));
                    }
                }
            }

            return appDataFolder;
        }
    }
}
