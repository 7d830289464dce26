/*
 * Checks that starting the service migrates the old install's data. The old .ALX files under the
 * server's DB folder become .LOG files under common application data, and the old registry key's
 * values go to the new key without replacing values already there. OldData prepares the files
 * before each test, and CleanUp in finally removes them. NewRegistryValues reads the new key from
 * Mono's registry file. In the first test a K324MtFz.LOG present beforehand only keeps that file.
 * In the second, 1y4AK2r5.LOG present beforehand stops every file from being copied.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.RENLETEC.ACLicSrv.Tests
{
    public class LicServiceTests
    {
        /// <summary>
        /// Folder the migrated .LOG files land in, below common application data.
        /// </summary>
        static readonly string NewServerData = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix", "AppLogging", "DB");
        /// <summary>
        /// The three files migration writes; OldData and CleanUp derive the .ALX names from them.
        /// </summary>
        static readonly string[] LogFiles = { "GeI4kSDF.LOG", "K324MtFz.LOG", "1y4AK2r5.LOG" };
        const string OldKey = @"SOFTWARE\Galtarix Image Products\Ascent Capture\3.0", NewKey = @"Software\Galtarix\SALic";

        /// <summary>Old data files; the new folder holds only the given files.</summary>
        static void OldData(params string[] aExisting)
        {
            // Same base names as LogFiles; each old file holds "old " plus its name, so a migrated
            // copy can be matched to its source.
            foreach (string strName in new[] { "GeI4kSDF", "K324MtFz", "1y4AK2r5" })
                File.WriteAllText(Path.Combine(Install.OldServerData, strName + ".ALX"), "old " + strName);
            Directory.CreateDirectory(NewServerData);
            // Removes files left by an earlier run; File.Delete does nothing for a missing file.
            foreach (string strName in LogFiles)
                File.Delete(Path.Combine(NewServerData, strName));
            // Files named here exist before the service starts and hold "kept", so a test can see
            // whether migration overwrote them.
            foreach (string strName in aExisting)
                File.WriteAllText(Path.Combine(NewServerData, strName), "kept");
        }

        /// <summary>
        /// Null for a missing file, so a test can assert that nothing was migrated.
        /// </summary>
        static string NewData(string strName)
        {
            string strFile = Path.Combine(NewServerData, strName);
            return File.Exists(strFile) ? File.ReadAllText(strFile) : null;
        }

        /// <summary>
        /// The values of the new licence key in the registry's file, once the service has written
        /// its copy there (Mono writes a changed key out within seconds).
        /// </summary>
        static Dictionary<string, string> NewRegistryValues()
        {
            // Mono keeps each registry key as a values.xml below MONO_REGISTRY_PATH; the path here
            // spells the key's names in lower case.
            string strFile = Path.Combine(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"), "LocalMachine", "software", "galtarix", "salic", "values.xml");
            // Polls up to 100 times at 100 ms, about 10 seconds, for the migrated CLSID, then
            // reads whatever is there; ReadAllText throws if the file does not exist yet.
            for (int i = 0; i < 100 && !File.ReadAllText(strFile).Contains("CLSID"); i++)
                Thread.Sleep(100);
            // Each value element becomes one entry by its name attribute; a repeated name would
            // make ToDictionary throw.
            return XDocument.Load(strFile).Root.Elements("value").ToDictionary(e => (string)e.Attribute("name"), e => e.Value);
        }

        static void CleanUp()
        {
            foreach (string strName in LogFiles)
            {
                File.Delete(Path.Combine(NewServerData, strName));
                File.Delete(Path.Combine(Install.OldServerData, Path.ChangeExtension(strName, ".ALX")));
            }
            // Only when the DB folder is empty is its parent, the AppLogging folder, deleted with
            // all below it.
            if (!Directory.EnumerateFileSystemEntries(NewServerData).Any())
                Directory.Delete(Path.GetDirectoryName(NewServerData), true);
        }

        [Fact]
        public void ServiceStartMigratesOldDataOpensItsEndpointsAndStopsOnEnter()
        {
            // The old key holds a CLSID and a log value, and the new key is reset and given its
            // own log value, so the test sees CLSID added and the existing value kept.
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(OldKey))
            {
                oKey.SetValue("CLSID", "{old-clsid}");
                oKey.SetValue("LicVolumeUseLog", "old");
                oKey.Flush();
            }
            // false: no exception when the key is not there.
            Registry.LocalMachine.DeleteSubKeyTree(NewKey, false);
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(NewKey))
            {
                oKey.SetValue("LicVolumeUseLog", "kept");
                oKey.Flush();
            }
            // K324MtFz.LOG exists beforehand and must come out unchanged.
            OldData("K324MtFz.LOG");
            try
            {
                string strOutput;
                using (ServiceStart oService = new ServiceStart())
                {
                    // Both endpoints listen on the ports that ACConfig gives this machine.
                    Assert.True(Install.Listens(Install.WcfPort));
                    Assert.True(Install.Listens(Install.LegacyPort));

                    Assert.Equal("old GeI4kSDF", NewData("GeI4kSDF.LOG"));
                    Assert.Equal("old 1y4AK2r5", NewData("1y4AK2r5.LOG"));
                    Assert.Equal("kept", NewData("K324MtFz.LOG"));
                    Dictionary<string, string> oValues = NewRegistryValues();
                    Assert.Equal("{old-clsid}", oValues["CLSID"]);
                    Assert.Equal("kept", oValues["LicVolumeUseLog"]);

                    // Stopped inside the using, so Dispose finds the process already exited.
                    Assert.Equal(0, oService.Stop(out strOutput));
                }
                Assert.Contains("Licensing Service started", strOutput);
                Assert.Contains("Licensing Service stopped", strOutput);
                // Once stopped, neither port accepts a connection.
                Assert.False(Install.Listens(Install.WcfPort));
                Assert.False(Install.Listens(Install.LegacyPort));
            }
            finally
            {
                CleanUp();
            }
        }

        [Fact]
        public void MigrationIsDoneOnlyWhileItsMarkerFileIsMissing()
        {
            // With 1y4AK2r5.LOG present beforehand, GeI4kSDF.LOG is still missing afterwards, so
            // no file was copied.
            OldData("1y4AK2r5.LOG");
            try
            {
                using (ServiceStart oService = new ServiceStart())
                {
                    string strOutput;
                    Assert.Equal(0, oService.Stop(out strOutput));
                }
                Assert.Null(NewData("GeI4kSDF.LOG"));
                Assert.Equal("kept", NewData("1y4AK2r5.LOG"));
            }
            finally
            {
                CleanUp();
            }
        }
    }
}
