/*
 * Checks that AdminConfigUtility writes settings to AdminConfig.xml under the test's application
 * data folder. It also checks that a later Load rereads the file when its write time is newer, and
 * that Save returns false when nothing has changed.
 */
using System.IO;
using System.Xml;
using Xunit;

namespace Tools.Tests
{
    public class SettingsTests
    {
        public SettingsTests()
        {
            TestEnvironment.Init();
        }

        static string FindFile(string name)
        {
            // The search covers every subfolder of AppData, and Single requires exactly one match.
            string[] files = Directory.GetFiles(TestEnvironment.AppData, name, SearchOption.AllDirectories);
            Assert.Single(files);
            return files[0];
        }

        [Fact]
        public void AdminConfigIsSavedToItsFileAndChangesToTheFileAreLoaded()
        {
            using (AdminConfigUtility utility = new AdminConfigUtility())
            {
                AdminConfig config = utility.Load();
                config.LastUsedProfile = "Invoices";
                config.MainWindowSettings = new FormSettings { WindowState = "Normal", Left = 40, Top = 30, Width = 800, Height = 600 };
                // Save reports true when it writes the file.
                Assert.True(utility.Save(config));
            }

            string file = FindFile("AdminConfig.xml");
            XmlDocument document = new XmlDocument();
            document.Load(file);
            Assert.Equal("Invoices", document.SelectSingleNode("/AdminConfig/LastUsedProfile").InnerText);
            Assert.Equal("800", document.SelectSingleNode("/AdminConfig/MainWindowSettings/Width").InnerText);

            // Another process edits the file: the newer file time makes Load read it again.
            document.SelectSingleNode("/AdminConfig/LastUsedProfile").InnerText = "Receipts";
            document.Save(file);
            // Moving the write time a minute ahead makes the edit count as newer even within the
            // file system's time resolution.
            File.SetLastWriteTime(file, File.GetLastWriteTime(file).AddMinutes(1));

            using (AdminConfigUtility utility = new AdminConfigUtility())
            {
                AdminConfig config = utility.Load();
                Assert.Equal("Receipts", config.LastUsedProfile);
                Assert.Equal(600, config.MainWindowSettings.Height);

                // Unchanged settings are not written again.
                Assert.False(utility.Save(config));
            }
        }
    }
}
