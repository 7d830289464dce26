/*
 * Drives CPCompare over temporary folders, zip archives and single alias, workspace and
 * customization files, then checks the report XML it dumps. Each test gets its own temporary
 * directory: the constructor creates it, Dispose deletes it, and Write places files inside it.
 * Report is the path every test takes. It checks that the arguments are accepted, runs Compare,
 * checks IsSame against the expected flag and returns the dumped document for XPath queries.
 * MakePackages builds a base folder and a reference folder that differ in each way the package
 * checks look for.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml;
using Autodesk.AutoCAD.ADMigrator;
using Xunit;

namespace ADMigrator.Tests
{
    /// <summary>
    /// Compares made-up configuration packages the way the comparer's front end does: CPCompare
    /// checks the arguments, compares and dumps the report XML.
    /// </summary>
    public class CompareTests : IDisposable
    {
        /// <summary>
        /// The "N" format gives 32 hex digits without hyphens. xUnit makes a new instance for each
        /// test, so every test starts with a fresh, unshared directory.
        /// </summary>
        readonly string m_dir = Path.Combine(Path.GetTempPath(), "cpcompare-" + Guid.NewGuid().ToString("N"));

        public CompareTests()
        {
            Directory.CreateDirectory(m_dir);
        }

        public void Dispose()
        {
            // The delete is recursive, so the packages, nested Support folders and zip archives a
            // test wrote all go with it.
            Directory.Delete(m_dir, true);
        }

        string Write(string name, string text)
        {
            string path = Path.Combine(m_dir, name);
            // For "base/Support/acad.pgp" this creates the base and Support folders. If they
            // already exist, it does nothing.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, text);
            return path;
        }

        static XmlDocument Report(string basePath, string refPath, bool same)
        {
            var compare = new CPCompare(basePath, refPath);
            // A refused pair fails here, before Compare runs.
            Assert.True(compare.IsCompareArgValid());
            // The cast throws if Compare returns any other type, which fails the test.
            var result = (CPCompareResult)compare.Compare();
            Assert.Equal(same, result.IsSame());
            return result.DumpDocument();
        }

        static string[] Texts(XmlDocument report, string xpath)
        {
            // Separators are trimmed from both ends of each name, so "/added.txt" and "\added.txt"
            // both compare as "added.txt".
            return report.SelectNodes(xpath).Cast<XmlNode>().Select(n => n.InnerText.Trim('/', '\\')).ToArray();
        }

        /// <summary>
        /// Against the reference, alias A is unchanged, C changes from *CIRCLE to *COPY, L is
        /// removed and RE is added.
        /// </summary>
        const string BasePgp = "; aliases\nA, *ARC\nC, *CIRCLE\nL, *LINE\n";
        const string RefPgp = "; aliases\nA, *ARC\nC, *COPY\nRE, *REGEN\n";
        /// <summary>
        /// The reference changes the UID from 1 to 2, sets Draw's Show from yes to no and adds a
        /// Layers toolbar.
        /// </summary>
        const string BaseAws = "<Workspace Name=\"Drafting\" UID=\"1\"><Toolbar Name=\"Draw\" Show=\"yes\"/><Toolbar Name=\"Modify\" Show=\"yes\"/></Workspace>";
        const string RefAws = "<Workspace Name=\"Drafting\" UID=\"2\"><Toolbar Name=\"Draw\" Show=\"no\"/><Toolbar Name=\"Modify\" Show=\"yes\"/><Toolbar Name=\"Layers\" Show=\"yes\"/></Workspace>";

        /// <summary>Two packages: a removed, an added, an unchanged, a changed alias file and a changed workspace.</summary>
        void MakePackages()
        {
            // The Support subfolder checks nested paths. gone.txt is only in base, added.txt is
            // only in the reference and same.txt is identical in both.
            Write("base/Support/acad.pgp", BasePgp);
            Write("ref/Support/acad.pgp", RefPgp);
            Write("base/ws.aws", BaseAws);
            Write("ref/ws.aws", RefAws);
            Write("base/gone.txt", "old");
            Write("ref/added.txt", "new");
            Write("base/same.txt", "same");
            Write("ref/same.txt", "same");
        }

        static void AssertPackageReport(XmlDocument report)
        {
            Assert.Equal(new[] { "added.txt" }, Texts(report, "//AddedFiles/Filename"));
            Assert.Equal(new[] { "gone.txt" }, Texts(report, "//RemovedFiles/Filename"));
            var modified = report.SelectNodes("//ModifiedFiles/Filename").Cast<XmlNode>().ToList();
            // Only acad.pgp and ws.aws count as modified, because same.txt has the same content in
            // both packages.
            Assert.Equal(2, modified.Count);
            // Each modified file carries its own nested comparison root: alias changes under
            // PGPCompareRoot, XML changes under XMLCompareRoot.
            Assert.NotNull(report.SelectSingleNode("//ModifiedFiles/Filename/PGPCompareRoot/ModifiedValues/ModifiedValue[@key='C' and @Newvalue='*COPY']"));
            Assert.NotNull(report.SelectSingleNode("//ModifiedFiles/Filename/XMLCompareRoot/AddedElements"));
        }

        [Fact]
        public void TwoFoldersReportAddedRemovedAndModifiedFiles()
        {
            MakePackages();
            AssertPackageReport(Report(Path.Combine(m_dir, "base"), Path.Combine(m_dir, "ref"), false));
        }

        [Fact]
        public void TwoZipsAreUnpackedComparedAndTheirFoldersRemoved()
        {
            MakePackages();
            // This overload stores the folder's contents at the archive root, so paths inside the
            // zips match the folder comparison and AssertPackageReport can be reused.
            ZipFile.CreateFromDirectory(Path.Combine(m_dir, "base"), Path.Combine(m_dir, "base.zip"));
            ZipFile.CreateFromDirectory(Path.Combine(m_dir, "ref"), Path.Combine(m_dir, "ref.zip"));
            var report = Report(Path.Combine(m_dir, "base.zip"), Path.Combine(m_dir, "ref.zip"), false);
            Assert.Equal("ZipCompareRoot", report.DocumentElement.Name);
            AssertPackageReport(report);
            // No folder named tempUnZip* may be left in the system temp directory after the
            // comparison.
            Assert.Empty(Directory.GetDirectories(Path.GetTempPath(), "tempUnZip*"));
        }

        [Fact]
        public void TwoAliasFilesReportAddedRemovedAndChangedAliases()
        {
            var report = Report(Write("a.pgp", BasePgp), Write("b.pgp", RefPgp), false);
            Assert.Equal("*REGEN", report.SelectSingleNode("//AddedValues/AddedValue[@key='RE']/@value").Value);
            // The test expects the removed alias L under a RemovedFiles element of the alias
            // report.
            Assert.Equal("*LINE", report.SelectSingleNode("//RemovedFiles/RemovedValue[@key='L']/@value").Value);
            Assert.Equal("*CIRCLE", report.SelectSingleNode("//ModifiedValues/ModifiedValue[@key='C']/@Oldvalue").Value);
            // A is identical in both files, so no report element carries its key.
            Assert.Null(report.SelectSingleNode("//*[@key='A']"));
        }

        [Fact]
        public void TwoXmlFilesReportAddedAndChangedElementsButNotTheirIds()
        {
            var report = Report(Write("a.aws", BaseAws), Write("b.aws", RefAws), false);
            Assert.Equal("Toolbar", report.SelectSingleNode("/XMLCompareRoot/AddedElements/Elements").InnerText);
            string changed = report.SelectSingleNode("/XMLCompareRoot/ModifiedElements").InnerText;
            // Draw's Show goes from yes to no, so the modified-elements text holds the new value.
            Assert.Contains("Value: no", changed);
            // The UIDs differ (1 against 2), yet the report never names the attribute.
            Assert.DoesNotContain("UID", report.OuterXml);
        }

        [Fact]
        public void XmlFilesWithACommentAreCompared()
        {
            // A comment node before the root element does not change which elements are matched.
            var report = Report(Write("a.aws", "<!-- Drafting workspace -->" + BaseAws), Write("b.aws", RefAws), false);
            Assert.Equal("Toolbar", report.SelectSingleNode("/XMLCompareRoot/AddedElements/Elements").InnerText);
        }

        [Fact]
        public void SameInputsAreReportedSame()
        {
            MakePackages();
            // A folder compared with itself is the same, and the report root holds only "Same!".
            Assert.Equal("Same!", Report(Path.Combine(m_dir, "base"), Path.Combine(m_dir, "base"), true).DocumentElement.InnerText);
            // Two workspaces that differ only in UID (1 against 9) count as the same, even when
            // one file sits outside the packages.
            Report(Write("c.aws", BaseAws.Replace("UID=\"1\"", "UID=\"9\"")), Path.Combine(m_dir, "base/ws.aws"), true);
        }

        [Fact]
        public void ArgumentsOfDifferentKindsOrMissingAreRefused()
        {
            MakePackages();
            // A folder against a file is refused, and so is a path that does not exist.
            Assert.False(new CPCompare(Path.Combine(m_dir, "base"), Path.Combine(m_dir, "base/gone.txt")).IsCompareArgValid());
            Assert.False(new CPCompare(Path.Combine(m_dir, "base"), Path.Combine(m_dir, "missing")).IsCompareArgValid());
            // The two files have identical content, yet they are refused because their extensions
            // differ.
            Assert.False(new CPCompare(Write("a.cui", "<CustomizationSection />"), Write("a.cuix", "<CustomizationSection />")).IsCompareArgValid());
        }

        [Fact]
        public void TwoCustomizationFilesAreComparedItemByItem()
        {
            // The main menu group is ACAD. Its Home tab holds the Draw panel, and the Express
            // group has a Tools tab.
            const string Base = "<CustomizationSection MenuGroupName=\"ACAD\"><PopMenuItem ElementID=\"PMI_1\" Name=\"New\" />"
                + "<WSRibbonTabSourceReference MenuGroup=\"ACAD\" TabId=\"Home\"><WSRibbonPanelSourceReference PanelId=\"Draw\" /></WSRibbonTabSourceReference>"
                + "<WSRibbonTabSourceReference MenuGroup=\"Express\" TabId=\"Tools\" /></CustomizationSection>";
            // The panel changes from Draw to Modify inside the ACAD tab, and the Express tab's id
            // changes from Tools to More.
            string changed = Base.Replace("\"Draw\"", "\"Modify\"").Replace("TabId=\"Tools\"", "TabId=\"More\"");
            var report = Report(Write("a.cui", Base), Write("b.cui", changed), false);
            Assert.Equal("Draw", report.SelectSingleNode("//DifferentValue[@Name='PanelId']/BaseValue").InnerText);
            Assert.Equal("Modify", report.SelectSingleNode("//DifferentValue[@Name='PanelId']/ModifiedValue").InnerText);
            // Tabs of menu groups other than the main one are left out of the comparison.
            Assert.Null(report.SelectSingleNode("//DifferentValue[@Name='TabId']"));
        }

        [Fact]
        public void ACustomizationValueSetOnlyInTheReferenceIsADifference()
        {
            const string Base = "<CustomizationSection MenuGroupName=\"ACAD\"><PopMenuItem ElementID=\"PMI_1\" /></CustomizationSection>";
            // The only change is a Name attribute added in the reference, and Report asserts that
            // this is not the same.
            Report(Write("a.cui", Base), Write("b.cui", Base.Replace("/>", "Name=\"New\" />")), false);
        }
    }
}
