/*
 * Maintains a recent-templates list of up to five paths, stored as Template1 to Template5 in a
 * TemplateMRU subsection of the profile's General section. GetSharedList prefers the list kept by
 * the Select template dialog, copies it into TemplateMRU, and falls back to GetList when that
 * dialog section is absent. TryUpdate reads the last template recorded in General and moves it to
 * the front before rewriting the list.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;

namespace CollaborationInterop
{
    public static class MRUTemplates
    {
        private static readonly string REG_TEMPLATEMRU = "TemplateMRU";
        private static readonly string REG_LASTTEMPLATE = "NewTabPageLastTemplate";
        private static readonly string REG_TEMPLATEBASE = "Template";
        private static readonly string REG_TEMPLATEBASE_ACAD = "FileNameMRU";
        private static readonly int MRU_TEMPLATE_SIZE = 5;

        public static List<string>? GetList()
        {
            // Returns null only when the General section is missing; TemplateMRU itself is created
            // on demand.
            IConfigurationSection? section = RegistryUtils.GetOrCreateUserSection(REG_TEMPLATEMRU);
            if (section == null)
            {
                return null;
            }

            return RegistryUtils.ReadMRUFromRegistry(section, REG_TEMPLATEBASE, MRU_TEMPLATE_SIZE);
        }

        public static List<string>? GetSharedList()
        {
            IConfigurationSection? section = RegistryUtils.GetUsersDialogsSelectTemplateSection();
            if (section == null)
            {
                // back compatible to 2024.1 reg key
                return GetList();
            }

            // Starting at index 0 reads FileNameMRU0 through FileNameMRU5, so up to six entries
            // come back. Write stores only the first five, while the list returned here still
            // holds all of them.
            List<string> files = RegistryUtils.ReadMRUFromRegistry(
                section, REG_TEMPLATEBASE_ACAD, MRU_TEMPLATE_SIZE, 0);
            Write(files); // Copy to new reg key
            return files;
        }

        public static bool TryUpdate(out string errMsg)
        {
            errMsg = string.Empty;
            string? lastUsed = GetLastUsed();
            // When no last template is recorded, the method returns true without writing anything.
            if (lastUsed != null)
            {
                List<string>? templates = GetList();
                if (templates == null)
                {
                    errMsg = "Reading recent templates has failed";
                    return false;
                }

                // Remove followed by Insert leaves the entry once, at index 0: [a, b, c] with last
                // used c becomes [c, a, b]. A new path is simply prepended, and Write then drops
                // whatever falls past the fifth slot.
                templates.Remove(lastUsed);
                templates.Insert(0, lastUsed);
                if (Write(templates) == false)
                {
                    errMsg = "Writing recent templates has failed";
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Returns false only when the General section is missing. Items beyond five are not
        /// written, and slots past the list's end are deleted.
        /// </summary>
        public static bool Write(List<string> templates) // NOTE: assume valid list
        {
            IConfigurationSection? section = RegistryUtils.GetOrCreateUserSection(REG_TEMPLATEMRU);
            if (section == null)
            {
                return false;
            }

            RegistryUtils.WriteMRUIntoRegistry(section, REG_TEMPLATEBASE, MRU_TEMPLATE_SIZE, templates);

            return true;
        }

        public static string? GetLastUsed()
        {
            IConfigurationSection? section = RegistryUtils.GetUsersGeneralSection();
            if (section == null)
            {
                return null;
            }

            // An empty or missing property becomes null, so callers only need to test for null.
            string lastused = section.ReadProperty(REG_LASTTEMPLATE, "")!.ToString()!;
            if (!string.IsNullOrEmpty(lastused))
            {
                return lastused;
            }
            return null;
        }
    }
}
