/*
 * Keeps a list of locked file paths in the current user's registry, under a "Locked Files" subkey
 * of the active AutoCAD profile key. Each entry is a registry value whose name is an integer
 * string and whose data is the path. LockFile adds a path at the lowest free index, UnlockFile
 * deletes the first entry matching a path, and IsFileLocked scans GetLockedFiles. Paths are
 * compared after Path.GetFullPath and without regard to case, so different spellings of the same
 * file match. Every public method finds the profile key again on each call and gives up with false
 * or an empty list when that key is missing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;

namespace CollaborationInterop
{
    internal static class FileLockLogger
    {
        private const string KEY_LOCKEDFILES = "Locked Files";

        private static Microsoft.Win32.RegistryKey createLockedFilesKey(Microsoft.Win32.RegistryKey profKey)
            => profKey.CreateSubKey(KEY_LOCKEDFILES);

        private static Microsoft.Win32.RegistryKey getLockedFilesKey(
            Microsoft.Win32.RegistryKey profKey, bool writable = true)
            => profKey.OpenSubKey(KEY_LOCKEDFILES, writable);

        /// <summary>
        /// Takes the profile name from the CPROFILE system variable and falls back to the default
        /// value of the Profiles key when the variable yields null. Errors in either lookup are
        /// swallowed and leave the name empty. Returns the writable profile key, or null when no
        /// name was found or the key does not exist, so callers must null-check despite the
        /// non-nullable return type.
        /// </summary>
        private static Microsoft.Win32.RegistryKey getRegistryKeyForProfile()
        {
            string profileBasekey =
                $"{HostApplicationServices.Current.UserRegistryProductRootKey}\\Profiles\\";
            string? cProfile = string.Empty;
            try
            {
                var profile = Application.GetSystemVariable("CPROFILE");
                if (profile != null)
                {
                    cProfile = (string)profile;
                }
                else
                {
                    Microsoft.Win32.RegistryKey? profilesKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(profileBasekey);
                    if (profilesKey is not null)
                    {
                        // GetValue(null) reads the key's default, unnamed value.
                        var value = profilesKey.GetValue(null);
                        if (value is not null)
                        {
                            cProfile = (string)value;
                        }
                    }
                }
            }
            catch (Exception)
            {
                // intentionally swallow the exception
            }

            if (!string.IsNullOrEmpty(cProfile))
            {
                Microsoft.Win32.RegistryKey? k = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(profileBasekey + cProfile, true);
                if (k is not null)
                {
                    return k;
                }
            }

            return null!;
        }

        public static bool IsFileLocked(string filePath)
        {
            return GetLockedFiles().Any(i => string.Equals(
                System.IO.Path.GetFullPath(i), System.IO.Path.GetFullPath(filePath), StringComparison.OrdinalIgnoreCase));
        }

        public static bool LockFile(string filePath)
        {
            // Returning true for a path that is already listed prevents duplicate entries, as
            // judged by the full-path comparison.
            if (IsFileLocked(filePath))
                return true;

            Microsoft.Win32.RegistryKey? k = getRegistryKeyForProfile();
            if (k is null)
            {
                return false;
            }

            Microsoft.Win32.RegistryKey? lockedFilesReg = getLockedFilesKey(k);
            lockedFilesReg ??= createLockedFilesKey(k);

            // Picks the lowest unused numeric name, so gaps left by UnlockFile are reused: with
            // names 0, 1 and 3 present, the path is stored under 2.
            int i = 0;
            while (lockedFilesReg.GetValueNames().Contains(i.ToString()))
            {
                i++;
            }

            lockedFilesReg.SetValue($"{i}", filePath);
            return true;
        }

        public static bool UnlockFile(string filePath)
        {
            Microsoft.Win32.RegistryKey? k = getRegistryKeyForProfile();
            if (k is null)
            {
                return false;
            }

            Microsoft.Win32.RegistryKey? lockedFilesReg = getLockedFilesKey(k);
            if (lockedFilesReg is null)
            {
                return false;
            }

            // Only the first matching entry is deleted. The method returns true whether or not a
            // match was found, and false only when the profile key or the Locked Files key is
            // missing.
            string? key = lockedFilesReg.GetValueNames().FirstOrDefault(
                i => string.Equals(
                    System.IO.Path.GetFullPath((string)lockedFilesReg.GetValue(i)!),
                    System.IO.Path.GetFullPath(filePath),
                    StringComparison.OrdinalIgnoreCase));

            if(!string.IsNullOrEmpty(key))
                lockedFilesReg.DeleteValue(key);

            return true;
        }

        public static List<string> GetLockedFiles()
        {
            var locked = new List<string>();
            Microsoft.Win32.RegistryKey? k = getRegistryKeyForProfile();
            if (k is null)
            {
                return locked;
            }

            Microsoft.Win32.RegistryKey? lockedFilesReg = getLockedFilesKey(k);
            if (lockedFilesReg is null)
            {
                return locked;
            }

            // Returns the data of every value in the order GetValueNames reports them, with no
            // sorting by the numeric names.
            return lockedFilesReg.GetValueNames().Select(i => (string)lockedFilesReg.GetValue(i)!).ToList();
        }
    }
}
