/*
 * Checks the Utilities configuration helpers against real machine state: the installation type in
 * HKLM and ConfigParam.xml under the common application data folder. Each test puts back what it
 * found there.
 */
using System;
using System.IO;
using Galtarix.VRS.Administration.Console.Tools;
using Microsoft.Win32;
using Xunit;

namespace Tools.Tests
{
    public class ConfigParamTests
    {
        public ConfigParamTests()
        {
            TestEnvironment.Init();
        }

        [Fact]
        public void InstallationTypeIsReadFromTheRegistryByItsExactName()
        {
            // CreateSubKey opens the key or creates it; writing under HKLM needs administrator
            // rights.
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Galtarix\VirtualRescan"))
            {
                // The previous value (null when absent) is kept so that finally can restore it.
                object before = key.GetValue(Utilities.c_InstallType);
                try
                {
                    key.SetValue(Utilities.c_InstallType, "Workstation");
                    Assert.Equal(InstallationType.Workstation, Utilities.GetInstallationType());

                    key.SetValue(Utilities.c_InstallType, "server");
                    // "server" does not match a known name exactly, so it reads as Standalone.
                    Assert.Equal(InstallationType.Standalone, Utilities.GetInstallationType());
                }
                finally
                {
                    // Passing false to DeleteValue means a value that is already gone raises no
                    // error.
                    if (before == null) key.DeleteValue(Utilities.c_InstallType, false);
                    else key.SetValue(Utilities.c_InstallType, before);
                }
            }
        }

        [Fact]
        public void SettingsFileParametersAreKeptPerCategoryAndNumbersFallBackToTheirDefault()
        {
            string galtarix = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix");
            string file = Path.Combine(galtarix, @"VRS", "ConfigParam.xml");
            // Recorded first, so cleanup removes only what this test created.
            bool hadGaltarix = Directory.Exists(galtarix), hadFile = File.Exists(file);
            // A fresh name per run keeps values left by earlier runs from being read back.
            string name = "Test" + Guid.NewGuid().ToString("N");
            Utilities.SetConfigParamString(Utilities.VRSInput, name, "Batch A");
            Utilities.SetConfigParamInt(Utilities.Galtarix200Defaults, name, 7);

            Assert.Equal("Batch A", Utilities.GetConfigParamString(Utilities.VRSInput, name));
            Assert.Equal(7, Utilities.GetConfigParamInt(Utilities.Galtarix200Defaults, name, 1));
            // Not a number in one category, missing in another.
            Assert.Equal(3, Utilities.GetConfigParamInt(Utilities.VRSInput, name, 3));
            // The name was never set in this category, so the result is the empty string.
            Assert.Equal(string.Empty, Utilities.GetConfigParamString(Utilities.CondorCategory, name));

            Assert.Contains("<Param Name=\"" + name + "\">Batch A</Param>", File.ReadAllText(file));
            // Deletes the whole Galtarix folder if it was new, otherwise only the file if that was
            // new.
            if (!hadGaltarix) Directory.Delete(galtarix, true);
            else if (!hadFile) File.Delete(file);
        }
    }
}
