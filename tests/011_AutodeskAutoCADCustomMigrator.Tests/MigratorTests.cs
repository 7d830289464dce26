/*
 * Runs the migrator's jobs against a registry and folders it builds itself. The constructor clears
 * the Vendor key in both hives, then creates an older install and the new one, each with machine
 * and user keys, roaming folders, plot style and plotter files, a profile storage file and General
 * values. It also writes an identity.ini naming the new install and a rules file. Each test runs
 * on a fresh instance, so every test starts from this setup; Dispose deletes the folders, and the
 * registry is cleared at the next setup. The Log keeps only lines and error messages, which the
 * tests check.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.CustomMigrator;
using Microsoft.Win32;
using Xunit;

namespace CustomMigrator.Tests
{
    /// <summary>
    /// The migration jobs as the migrator's front end runs them, on a registry and folders made for
    /// the purpose: an older install (R24.3) to migrate from and the new one (R25.1).
    /// </summary>
    public class MigratorTests : IDisposable
    {
        const string Products = @"SOFTWARE\Vendor\Cad\";
        const string DestKey = Products + @"R25.1\ACAD-9001:409";
        const string SrcKey = Products + @"R24.3\ACAD-8001:409";
        const string Unnamed = "<<Unnamed Profile>>";
        readonly string m_root = Path.Combine(Path.GetTempPath(), "admigrate-" + Guid.NewGuid().ToString("N"));
        readonly string m_old, m_new;
        /// <summary>
        /// Collects the error messages that a migration reports.
        /// </summary>
        readonly Log m_log = new Log();

        class Log : IFileLog
        {
            public readonly List<string> Lines = new List<string>();
            public readonly List<string> Errors = new List<string>();
            public void Log2File(string sLine) => Lines.Add(sLine);
            public void LogXMLStartSection(LogSection section) { }
            public void LogXMLEndSection() { }
            public void LogXMLElement(LogOperation operation, LogCategory category, string message)
            {
                if (category == LogCategory.Error)
                    Errors.Add(message);
            }
        }

        public MigratorTests()
        {
            // The trailing slash lets file names be appended directly.
            m_old = m_root + "/old/roam/";
            m_new = m_root + "/new/roam/";
            // With false, a missing key is not an error, so the first run starts the same way as
            // later ones.
            Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Vendor", false);
            Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\Vendor", false);
            Product(DestKey, "CAD 2026", m_root + "/new");
            Product(SrcKey, "CAD 2024", m_root + "/old");
            Write(m_old + "Plotters/Plot Styles/mono.ctb", "ctb");
            Write(m_old + "Plotters/Plot Styles/named.stb", "stb");
            Write(m_old + "Plotters/My Plotter.pc3", "pc3");
            // The new install gets only an empty Plotters folder; its plot styles and plotter
            // files come from the migration.
            Directory.CreateDirectory(m_new + "Plotters");
            Write(m_old + "Support/Profiles/Unnamed Profile/Profile.aws", "<Profile><Name>Unnamed Profile</Name><Description>mine</Description><StorageRoot>"
                + "<ToolPaletteScheme Name=\"Mine\"/><AcApData><AdUiTools><StartupInfo Start=\"old\"/><ToolsInfo Tools=\"old\"/></AdUiTools></AcApData></StorageRoot></Profile>");
            Write(m_new + "Support/Profiles/Unnamed Profile/Profile.aws", "<Profile><Name>Unnamed Profile</Name><Description>shipped</Description><StorageRoot>"
                + "<ToolPaletteScheme Name=\"Shipped\"/><AcApData><AdUiTools><StartupInfo Start=\"new\"/></AdUiTools></AcApData></StorageRoot></Profile>");
            General(SrcKey, Unnamed, "PrinterStyleSheetDir", Win(m_old + "Plotters/Plot Styles"));
            // Two entries: the old install's support folder, which the migration swaps for the new
            // one, and a folder of the user's own, which it keeps.
            General(SrcKey, Unnamed, "ACAD", Win(m_old + "support;" + m_root + "/custom"));
            General(SrcKey, Unnamed, "PrinterConfigDir", Win(m_old + "Plotters"));
            // No rule names MyOption, yet it is expected on the new profile, so values without a
            // rule are copied too.
            General(SrcKey, Unnamed, "MyOption", "on");
            General(SrcKey, Unnamed, "Secret", "kept back");
            General(SrcKey, Unnamed, "ProfileStorage", Win(m_old + "Support/Profiles/Unnamed Profile/Profile.aws"));
            General(DestKey, Unnamed, "ProfileStorage", Win(m_new + "Support/Profiles/Unnamed Profile/Profile.aws"));
            // The key's default value names the current profile.
            Registry.CurrentUser.CreateSubKey(SrcKey + @"\Profiles").SetValue("", Unnamed);
            // The new install names itself in identity.ini, in its language folder beside the migrator.
            Write(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "en-US", "identity.ini"), "[ProductIdentity]\nProductRegistryRootKey=" + DestKey + "\n");
            // Migrate, ForceMigrate and Ignore are the actions used; Secret's Ignore keeps it out
            // of the new profile.
            Write(m_root + "/rules.xml", "<Migration FileVersion=\"1.0\"><AppProfile>"
                + "<TransRule SrcRegKey=\"General\\PrinterStyleSheetDir\" Action=\"Migrate\" />"
                + "<TransRule SrcRegKey=\"General\\ACAD\" Action=\"Migrate\" />"
                + "<TransRule SrcRegKey=\"General\\PrinterConfigDir\" Action=\"Migrate\" />"
                + "<TransRule SrcRegKey=\"General\\ProfileStorage\" Action=\"ForceMigrate\" />"
                + "<TransRule SrcRegKey=\"General\\Secret\" Action=\"Ignore\" />"
                + "</AppProfile></Migration>");
        }

        public void Dispose()
        {
            Directory.Delete(m_root, true);
        }

        /// <summary>
        /// For example "a/old/" becomes "a\old\", the form the registry values hold.
        /// </summary>
        static string Win(string path) => path.Replace('/', '\\');

        static void Write(string path, string text)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, text);
        }

        /// <summary>
        /// The machine key holds the name, install folder and language; the user key holds the data
        /// folders. The listing test depends on the user key being there.
        /// </summary>
        static void Product(string key, string name, string folder)
        {
            using (var machine = Registry.LocalMachine.CreateSubKey(key))
            {
                machine.SetValue("ProductName", name);
                machine.SetValue("Location", Win(folder + "/install"));
                machine.SetValue("Language", "English");
            }
            using (var user = Registry.CurrentUser.CreateSubKey(key))
            {
                user.SetValue("RoamableRootFolder", Win(folder + "/roam/"));
                user.SetValue("LocalRootFolder", Win(folder + "/local/"));
            }
        }

        static void General(string key, string profile, string name, object value)
        {
            using (var general = Registry.CurrentUser.CreateSubKey(key + @"\Profiles\" + profile + @"\General"))
                general.SetValue(name, value);
        }

        /// <summary>
        /// Gives null when the profile's General key is missing.
        /// </summary>
        static object DestGeneral(string profile, string name)
        {
            using (var general = Registry.CurrentUser.OpenSubKey(DestKey + @"\Profiles\" + profile + @"\General"))
                return general?.GetValue(name);
        }

        ProductInfo Source()
        {
            // With only the fixture's installs, the older install is the single entry.
            return (ProductInfo)new Migrator().GetInstalledAppList(DestKey)[0];
        }

        bool Migrate(string rules)
        {
            var dest = new ProductInfo();
            // The new install's details come from its registry key; the call must succeed before
            // migrating.
            Assert.True(MigUtil.GetProductInfoFromRegistryString(DestKey, dest));
            return new ProfileMigrator(rules).Migrate(Source(), dest, DestKey, m_log);
        }

        [Fact]
        public void OlderInstallsOfTheSameProductAndLanguageAreListed()
        {
            // Same product line, but 407 is another language and is left out.
            Product(Products + @"R24.2\ACAD-7001:407", "CAD 2023", m_root + "/de");       // another language
            Product(Products + @"R26.0\ACAD-A001:409", "CAD 2027", m_root + "/next");     // newer
            // Only the machine key is written, with no user key, so this install is not listed.
            Registry.LocalMachine.CreateSubKey(Products + @"R24.0\ACAD-5001:409").SetValue("ProductName", "CAD 2021");   // not used by this user
            Product(Products + @"R23.1\ACAD-4001:409", "CAD 2020", m_root + "/older");
            var listed = new Migrator().GetInstalledAppList(DestKey).Cast<ProductInfo>().Select(p => p.ToString()).OrderBy(n => n);
            // Only older installs of language 409 that this user has used, shown as name and
            // language and sorted so their order does not matter.
            Assert.Equal(new[] { "CAD 2020 - English", "CAD 2024 - English" }, listed);
        }

        [Fact]
        public void AProfileIsMigratedWithTheFilesItNames()
        {
            Assert.True(Migrate(m_root + "/rules.xml"));
            Assert.Equal(Win(m_new + "Plotters/Plot Styles"), DestGeneral(Unnamed, "PrinterStyleSheetDir"));
            Assert.Equal("ctb", File.ReadAllText(m_new + "Plotters/Plot Styles/mono.ctb"));
            Assert.Equal("stb", File.ReadAllText(m_new + "Plotters/Plot Styles/named.stb"));
            // Plotter configurations go into a folder of the new product, with a shortcut to its plotter wizard.
            string plotters = m_new + "plotters/CAD 2026 Plotters/";
            Assert.Equal("pc3", File.ReadAllText(plotters + "My Plotter.pc3"));
            // The shortcut is read as text and must hold a TargetPath line to the plotter wizard
            // in the new install folder.
            Assert.Contains("TargetPath=" + Win(m_root + "/new/install/AddPlWiz.exe"), File.ReadAllLines(plotters + "Add-A-Plotter Wizard.lnk"));
            Assert.Equal("on", DestGeneral(Unnamed, "MyOption"));
            Assert.Null(DestGeneral(Unnamed, "Secret"));
            Assert.Equal(Win(m_new + "Support/Profiles/Unnamed Profile/Profile.aws"), DestGeneral(Unnamed, "ProfileStorage"));
            // The support path keeps the user's own folder and gains the new install's folders.
            string[] support = ((string)DestGeneral(Unnamed, "ACAD")).Split(';');
            Assert.Contains(Win(m_root + "/custom"), support);
            Assert.Contains(Win(m_new + "support"), support);
            Assert.DoesNotContain(Win(m_old + "support"), support);
            // The new install's own default profile is kept as a backup, with its storage file.
            Assert.Contains("shipped", File.ReadAllText(m_new + "Support/Profiles/CAD 2026 Unnamed Profile/Profile.aws"));
            Assert.Empty(m_log.Errors);
        }

        [Fact]
        public void ARulesFileThatIsNoMigrationIsReported()
        {
            // A root element other than Migration makes the file unusable.
            Write(m_root + "/bad.xml", "<Rules />");
            Assert.False(Migrate(m_root + "/bad.xml"));
            // Exactly one error, naming the file, and no value is migrated.
            Assert.Contains(m_root + "/bad.xml", Assert.Single(m_log.Errors));
            Assert.Null(DestGeneral(Unnamed, "MyOption"));
        }

        [Fact]
        public void CommandAliasesThatTheNewFileLacksOrMapsElsewhereAreAppended()
        {
            // A is the same in both files, C points elsewhere, ZZ is missing, and the comment and
            // "bad line" are skipped.
            Write(m_root + "/old.pgp", "; old\nA, *ARC\nC, *CIRCLE\nZZ, *ZOOM\nbad line\n");
            Write(m_root + "/new.pgp", "; new\nA, *ARC\nC, *COPY\n");
            var changed = new PGPFileMigrator().MigrateFile(m_root + "/old.pgp", m_root + "/new.pgp");
            Assert.Equal(new[] { "C", "ZZ" }, changed.Cast<string>());
            // The changed aliases follow a blank line, written with padding after the comma.
            Assert.Equal(new[] { "; new", "A, *ARC", "C, *COPY", "", "C,      *CIRCLE", "ZZ,      *ZOOM" }, File.ReadAllLines(m_root + "/new.pgp"));
        }

        [Fact]
        public void LinetypesThatTheNewFileLacksOrDefinesOtherwiseAreAppended()
        {
            Write(m_root + "/old.lin", ";; old\n*DASHED,Dashed __ __\nA,.5,-.25\n*BORDER,Border\nA,.5,-.25,.5\n*MINE,Mine -.-.\nA,.5,-.25,0,-.25\n");
            // DASHED differs only in spaces and is not added; BORDER has another pattern and MINE
            // is missing, so both are added with their pattern lines.
            Write(m_root + "/new.lin", ";; new\n*DASHED,Dashed __ __\nA, .5, -.25\n*BORDER,Border\nA,.25,-.25\n");
            var migrator = new LINFileMigrator();
            var added = migrator.MigrateFile(m_root + "/old.lin", m_root + "/new.lin");
            Assert.Equal(new[] { "*BORDER,Border", "*MINE,Mine -.-." }, added.Cast<string>());
            Assert.EndsWith("*BORDER,Border\nA,.5,-.25,.5\n*MINE,Mine -.-.\nA,.5,-.25,0,-.25\n", File.ReadAllText(m_root + "/new.lin").Replace("\r", ""));
            // A merge that succeeds leaves the message empty.
            Assert.Equal("", migrator.LastErrorMessage);
        }

        [Fact]
        public void ExpandingAVariableDefinedInTermsOfItselfEnds()
        {
            var vars = new EnvVar();
            vars.Add("Lib", @"%Lib%\x", true);
            // Run on a task with a 5 second wait, so endless expansion fails the test rather than
            // hanging it.
            var expand = System.Threading.Tasks.Task.Run(() => vars.Expand(@"%Lib%\y"));
            Assert.True(expand.Wait(5000));
            // The reference to itself is left as written.
            Assert.Equal(@"%Lib%\y", expand.Result);
        }

        [Fact]
        public void AMissingSourceFileIsReportedAndNothingMerged()
        {
            Write(m_root + "/new.lin", ";; new\n*DASHED,Dashed __ __\nA,.5,-.25\n");
            var migrator = new LINFileMigrator();
            // A missing source gives an empty list, an error naming the file, and an unchanged
            // target.
            Assert.Empty(migrator.MigrateFile(m_root + "/missing.lin", m_root + "/new.lin"));
            Assert.Contains("missing.lin", migrator.LastErrorMessage);
            Assert.Equal(";; new\n*DASHED,Dashed __ __\nA,.5,-.25\n", File.ReadAllText(m_root + "/new.lin"));
            // Without the old storage file the profile storage migration reports failure.
            File.Delete(m_old + "Support/Profiles/Unnamed Profile/Profile.aws");
            Assert.False(new ProfileStorageMigrator(m_log, SrcKey, DestKey, Unnamed).Migrate());
        }

        [Fact]
        public void AProfileStorageFileIsBackedUpOnceAndMigrated()
        {
            string backup = m_new + "Support/Profiles/Backup/Profile.aws";
            // The backup profile's General key must exist, since the backup writes its
            // ProfileStorage value there.
            Registry.CurrentUser.CreateSubKey(DestKey + @"\Profiles\<<Backup>>\General").Dispose();
            Assert.True(new ProfileStorageBackuper().Backup(DestKey, Unnamed, "<<Backup>>"));
            Assert.Contains("shipped", File.ReadAllText(backup));
            Assert.Equal(Path.Combine(Win(m_new + @"Support/Profiles"), "Backup/Profile.aws"), DestGeneral("<<Backup>>", "ProfileStorage"));
            File.WriteAllText(backup, "edited");
            // A second backup leaves the existing copy alone, so the edit survives.
            Assert.True(new ProfileStorageBackuper().Backup(DestKey, Unnamed, "<<Backup>>"));
            Assert.Equal("edited", File.ReadAllText(backup));

            Assert.True(new ProfileStorageMigrator(m_log, SrcKey, DestKey, Unnamed).Migrate());
            var migrated = new ProfileStorageFileParser(m_new + "Support/Profiles/Unnamed Profile/Profile.aws");
            migrated.Parse();
            Assert.Equal("mine", migrated.ProfileDescription);
            Assert.Equal("Mine", migrated.StorageRootSection.SelectSingleNode("ToolPaletteScheme/@Name").Value);
            Assert.Equal("old", migrated.AcApDataSection.SelectSingleNode("StartupInfo/@Start").Value);
            // The description, palette scheme, StartupInfo and ToolsInfo all come from the old
            // file.
            Assert.Equal("old", migrated.AcApDataSection.SelectSingleNode("ToolsInfo/@Tools").Value);
        }

        [Fact]
        public void AProfileStorageFileWithoutStartupAndToolsInfoIsMigrated()
        {
            // The old file's AdUiTools is empty, with no StartupInfo or ToolsInfo.
            Write(m_old + "Support/Profiles/Unnamed Profile/Profile.aws", "<Profile><Name>Unnamed Profile</Name><Description>mine</Description><StorageRoot>"
                + "<ToolPaletteScheme Name=\"Mine\"/><AcApData><AdUiTools/></AcApData></StorageRoot></Profile>");
            Assert.True(new ProfileStorageMigrator(m_log, SrcKey, DestKey, Unnamed).Migrate());
            var migrated = new ProfileStorageFileParser(m_new + "Support/Profiles/Unnamed Profile/Profile.aws");
            migrated.Parse();
            Assert.Equal("mine", migrated.ProfileDescription);
            // The new file's StartupInfo stays, since the old file has none to carry over.
            Assert.Equal("new", migrated.AcApDataSection.SelectSingleNode("StartupInfo/@Start").Value);
        }
    }
}
